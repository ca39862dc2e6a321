/*
 * Wraps a creatable COM class whose extern members run on the COM object. Its record objects go
 * out through Get and Set and come back through StoreToDB as IDispatch pointers. It adds a lookup
 * that returns a double from a service code string.
 */
using System;
using System.Runtime.InteropServices;

namespace CyteRio
{
    [TypeLibType(TypeLibTypeFlags.FCanCreate)]
    [Guid("CDCF1162-9543-405B-BF85-D00C151F8699")]
    [ClassInterface(ClassInterfaceType.None)]
    [ComImport]
    public class CDrsOleKaigoscPoolClass : IDrsOleKaigoscPool, CDrsOleKaigoscPool
    {
        /// <summary>
        /// Unlike the pool that returns a VARIANT from Select, this Select returns a short straight
        /// from the COM call.
        /// </summary>
        [DispId(3)]
        public virtual extern short Select();
        [DispId(4)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object Get(short ctr);
        [DispId(5)]
        public virtual extern short StoreToDB([MarshalAs(UnmanagedType.IDispatch)] object Logic, short mode);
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
        /// <summary>
        /// The double is the return value, while pnResult is passed by reference so the COM method
        /// can also write a separate short into the caller's variable.
        /// </summary>
        [DispId(14)]
        public virtual extern double GetTanisuuFromServiceCode([MarshalAs(UnmanagedType.BStr)] string bstrServiceCode, int cvisit, ref short pnResult);
    }
}
