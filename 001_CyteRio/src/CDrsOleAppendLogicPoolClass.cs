/*
 * Wraps a COM class so managed code can create it with new and call its members. Each method is
 * extern with no managed body, so the call is forwarded to the COM object. Results come back as
 * short or int values, as strings marshalled from BSTRs, or through ref arguments.
 */
using System;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.ComTypes;

namespace CyteRio
{
    [ClassInterface(ClassInterfaceType.None)]
    [Guid("3447B1D4-89E6-44A3-B02C-A68BC2D8A57C")]
    [TypeLibType(TypeLibTypeFlags.FCanCreate)]
    [ComImport]
    public class CDrsOleAppendLogicPoolClass : IDrsOleAppendLogicPool, CDrsOleAppendLogicPool
    {
        /// <summary>
        /// Each DispId is the dispatch identifier the COM side gives that member, so it has to
        /// match the type library for late-bound calls to reach the right method.
        /// </summary>
        [DispId(3)]
        public virtual extern short StoreToDB(short mode);
        [DispId(4)]
        public virtual extern short GetVersion(ref int StartCvisit, ref int EndCvisit);
        [DispId(5)]
        public virtual extern int GetRecordNumInBuf();
        [DispId(6)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetTblName();
        [DispId(7)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetVerChar();
        [DispId(8)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetNdxName(short nIndex);
        [DispId(9)]
        public virtual extern short StoreVersionToDB(int StaDate, int EndDate);
        [DispId(10)]
        public virtual extern int CountAppendLogics(short Id3, int Ncode, short Seq);
        /// <summary>
        /// Type and Logic are passed by reference, so the COM method can write values back into the
        /// caller's variables alongside the int it returns.
        /// </summary>
        [DispId(11)]
        public virtual extern int GetAppendLogics(short Id3, int Ncode, short Seq, ref short type, ref int Logic);
        [DispId(12)]
        public virtual extern short IsKikan();
        [DispId(13)]
        public virtual extern short AddAppendLogic(short Id3, int Ncode, short Seq, short type, int Logic, int kikan);
        [DispId(14)]
        public virtual extern int GetAppendLogicsWithCvisit(short Id3, int Ncode, short Seq, int cvisit, ref short type, ref int Logic);
        [DispId(15)]
        public virtual extern int GetAppendLogicsAndKikan(short Id3, int Ncode, short Seq, ref short type, ref int Logic, ref int kikan);
    }
}
