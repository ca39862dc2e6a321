/*
 * Has the same member shape and DispId numbering as the other table-manager wrapper but activates
 * a different CLSID. All calls are extern and are forwarded to that COM object, with pools
 * returned as IDispatch and table names passed as BSTRs.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace CyteRio
{
    /// <summary>
    /// Creating this class with new activates the object registered under this Guid. The interfaces
    /// it lists are the only route to its members.
    /// </summary>
    [ComImport]
    [TypeLibType(TypeLibTypeFlags.FCanCreate)]
    [Guid("388F11D3-2E7F-464C-BB34-65514AA5507D")]
    [ClassInterface(ClassInterfaceType.None)]
    public class DrsAtlMasVerSBCommentLgcClass : ITorvilioAtlMasVerSBCommentLgc, DrsAtlMasVerSBCommentLgc
    {
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1)]
        public virtual extern void DeleteObject();

        /// <summary>
        /// The int argument is passed by value. The returned object is an IDispatch reference and
        /// needs late binding or a cast to a pool interface.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(2)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object GetPool([In] int cvisit);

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

        /// <summary>
        /// Both table names are marshalled as BSTRs. The result is an IDispatch pool reference, as
        /// with GetPoolWithTblName.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(6)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object MakeNewTableByCopy([In] [MarshalAs(UnmanagedType.BStr)] string SrcTableName, [In] [MarshalAs(UnmanagedType.BStr)] string DstTableName);

        /// <summary>
        /// The sbyte result is passed through without conversion, so don't treat it as a C# bool.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(7)]
        public virtual extern sbyte IfTableExist([In] [MarshalAs(UnmanagedType.BStr)] string Tablename);
    }
}
