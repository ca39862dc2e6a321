/*
 * Wraps a creatable COM pool object whose members mirror the other record pools one for one,
 * including the DispId gap after 6. Every member is extern and forwarded to the native object.
 * Pool entries and the Logic argument travel as IDispatch, names as BSTRs, and most results are
 * short status codes.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace CyteRio
{
    /// <summary>
    /// Creating this class activates the COM object registered under this Guid. Its members are
    /// reached through the two listed interfaces.
    /// </summary>
    [ComImport]
    [ClassInterface(ClassInterfaceType.None)]
    [Guid("54BE3C3E-AF22-42CA-AB7A-FC121E0AA74A")]
    [TypeLibType(TypeLibTypeFlags.FCanCreate)]
    public class DrsAtlSBCommentLgcPoolClass : ITorvilioAtlSBCommentLgcPool, DrsAtlSBCommentLgcPool
    {
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1)]
        public virtual extern short Select();

        /// <summary>
        /// The short counter selects the entry, which is returned as an IDispatch reference.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(2)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object Get([In] short ctr);

        /// <summary>
        /// Logic is sent as an IDispatch reference and mode as a short, and the native status is
        /// returned.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(3)]
        public virtual extern short StoreToDB([In] [MarshalAs(UnmanagedType.IDispatch)] object Logic, [In] short mode);

        /// <summary>
        /// Both cvisit values are written only by the native call and returned through the out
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
        /// DispIds 7 and 8 are not used in this class. Keep 9 onward as they are so late-bound
        /// calls still resolve.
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

        /// <summary>
        /// The short index is forwarded unchanged, and the returned BSTR is converted to a string.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(12)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetNdxName([In] short nIndex);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(13)]
        public virtual extern short StoreVersionToDB([In] int StaDate, [In] int EndDate);
    }
}
