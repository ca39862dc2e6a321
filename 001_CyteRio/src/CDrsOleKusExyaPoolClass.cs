/*
 * Wraps a creatable COM class through ITorvilioOleKusExyaPool, forwarding every extern member to
 * the COM object. Records leave as IDispatch objects from Get and Set and return through
 * StoreToDB, and strings come back from BSTRs.
 */
using System;
using System.Runtime.InteropServices;

namespace CyteRio
{
    [ClassInterface(ClassInterfaceType.None)]
    [TypeLibType(TypeLibTypeFlags.FCanCreate)]
    [Guid("8B84CA53-B6BA-4A79-8295-E56F980D0396")]
    [ComImport]
    public class CDrsOleKusExyaPoolClass : ITorvilioOleKusExyaPool, CDrsOleKusExyaPool
    {
        /// <summary>
        /// Select returns a short from the COM call rather than a VARIANT.
        /// </summary>
        [DispId(3)]
        public virtual extern short Select();
        [DispId(4)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object Get(short ctr);
        /// <summary>
        /// Logic is passed to COM as an IDispatch pointer, so it must be an object the marshaler
        /// can expose that way.
        /// </summary>
        [DispId(5)]
        public virtual extern short StoreToDB([MarshalAs(UnmanagedType.IDispatch)] object Logic, short mode);
        /// <summary>
        /// Both arguments are passed by reference, so the COM method can write two ints back into
        /// the caller's variables.
        /// </summary>
        [DispId(6)]
        public virtual extern short GetVersion(ref int StartCvisit, ref int EndCvisit);
        [DispId(7)]
        public virtual extern void Zap();
        [DispId(8)]
        public virtual extern int GetRecordNumInBuf();
        [DispId(9)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetTblName();
        [DispId(10)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object Set();
        [DispId(11)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetVerChar();
        [DispId(12)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetNdxName(short nIndex);
        [DispId(13)]
        public virtual extern short StoreVersionToDB(int StaDate, int EndDate);
    }
}
