/*
 * Declares a late-bound COM dispatch interface for a pool object. DispIds 3 to 14 use the same
 * numbers and names as the logic pool interface above, and 15 to 17 add three more members. Every
 * call is routed through IDispatch by DispId, so the numbers must match what the server expects.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace CyteRio
{
    [ComImport, TypeLibType(TypeLibTypeFlags.FDispatchable), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), Guid("24F59678-FE3B-4E8F-BDF0-0635B7FF8297")]
    public interface IDrsOleSBCommentPool
    {
        /// <summary>
        /// The result is marshaled as a VARIANT, so its .NET type depends on the variant type the
        /// server returns. This differs from the short returned by the logic pool's Select.
        /// </summary>
        [DispId(3)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object Select();
        [DispId(4)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object Get(short ctr);
        [DispId(5)]
        short StoreToDB([MarshalAs(UnmanagedType.IDispatch)] object Logic, short mode);
        /// <summary>
        /// Both arguments are passed by reference and may be overwritten by the server.
        /// </summary>
        [DispId(6)]
        short GetVersion(ref int StartCvisit, ref int EndCvisit);
        [DispId(7)]
        void Zap();
        [DispId(8)]
        int GetRecordNumInBuf();
        [DispId(9)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetTblName();
        [DispId(10)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object Set();
        [DispId(11)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetVerChar();
        [DispId(12)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetNdxName(short nIndex);
        [DispId(13)]
        short StoreVersionToDB(int StaDate, int EndDate);
        [DispId(14)]
        short SetCId3Ncode(short Id3, int Ncode);
        [DispId(15)]
        int GetCvisit();
        [DispId(16)]
        short SetCvisit(int cvisit);
        /// <summary>
        /// The uint is sent as an unsigned 32-bit value.
        /// </summary>
        [DispId(17)]
        short SetCLogic(uint Logic);
    }
}
