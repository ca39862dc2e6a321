/*
 * Wraps a creatable COM pool with the same member set as DrsAtlKusExyaPoolClass. That covers
 * Select, Get and Set, StoreToDB, version reading and storing, table and index names, a record
 * count and Zap. Each call is forwarded to the registered component. Get and Set hand back
 * IDispatch objects, and strings cross as BSTRs.
 */
namespace CyteRio
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// The GUID selects the registered class, reached through IDrsAtlKusExPool and DrsAtlKusExPool.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None), Guid("2F2EABC2-9592-4A60-B30A-24A5F17E1854"), TypeLibType(TypeLibTypeFlags.FCanCreate), ComImport]
    public class DrsAtlKusExPoolClass : IDrsAtlKusExPool, DrsAtlKusExPool
    {
        // Methods
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(11)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetVerChar();
        /// <summary>
        /// Get takes a short counter and returns an IDispatch object that is used late-bound.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(2)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object Get([In] short ctr);
        /// <summary>
        /// StoreVersionToDB uses DispId 13, the same dispatch id as in the other pool wrappers
        /// here.
        /// </summary>
        [DispId(13), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern short StoreVersionToDB([In] int StaDate, [In] int EndDate);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(9)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetTblName();
        /// <summary>
        /// Select returns a short status rather than an array.
        /// </summary>
        [DispId(1), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern short Select();
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [DispId(10), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern object Set();
        /// <summary>
        /// Logic is marshaled as IDispatch and mode as a short.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(3)]
        public virtual extern short StoreToDB([In, MarshalAs(UnmanagedType.IDispatch)] object Logic, [In] short mode);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(6)]
        public virtual extern int GetRecordNumInBuf();
        [return: MarshalAs(UnmanagedType.BStr)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(12)]
        public virtual extern string GetNdxName([In] short nIndex);
        /// <summary>
        /// Both range values are out parameters filled by the component.
        /// </summary>
        [DispId(4), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern short GetVersion(out int StartCvisit, out int EndCvisit);
        /// <summary>
        /// Zap takes no arguments and returns nothing, so its effect is visible only through later
        /// calls.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(5)]
        public virtual extern void Zap();
    }
}
