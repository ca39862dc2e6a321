/*
 * Wraps a creatable COM pool object with the same eleven-member shape and DispIds as the other
 * record pools. Each member is an extern call forwarded to the native object: records are read
 * with Select and Get, written with StoreToDB, and version bounds are read with GetVersion and
 * written with StoreVersionToDB.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace CyteRio
{
    /// <summary>
    /// This Guid is the CLSID that new activates. It is the only thing that tells this class apart
    /// from its sibling pool wrappers.
    /// </summary>
    [ComImport]
    [TypeLibType(TypeLibTypeFlags.FCanCreate)]
    [ClassInterface(ClassInterfaceType.None)]
    [Guid("4DFD6A3D-0B4A-4586-B72A-DB66768061A6")]
    public class DrsAtlSBCommentExpPoolClass : ITorvilioAtlSBCommentExpPool, DrsAtlSBCommentExpPool
    {
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1)]
        public virtual extern short Select();

        /// <summary>
        /// Get takes a short index and returns an IDispatch entry that needs late binding or a
        /// cast.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(2)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object Get([In] short ctr);

        /// <summary>
        /// The Logic object crosses as IDispatch, and mode is a short passed as given.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(3)]
        public virtual extern short StoreToDB([In] [MarshalAs(UnmanagedType.IDispatch)] object Logic, [In] short mode);

        /// <summary>
        /// Both cvisit bounds are filled in by the native side and returned through the out
        /// parameters.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(4)]
        public virtual extern short GetVersion(out int StartCvisit, out int EndCvisit);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(5)]
        public virtual extern void Zap();

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(6)]
        public virtual extern int GetRecordNumInBuf();

        /// <summary>
        /// Numbering resumes at 9 after 6. These IDs come from the type library and must stay
        /// unchanged.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(9)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetTblName();

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(10)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object Set();

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(11)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetVerChar();

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(12)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetNdxName([In] short nIndex);

        /// <summary>
        /// The two int arguments go straight to the native call, and its short status is returned.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(13)]
        public virtual extern short StoreVersionToDB([In] int StaDate, [In] int EndDate);
    }
}
