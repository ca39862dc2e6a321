/*
 * Wraps a creatable COM class whose extern members run on the COM object. Record objects are
 * exchanged as IDispatch pointers: Get and Set hand them out, and StoreToDB takes one back. Select
 * returns a VARIANT rather than a status number.
 */
using System;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.ComTypes;

namespace CyteRio
{
    [ClassInterface(ClassInterfaceType.None)]
    [Guid("91766D43-DB0C-4A53-BFB8-5B1702D9032D")]
    [TypeLibType(TypeLibTypeFlags.FCanCreate)]
    [ComImport]
    public class CDrsOleGovMasterPoolClass : IDrsOleGovMasterPool, CDrsOleGovMasterPool
    {
        /// <summary>
        /// UnmanagedType.Struct on an object return means the COM result is a VARIANT, which the
        /// marshaler converts to whatever managed value it holds.
        /// </summary>
        [DispId(3)]
        [return: MarshalAs(UnmanagedType.Struct)]
        public virtual extern object Select();
        /// <summary>
        /// The result is marshalled as IDispatch, so the caller receives an object usable
        /// late-bound or cast to a matching interface.
        /// </summary>
        [DispId(4)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object Get(short ctr);
        /// <summary>
        /// Logic must be marshallable as IDispatch, since it is handed to COM as that interface
        /// pointer; mode travels as a plain short.
        /// </summary>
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
        [DispId(14)]
        public virtual extern short SetCDencd([MarshalAs(UnmanagedType.BStr)] string Dencd);
        [DispId(15)]
        public virtual extern int GetCvisit();
        [DispId(16)]
        public virtual extern short SetCvisit(int cvisit);
        [DispId(17)]
        public virtual extern short GetLastUpdateDate();
    }
}
