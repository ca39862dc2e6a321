/*
 * Wraps a creatable COM class whose lookups are keyed by a short loc or by a BSTR name. Each
 * member is an extern runtime call into the component. GetDatLocation turns a name into a short,
 * the same type the loc-based getters take.
 */
namespace CyteRio
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// The GUID picks the registered class. Members are reached through IDrsAtlGetup and
    /// DrsAtlGetup, because no class interface is generated.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None), ComImport, TypeLibType(TypeLibTypeFlags.FCanCreate), Guid("13BAF67C-70C7-4574-AD60-BA9975338755")]
    public class DrsAtlGetupClass : IDrsAtlGetup, DrsAtlGetup
    {
        // Methods
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(2)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetDatName([In] short loc);
        /// <summary>
        /// Like GetDatName, this takes the short loc by value and returns a BSTR marshaled to a
        /// string.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(3)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetDatDescription([In] short loc);
        /// <summary>
        /// This goes from name to short, the reverse direction of the loc-based getters.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(7)]
        public virtual extern short GetDatLocation([MarshalAs(UnmanagedType.BStr), In] string lpDatName);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(4)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetDatDateAndAuthor([In] short loc);
        /// <summary>
        /// GetFullPathGetupDatName and GetGetupDatName both take a loc. They are separate dispatch
        /// members (8 and 1).
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(8)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetFullPathGetupDatName([In] short loc);
        [DispId(1), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetGetupDatName([In] short loc);
        /// <summary>
        /// InitGetupInfo takes no arguments and returns a short from the component.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(6)]
        public virtual extern short InitGetupInfo();
        /// <summary>
        /// The name goes in as a BSTR and the result comes back as one.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(5)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string SrchGetupDatName([MarshalAs(UnmanagedType.BStr), In] string lpDatName);
    }
}
