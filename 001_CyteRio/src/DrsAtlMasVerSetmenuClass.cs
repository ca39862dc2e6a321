/*
 * Wraps a creatable COM class with the same pool-navigation calls as the other table managers, but
 * without DeleteObject or MakeNewTableByCopy. Its DispIds therefore start at 1 with GetPool and
 * end at 5 with IfTableExist.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace CyteRio
{
    /// <summary>
    /// The Guid is the CLSID used at activation. The extern members have no managed body and run on
    /// the native object.
    /// </summary>
    [ComImport]
    [Guid("43B5BE3D-2D0D-4747-91A4-78B27AFBAC13")]
    [TypeLibType(TypeLibTypeFlags.FCanCreate)]
    [ClassInterface(ClassInterfaceType.None)]
    public class DrsAtlMasVerSetmenuClass : ITorvilioAtlMasVerSetmenu, DrsAtlMasVerSetmenu
    {
        /// <summary>
        /// Here GetPool is DispId 1, not 2 as in the other manager wrappers, so late-bound callers
        /// must not reuse numbers across these classes.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object GetPool([In] int cvisit);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(2)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object GetPrevPool([In] [MarshalAs(UnmanagedType.IDispatch)] object POOL);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(3)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object GetNextPool([In] [MarshalAs(UnmanagedType.IDispatch)] object POOL);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(4)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object GetPoolWithTblName([In] [MarshalAs(UnmanagedType.BStr)] string Tablename);

        /// <summary>
        /// The sbyte return is the raw native value, passed through without conversion.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(5)]
        public virtual extern sbyte IfTableExist([In] [MarshalAs(UnmanagedType.BStr)] string Tablename);
    }
}
