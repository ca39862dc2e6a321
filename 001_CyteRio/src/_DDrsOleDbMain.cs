/*
 * Declares the hidden dispatch interface of a main COM object. Its members take and return BSTR
 * strings, return created objects as IDispatch, and pass numeric settings as ints or shorts.
 */
using System;
using System.Runtime.InteropServices;

namespace CyteRio
{
    [TypeLibType(TypeLibTypeFlags.FHidden | TypeLibTypeFlags.FDispatchable), Guid("AC0458A8-1CEA-101D-B871-EA224B33045E"), ComImport, InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface _DDrsOleDbMain
    {
        /// <summary>
        /// The name is sent as a BSTR, and the created object comes back as an untyped IDispatch
        /// reference.
        /// </summary>
        [DispId(1)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object CreateObject([MarshalAs(UnmanagedType.BStr)] string ObjectName);
        [DispId(2)]
        void DeleteObject([MarshalAs(UnmanagedType.BStr)] string ObjectName);
        [DispId(3)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetPathname([MarshalAs(UnmanagedType.BStr)] string Tablename);
        [DispId(4)]
        void ForceRelease();
        [DispId(5)]
        short CheckZombi();
        [DispId(6)]
        short DeleteWndForDbman();
        [DispId(7)]
        int GetPhantomFileterNum();
        [DispId(8)]
        int SetPhantomFileterNum(int num);
        [DispId(9)]
        int SetChkKikan(int val);
        [DispId(10)]
        short SetServer([MarshalAs(UnmanagedType.BStr)] string serverName);
        [DispId(11)]
        void ZapCache();
        [DispId(12)]
        short SetFileTbl([MarshalAs(UnmanagedType.BStr)] string fileTblName);
        /// <summary>
        /// -552 is the standard COM DISPID_ABOUTBOX id, so the server must expose AboutBox under
        /// that reserved number.
        /// </summary>
        [DispId(-552)]
        void AboutBox();
    }
}
