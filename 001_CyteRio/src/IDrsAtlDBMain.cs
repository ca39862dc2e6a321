/*
 * Describes the dual COM interface for the main database object, which creates and deletes named
 * objects, resolves table paths and exposes settings and cache control.
 */
namespace CyteRio
{
    using System;
    using System.Runtime.InteropServices;
    using System.Security;

    /// <summary>
    /// In a dual interface the member order sets the vtable layout, so inserting or reordering
    /// members breaks early-bound calls, while DispIds serve only late-bound calls.
    /// </summary>
    [Guid("240E1F3F-230B-47E9-A2A8-78157560ABBD")]
    [ComImport()]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    [TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    public interface IDrsAtlDBMain
    {
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [DispId(1)]
        object CreateObject([In, MarshalAs(UnmanagedType.BStr)] string ObjectName);
        [DispId(2)]
        void DeleteObject([In, MarshalAs(UnmanagedType.BStr)] string ObjectName);
        [DispId(3)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetPathname([In, MarshalAs(UnmanagedType.BStr)] string Tablename);
        [DispId(4)]
        void ForceRelease();
        [DispId(5)]
        short CheckZombi();
        [DispId(6)]
        short DeleteWndForDbman();
        [DispId(7)]
        int GetPhantomFileterNum();
        [DispId(8)]
        int SetPhantomFileterNum([In] int num);
        /// <summary>
        /// The return is a signed byte here, marshaled as an 8-bit integer.
        /// </summary>
        [DispId(9)]
        sbyte SetChkKikan([In] int val);
        [DispId(10)]
        void ZapCache();
        [DispId(11)]
        short SetServer([In, MarshalAs(UnmanagedType.BStr)] string serverName);
        [DispId(12)]
        short SetFileTbl([In, MarshalAs(UnmanagedType.BStr)] string fileTblName);
        /// <summary>
        /// -552 is the standard OLE About box DispId.
        /// </summary>
        [DispId(-552)]
        void AboutBox();
    }
}
