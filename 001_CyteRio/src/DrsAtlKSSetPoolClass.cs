/*
 * Wraps a small creatable COM pool. It exposes its table name, its index names by short position,
 * and a way to store a version range as two ints.
 */
namespace CyteRio
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// The GUID picks the registered class, reached through IDrsAtlKSSetPool and DrsAtlKSSetPool.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None), Guid("02F7A0B9-4998-42D9-BCF8-AA352DE8BAEC"), TypeLibType(TypeLibTypeFlags.FCanCreate), ComImport]
    public class DrsAtlKSSetPoolClass : IDrsAtlKSSetPool, DrsAtlKSSetPool
    {
        // Methods
        [DispId(3), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern short StoreVersionToDB([In] int StaDate, [In] int EndDate);
        /// <summary>
        /// The table name comes back as a BSTR marshaled to string.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(1)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetTblName();
        /// <summary>
        /// nIndex is passed by value as a 16-bit short.
        /// </summary>
        [return: MarshalAs(UnmanagedType.BStr)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(2)]
        public virtual extern string GetNdxName([In] short nIndex);
    }
}
