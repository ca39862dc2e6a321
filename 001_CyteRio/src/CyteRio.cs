/*
 * Declares managed wrappers for COM classes so .NET code can construct them with new and call
 * their native implementations. Each class is marked ComImport with a Guid, so constructing it
 * asks COM to create the object registered under that class ID. Every method is extern with no
 * managed body, and the runtime routes each call to the COM object through the interfaces the
 * class lists. Strings cross the boundary as BSTRs, and object results come back as IDispatch
 * references wrapped in runtime callable wrappers. DrsOleDbMainClass also names an event source,
 * so handlers can be attached through its _Event interface.
 */
namespace CyteRio
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using System.Security;

    /// <summary>
    /// FControl marks this coclass as an ActiveX control in its type library, and FCanCreate lets
    /// COM instantiate it. ComSourceInterfaces takes a null-separated list of outgoing interfaces,
    /// ended by a double null, which the runtime uses to hook .NET event handlers to COM connection
    /// points. ClassInterfaceType.None means no class interface is generated, so callers reach the
    /// members only through the implemented interfaces.
    /// </summary>
    [Guid("AC0458A7-1CEA-101D-B871-EA224B33045E")]
    [ComImport]
    [ComSourceInterfaces("CyteRio._DDrsOleDbMainEvents\0\0")]
    [ClassInterface(ClassInterfaceType.None)]
    [TypeLibType(TypeLibTypeFlags.FCanCreate | TypeLibTypeFlags.FControl)]
    public class DrsOleDbMainClass : _DDrsOleDbMain, DrsOleDbMain, _DDrsOleDbMainEvents_Event
    {
        /// <summary>
        /// The result is a late-bound IDispatch object, so callers must cast it to a known
        /// interface or use dynamic dispatch to reach its members.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(1)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object CreateObject([MarshalAs(UnmanagedType.BStr)] string ObjectName);

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(2)]
        public virtual extern void DeleteObject([MarshalAs(UnmanagedType.BStr)] string ObjectName);

        /// <summary>
        /// The table name is sent as a BSTR and the path is returned as a new BSTR, which the
        /// marshaler converts into a managed string.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(3)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetPathname([MarshalAs(UnmanagedType.BStr)] string Tablename);

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(4)]
        public virtual extern void ForceRelease();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(5)]
        public virtual extern short CheckZombi();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(6)]
        public virtual extern short DeleteWndForDbman();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(7)]
        public virtual extern int GetPhantomFileterNum();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(8)]
        public virtual extern int SetPhantomFileterNum(int num);

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(9)]
        public virtual extern int SetChkKikan(int val);

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(10)]
        public virtual extern short SetServer([MarshalAs(UnmanagedType.BStr)] string serverName);

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(11)]
        public virtual extern void ZapCache();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(12)]
        public virtual extern short SetFileTbl([MarshalAs(UnmanagedType.BStr)] string fileTblName);

        /// <summary>
        /// -552 is the standard OLE dispatch ID for showing a control's About box, so containers
        /// can invoke it without knowing the rest of this class.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(-552)]
        public virtual extern void AboutBox();
    }

    /// <summary>
    /// This wrapper exposes the same table-name, index-name and version-storing members as
    /// IDrsAtlKSSetPool, but with DispIds 3 to 5 instead of 1 to 3. Late-bound calls use the
    /// DispIds declared on the type being called.
    /// </summary>
    [ComImport()]
    [Guid("C2D32925-8792-4311-BAC0-7293BD0D5D46")]
    [TypeLibType(TypeLibTypeFlags.FCanCreate)]
    [ClassInterface(ClassInterfaceType.None)]
    public class DrsOleKSSetPoolClass : IDrsOleKSSetPool, DrsOleKSSetPool
    {
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(3)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetTblName();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(4)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetNdxName(short nIndex);

        /// <summary>
        /// Both dates are passed to the native method as plain 32-bit integers.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(5)]
        public virtual extern short StoreVersionToDB(int StaDate, int EndDate);
    }

    [ComImport()]
    [Guid("F16B0BF6-924A-4CBE-B53C-C1D07E019167")]
    [TypeLibType(TypeLibTypeFlags.FCanCreate)]
    [ClassInterface(ClassInterfaceType.None)]
    public class DrsOleMasVerKSSetClass : IDrsOleMasVerKSSet, DrsOleMasVerKSSet
    {
        /// <summary>
        /// The pool argument and the result both travel as IDispatch pointers, so a managed object
        /// passed here is exposed to COM through a callable wrapper.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(1)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object GetPrevPool([MarshalAs(UnmanagedType.IDispatch)] object POOL);

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(2)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object GetNextPool([MarshalAs(UnmanagedType.IDispatch)] object POOL);

        /// <summary>
        /// The int argument goes to the native method unchanged, and the matching pool comes back
        /// as a late-bound IDispatch object.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(3)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object GetPool(int cvisit);

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(4)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object GetPoolWithTblName([MarshalAs(UnmanagedType.BStr)] string Tablename);

        /// <summary>
        /// The result is a signed 8-bit value (sbyte), not a bool, so callers compare it
        /// numerically.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(5)]
        public virtual extern sbyte IfTableExist([MarshalAs(UnmanagedType.BStr)] string Tablename);
    }

    /// <summary>
    /// This class declares the same five members as DrsOleMasVerKSSetClass, but GetPool,
    /// GetPrevPool and GetNextPool have different DispIds. Each DispId must match the one the COM
    /// type itself publishes.
    /// </summary>
    [ComImport()]
    [Guid("067DEB6A-E129-4F4A-A9CF-6BCAAECA2A03")]
    [TypeLibType(TypeLibTypeFlags.FCanCreate)]
    [ClassInterface(ClassInterfaceType.None)]
    public class DrsOleMasVerSetmenuClass : ITorvilioOleMasVerSetmenu, DrsOleMasVerSetmenu
    {
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(1)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object GetPool(int cvisit);

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(2)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object GetPrevPool([MarshalAs(UnmanagedType.IDispatch)] object POOL);

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(3)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object GetNextPool([MarshalAs(UnmanagedType.IDispatch)] object POOL);

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(4)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object GetPoolWithTblName([MarshalAs(UnmanagedType.BStr)] string Tablename);

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(5)]
        public virtual extern sbyte IfTableExist([MarshalAs(UnmanagedType.BStr)] string Tablename);
    }

    [ComImport()]
    [Guid("973D12E8-D5DE-4AEF-A533-90F55FA46AA6")]
    [TypeLibType(TypeLibTypeFlags.FCanCreate)]
    [ClassInterface(ClassInterfaceType.None)]
    public class DrsOleSetmenuPoolClass : IDrsOleSetmenuPool, DrsOleSetmenuPool
    {
        /// <summary>
        /// The index is a 16-bit short, matching the index-name getter on the other pool wrappers.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(3)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetNdxName(short Index);

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(4)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetTblName();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(5)]
        public virtual extern short StoreVersionToDB(int StaDate, int EndDate);
    }
}
