/*
 * Wraps a creatable COM pool object that handles a buffer of records through extern calls, with no
 * managed logic. Select and Get read entries, StoreToDB and StoreVersionToDB write, and GetVersion
 * fills two ints through out parameters. Most calls return a short status from the native side.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace CyteRio
{
    /// <summary>
    /// Activation uses this CLSID. ClassInterfaceType.None means members are reached only through
    /// the implemented interfaces.
    /// </summary>
    [ComImport]
    [Guid("A85041DA-CB69-4563-9EC3-F1DE8DA5C5F2")]
    [ClassInterface(ClassInterfaceType.None)]
    [TypeLibType(TypeLibTypeFlags.FCanCreate)]
    public class DrsAtlRdnMasterPoolClass : ITorvilioAtlRdnMasterPool, DrsAtlRdnMasterPool
    {
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1)]
        public virtual extern short Select();

        /// <summary>
        /// The index is a 16-bit short. The entry comes back as an IDispatch reference.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(2)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object Get([In] short ctr);

        /// <summary>
        /// Logic is marshalled as an IDispatch reference, and mode is passed as a short without any
        /// check on the managed side.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(3)]
        public virtual extern short StoreToDB([In] [MarshalAs(UnmanagedType.IDispatch)] object Logic, [In] short mode);

        /// <summary>
        /// Both out ints are written by the native call, so their values come only from that side.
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
        /// The DispIds jump from 6 to 9. They are fixed by the type library and must not be
        /// renumbered to close the gap.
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
        /// The short index is forwarded unchanged, and the name comes back as a BSTR converted to a
        /// string.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(12)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetNdxName([In] short nIndex);

        /// <summary>
        /// Both dates are passed as plain ints, with no conversion from DateTime on this side.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(13)]
        public virtual extern short StoreVersionToDB([In] int StaDate, [In] int EndDate);
    }
}
