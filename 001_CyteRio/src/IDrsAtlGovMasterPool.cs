/*
 * Describes the COM interface of a master-data pool that selects records, gets one by counter,
 * stores objects, manages version information and the current cvisit value, and reports its last
 * update date.
 */
namespace CyteRio
{
    using System;
    using System.Runtime.InteropServices;
    using System.Security;

    /// <summary>
    /// With no InterfaceType attribute the runtime treats this interface as dual. FNonExtensible
    /// states that its IDispatch set is fixed at the members listed here.
    /// </summary>
    [Guid("F44C223E-E8CC-47C9-BE9C-8524DA6BF89B")]
    [TypeLibType(TypeLibTypeFlags.FNonExtensible | TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    [ComImport]
    public interface IDrsAtlGovMasterPool
    {
        /// <summary>
        /// The SAFEARRAY result is exposed as System.Array, so callers must cast the elements to
        /// the types they expect.
        /// </summary>
        [DispId(1)]
        Array Select();
        [DispId(2)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object Get([In] int ctr);
        [DispId(3)]
        short StoreToDB([In, MarshalAs(UnmanagedType.IDispatch)] object Logic, [In] short mode);
        /// <summary>
        /// Both out values are written by the callee, and the short return carries a status.
        /// </summary>
        [DispId(4)]
        short GetVersion(out int StartCvisit, out int EndCvisit);
        [DispId(5)]
        void Zap();
        [DispId(6)]
        int GetRecordNumInBuf();
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(9)]
        string GetTblName();
        [DispId(10)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object Set();
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(11)]
        string GetVerChar();
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(12)]
        string GetNdxName([In] short nIndex);
        [DispId(13)]
        short StoreVersionToDB([In] int StaDate, [In] int EndDate);
        /// <summary>
        /// 0x10 is hexadecimal for DispId 16.
        /// </summary>
        [DispId(0x10)]
        short SetCDencd([In, MarshalAs(UnmanagedType.BStr)] string Dencd);
        [DispId(0x11)]
        int GetCvisit();
        [DispId(0x12)]
        short SetCvisit([In] int cvisit);
        [DispId(0x13)]
        int GetLastUpdateDate();
    }
}
