/*
 * Wraps a creatable COM pool object that has only three extern members: the table name, an index
 * name by short position, and a StoreVersionToDB call with two int dates. Their DispIds are 1 to
 * 3, which differs from the numbering in the larger pool wrappers.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace CyteRio
{
    [ComImport]
    [TypeLibType(TypeLibTypeFlags.FCanCreate)]
    [Guid("CED0A3EB-5CFB-4861-B1E6-E78C9F1C6B3F")]
    [ClassInterface(ClassInterfaceType.None)]
    public class DrsAtlSetmenuPoolClass : IDrsAtlSetmenuPool, DrsAtlSetmenuPool
    {
        /// <summary>
        /// Here GetTblName is DispId 1, while the larger pools use 9, so IDs cannot be shared
        /// across these classes.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetTblName();

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(2)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetNdxName([In] short nIndex);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(3)]
        public virtual extern short StoreVersionToDB([In] int StaDate, [In] int EndDate);
    }
}
