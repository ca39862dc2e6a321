/*
 * Wraps a creatable COM class whose extern members are forwarded to the COM object, with strings
 * crossing the boundary as BSTRs in both directions.
 */
using System;
using System.Runtime.InteropServices;

namespace CyteRio
{
    [ClassInterface(ClassInterfaceType.None)]
    [TypeLibType(TypeLibTypeFlags.FCanCreate)]
    [Guid("AC0458B7-1CEA-101D-B871-EA224B33045E")]
    [ComImport]
    public class CDrsOleGetupClass : IDrsOleGetup, CDrsOleGetup
    {
        /// <summary>
        /// The BStr return marshalling turns the COM string into a managed string, so callers never
        /// handle the BSTR themselves.
        /// </summary>
        [DispId(2)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetGetupDatName(short loc);
        [DispId(3)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetDatName(short loc);
        [DispId(4)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetDatDescription(short loc);
        [DispId(5)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetDatDateAndAuthor(short loc);
        /// <summary>
        /// lpDatName is converted to a BSTR for the call and the result is converted back, so both
        /// directions go through the marshaler.
        /// </summary>
        [DispId(6)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string SrchGetupDatName([MarshalAs(UnmanagedType.BStr)] string lpDatName);
        [DispId(7)]
        public virtual extern short InitGetupInfo();
        [DispId(8)]
        public virtual extern short GetDatLocation([MarshalAs(UnmanagedType.BStr)] string lpDatName);
        [DispId(9)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetFullPathGetupDatName(short loc);
    }
}
