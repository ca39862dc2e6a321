/*
 * Wraps a creatable COM pool object with read, write and version members. Beyond those, it exposes
 * a conversion from a service code to a double. Select returns a short here, not an array, and
 * records are fetched one at a time through Get with a short counter. StoreToDB sends an IDispatch
 * Logic object back with a short mode.
 */
namespace CyteRio
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// The GUID selects the registered class. Members are reached through IDrsAtlKaigoscPool and
    /// DrsAtlKaigoscPool.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None), Guid("B581C51F-B662-42C8-A5D7-7E5400D8C5E5"), ComImport, TypeLibType(TypeLibTypeFlags.FCanCreate)]
    public class DrsAtlKaigoscPoolClass : IDrsAtlKaigoscPool, DrsAtlKaigoscPool
    {
        // Methods
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(16)]
        public virtual extern double GetTanisuuFromServiceCode([MarshalAs(UnmanagedType.BStr), In] string bstrServiceCode, [In] int cvisit, [Out, In] ref short pnResult);
        /// <summary>
        /// GetRecordNumInBuf returns an int count from the component.
        /// </summary>
        [DispId(6), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern int GetRecordNumInBuf();
        [DispId(13), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern short StoreVersionToDB([In] int StaDate, [In] int EndDate);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(9)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetTblName();
        [DispId(5), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void Zap();
        /// <summary>
        /// ctr is a short, so the counter range is limited to 16 bits, unlike the int-based Get in
        /// DrsAtlGovMasterPoolClass.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(2)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object Get([In] short ctr);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(11)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetVerChar();
        [DispId(12), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetNdxName([In] short nIndex);
        /// <summary>
        /// StartCvisit and EndCvisit are out-only, so the component supplies both without reading
        /// the caller's values.
        /// </summary>
        [DispId(4), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern short GetVersion(out int StartCvisit, out int EndCvisit);
        /// <summary>
        /// Select returns a short here, while DrsAtlGovMasterPoolClass's Select returns an Array,
        /// so the two members are not interchangeable.
        /// </summary>
        [DispId(1), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern short Select();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(10)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object Set();
        /// <summary>
        /// Logic must be an object the marshaler can expose as IDispatch. mode goes in as a short.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(3)]
        public virtual extern short StoreToDB([MarshalAs(UnmanagedType.IDispatch), In] object Logic, [In] short mode);
    }
}
