/*
 * Describes the dual COM interface of a logic pool that stores objects, reports its version range
 * and buffered record count, and counts or fetches logic entries by three keys. Array arguments
 * travel as SAFEARRAYs.
 */
namespace CyteRio
{
    using System;
    using System.Runtime.InteropServices;
    using System.Security;

    [ComImport()]
    [Guid("9FD99EA9-99A3-43D6-95B3-9B31F137A65D")]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    [TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    public interface IDrsAtlAppendLogicPool
    {
        [DispId(1)]
        short StoreToDB([In, MarshalAs(UnmanagedType.IDispatch)] object Logic, [In] short mode);
        /// <summary>
        /// Neither value is read on entry; the callee fills both and also returns a short status.
        /// </summary>
        [DispId(2)]
        short GetVersion(out int StartCvisit, out int EndCvisit);
        [DispId(3)]
        int GetRecordNumInBuf();
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(4)]
        string GetTblName();
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(5)]
        string GetVerChar();
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(6)]
        string GetNdxName([In] short nIndex);
        [DispId(7)]
        short StoreVersionToDB([In] int StaDate, [In] int EndDate);
        [DispId(8)]
        int CountAppendLogics([In] short Id3, [In] int Ncode, [In] short Seq);
        /// <summary>
        /// Both arrays are passed in and out by reference as SAFEARRAYs, so the callee can read
        /// them and also replace them with arrays of a different size.
        /// </summary>
        [DispId(9)]
        int GetAppendLogics([In] short Id3, [In] int Ncode, [In] short Seq, [In, Out] ref Array type, [In, Out] ref Array Logic);
    }
}
