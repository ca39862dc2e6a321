/*
 * Describes the dual COM interface that looks up data-file names, descriptions, date and author
 * text and full paths by a short location index, and searches by name.
 */
namespace CyteRio
{
    using System;
    using System.Runtime.InteropServices;
    using System.Security;

    /// <summary>
    /// Each getter takes the same short location argument, so a value returned by GetDatLocation
    /// can be passed straight to the others.
    /// </summary>
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    [TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    [Guid("6801C9F3-1897-4B2D-9CEF-D0B6B769E582")]
    [ComImport()]
    public interface IDrsAtlGetup
    {
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(1)]
        string GetGetupDatName([In] short loc);
        [DispId(2)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetDatName([In] short loc);
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(3)]
        string GetDatDescription([In] short loc);
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(4)]
        string GetDatDateAndAuthor([In] short loc);
        [DispId(5)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string SrchGetupDatName([In, MarshalAs(UnmanagedType.BStr)] string lpDatName);
        [DispId(6)]
        short InitGetupInfo();
        /// <summary>
        /// Returns a short location for the given name, in the same type the loc parameters expect.
        /// </summary>
        [DispId(7)]
        short GetDatLocation([In, MarshalAs(UnmanagedType.BStr)] string lpDatName);
        [DispId(8)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetFullPathGetupDatName([In] short loc);
    }
}
