/*
 * Wraps a creatable COM pool whose members match those of DrsAtlKusExPoolClass, with the same
 * DispIds. It has Select, Get and Set, StoreToDB, version reading and storing, names and a record
 * count. Objects from Get and Set travel as IDispatch, and strings as BSTRs. Every member is an
 * extern runtime call with no managed body.
 */
namespace CyteRio
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// The GUID picks the registered class, reached through IDrsAtlKusExyaPool and
    /// DrsAtlKusExyaPool.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None), Guid("73C1E104-056E-4803-A0E9-A7FA3C3FCAEA"), ComImport, TypeLibType(TypeLibTypeFlags.FCanCreate)]
    public class DrsAtlKusExyaPoolClass : IDrsAtlKusExyaPool, DrsAtlKusExyaPool
    {
        // Methods
        [DispId(1), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern short Select();
        [DispId(10), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object Set();
        /// <summary>
        /// nIndex is a short passed by value, and the index name comes back as a BSTR.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(12)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetNdxName([In] short nIndex);
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(2)]
        public virtual extern object Get([In] short ctr);
        /// <summary>
        /// Logic must be exposable as IDispatch for the call to marshal.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(3)]
        public virtual extern short StoreToDB([MarshalAs(UnmanagedType.IDispatch), In] object Logic, [In] short mode);
        /// <summary>
        /// StaDate and EndDate are plain ints passed by value.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(13)]
        public virtual extern short StoreVersionToDB([In] int StaDate, [In] int EndDate);
        /// <summary>
        /// StartCvisit and EndCvisit are out-only, filled by the component.
        /// </summary>
        [DispId(4), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern short GetVersion(out int StartCvisit, out int EndCvisit);
        [return: MarshalAs(UnmanagedType.BStr)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(11)]
        public virtual extern string GetVerChar();
        [DispId(5), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void Zap();
        [return: MarshalAs(UnmanagedType.BStr)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(9)]
        public virtual extern string GetTblName();
        /// <summary>
        /// GetRecordNumInBuf returns an int count from the component.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(6)]
        public virtual extern int GetRecordNumInBuf();
    }
}
