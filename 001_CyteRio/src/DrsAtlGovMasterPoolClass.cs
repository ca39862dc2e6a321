/*
 * Wraps a creatable COM pool object that reads and writes records through the component. Select
 * returns a COM SAFEARRAY marshaled to System.Array, and Get and Set return IDispatch objects used
 * late-bound. StoreToDB passes an IDispatch object back in together with a short mode. Version
 * ranges are read through two out ints and written through StoreVersionToDB.
 */
namespace CyteRio
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// The GUID selects the registered class. Calls go through IDrsAtlGovMasterPool and
    /// DrsAtlGovMasterPool, since ClassInterfaceType.None generates no class interface.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None), Guid("17F6D244-8FCA-4C77-999E-EF7282C686E3"), ComImport, TypeLibType(TypeLibTypeFlags.FCanCreate)]
    public class DrsAtlGovMasterPoolClass : IDrsAtlGovMasterPool, DrsAtlGovMasterPool
    {
        // Methods
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(1)]
        public virtual extern Array Select();
        /// <summary>
        /// GetLastUpdateDate returns a plain int; any date encoding is decided inside the
        /// component.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(19)]
        public virtual extern int GetLastUpdateDate();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(6)]
        public virtual extern int GetRecordNumInBuf();
        /// <summary>
        /// Both range ends come back through out parameters, so the caller needs no initial values.
        /// The short return value is separate from them.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(4)]
        public virtual extern short GetVersion(out int StartCvisit, out int EndCvisit);
        [DispId(12), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetNdxName([In] short nIndex);
        /// <summary>
        /// Here Get takes an int counter, while several other pools declare Get with a short, so
        /// the two signatures are not interchangeable.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(2)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object Get([In] int ctr);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(9)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetTblName();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(17)]
        public virtual extern int GetCvisit();
        /// <summary>
        /// SetCvisit takes the same int type that GetCvisit returns. It gives back a short rather
        /// than the value it stored.
        /// </summary>
        [DispId(18), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern short SetCvisit([In] int cvisit);
        /// <summary>
        /// The Dencd string is passed in as a BSTR.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(16)]
        public virtual extern short SetCDencd([MarshalAs(UnmanagedType.BStr), In] string Dencd);
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(11), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern string GetVerChar();
        /// <summary>
        /// StaDate and EndDate go in as two ints, the same types GetVersion hands out through its
        /// out parameters.
        /// </summary>
        [DispId(13), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern short StoreVersionToDB([In] int StaDate, [In] int EndDate);
        [DispId(5), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void Zap();
        /// <summary>
        /// Set takes no arguments and returns an IDispatch object that callers use late-bound.
        /// </summary>
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(10)]
        public virtual extern object Set();
        /// <summary>
        /// Logic is marshaled as an IDispatch pointer, so the object passed must support IDispatch
        /// for the call to marshal.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(3)]
        public virtual extern short StoreToDB([MarshalAs(UnmanagedType.IDispatch), In] object Logic, [In] short mode);
    }
}
