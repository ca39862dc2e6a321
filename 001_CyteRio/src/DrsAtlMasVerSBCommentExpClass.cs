/*
 * Declares a creatable COM class whose members are all extern runtime calls, so each call is
 * forwarded to the registered native object and no managed code runs. Pool objects come back as
 * IDispatch references, and table names are passed as BSTR strings.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace CyteRio
{
    /// <summary>
    /// The Guid is the CLSID that the runtime activates when this class is created with new.
    /// ClassInterfaceType.None generates no class interface, so callers reach the members only
    /// through the two implemented interfaces.
    /// </summary>
    [ComImport]
    [ClassInterface(ClassInterfaceType.None)]
    [Guid("24EF44CD-68CB-449D-81EB-6C4163CFFA8C")]
    [TypeLibType(TypeLibTypeFlags.FCanCreate)]
    public class DrsAtlMasVerSBCommentExpClass : ITorvilioAtlMasVerSBCommentExp, DrsAtlMasVerSBCommentExp
    {
        /// <summary>
        /// The DispId values must keep matching the native type library, because late-bound callers
        /// look members up by these numbers.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1)]
        public virtual extern void DeleteObject();

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(2)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object GetPool([In] int cvisit);

        /// <summary>
        /// The pool argument is marshalled as an IDispatch reference, and the neighbouring pool is
        /// returned the same way.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(3)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object GetPrevPool([In] [MarshalAs(UnmanagedType.IDispatch)] object POOL);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(4)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object GetNextPool([In] [MarshalAs(UnmanagedType.IDispatch)] object POOL);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(5)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object GetPoolWithTblName([In] [MarshalAs(UnmanagedType.BStr)] string Tablename);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(6)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object MakeNewTableByCopy([In] [MarshalAs(UnmanagedType.BStr)] string SrcTableName, [In] [MarshalAs(UnmanagedType.BStr)] string DstTableName);

        /// <summary>
        /// The result is a signed byte from the native side, not a bool, so compare it with the
        /// values that side actually returns.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(7)]
        public virtual extern sbyte IfTableExist([In] [MarshalAs(UnmanagedType.BStr)] string Tablename);
    }
}
