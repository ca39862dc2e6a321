/*
 * Wraps a creatable COM class with a few extern members that are forwarded to the COM object: one
 * returns a BSTR string and the rest return short values.
 */
using System;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.ComTypes;

namespace CyteRio
{
    [ClassInterface(ClassInterfaceType.None)]
    [Guid("AC0458B3-1CEA-101D-B871-EA224B33045E")]
    [TypeLibType(TypeLibTypeFlags.FCanCreate)]
    [ComImport]
    public class CDrsOleKusuriClass : ITorvilioOleKusuri, CDrsOleKusuri
    {
        /// <summary>
        /// The DispIds here are not consecutive because each one is fixed by the COM type library,
        /// not by the order of declaration.
        /// </summary>
        [DispId(30)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetAllFld();
        [DispId(38)]
        public virtual extern short StoreFukusaToDB();
        [DispId(39)]
        public virtual extern short StoreFullnameToDB();
        [DispId(41)]
        public virtual extern short StoreKikakuToDB();
        [DispId(46)]
        public virtual extern short StoreSeibunGrossToDB();
    }
}
