/*
 * Declares a late-bound COM dispatch interface through which .NET code calls a pool object in an
 * external COM server. ComImport means nothing is implemented here: each call goes through
 * IDispatch by the member's DispId, so those numbers, not the names or their order, must match the
 * server.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace CyteRio
{
    [ComImport, TypeLibType(TypeLibTypeFlags.FDispatchable), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), Guid("29744107-01E5-4AD8-8A35-56A5B06FF78B")]
    public interface IDrsOleSBCommentLgcPool
    {
        [DispId(3)]
        short Select();
        /// <summary>
        /// The result is marshaled as an IDispatch pointer, so callers get an untyped COM object
        /// and must cast it or use late binding.
        /// </summary>
        [DispId(4)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object Get(short ctr);
        /// <summary>
        /// Logic must be a COM object exposing IDispatch, because it is marshaled as one.
        /// </summary>
        [DispId(5)]
        short StoreToDB([MarshalAs(UnmanagedType.IDispatch)] object Logic, short mode);
        /// <summary>
        /// Both ints are passed by reference, so the server can write values back into the caller's
        /// variables.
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
    }
}
