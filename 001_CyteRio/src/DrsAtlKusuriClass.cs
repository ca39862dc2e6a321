/*
 * Wraps a creatable COM class with one BSTR getter and four store calls. Each store call takes no
 * arguments and returns a short from the component.
 */
namespace CyteRio
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// The GUID selects the registered class, reached through IDrsAtlKusuri and DrsAtlKusuri.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None), Guid("A20A3D70-862D-4FF7-AE72-B3CAD2530933"), TypeLibType(TypeLibTypeFlags.FCanCreate), ComImport]
    public class DrsAtlKusuriClass : IDrsAtlKusuri, DrsAtlKusuri
    {
        // Methods
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(1)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetAllFld();
        /// <summary>
        /// StoreFukusaToDB and the three store calls after it use DispIds 43 to 46. Those ids must
        /// match the component's type library for late-bound callers.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(43)]
        public virtual extern short StoreFukusaToDB();
        [DispId(46), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern short StoreSeibunGrossToDB();
        /// <summary>
        /// StoreFullnameToDB returns a short and takes no input, so whatever it stores comes from
        /// the component's own state.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(44)]
        public virtual extern short StoreFullnameToDB();
        [DispId(45), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern short StoreKikakuToDB();
    }
}
