/*
 * Declares a managed wrapper for a COM class, so .NET code can create the object with new and call
 * it; the runtime finds the registered class by its GUID and forwards each extern call to it. No
 * member has a managed body, so all behaviour lives in the component. Strings cross the boundary
 * as BSTRs, and CreateObject hands back an IDispatch object that callers use late-bound.
 */
namespace CyteRio
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// ComImport with this Guid makes new create the registered class, and FCanCreate marks it as
    /// creatable. ClassInterfaceType.None means no class interface is generated, so the members are
    /// reached through IDrsAtlDBMain and DrsAtlDBMain. Each DispId must match the component's type
    /// library for late-bound callers.
    /// </summary>
    [ComImport, Guid("56834FA6-D290-40FE-8344-0D673C2BE811"), TypeLibType(TypeLibTypeFlags.FCanCreate), ClassInterface(ClassInterfaceType.None)]
    public class DrsAtlDBMainClass : IDrsAtlDBMain, DrsAtlDBMain
    {
        // Methods
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(1)]
        public virtual extern object CreateObject([MarshalAs(UnmanagedType.BStr), In] string ObjectName);
        /// <summary>
        /// DeleteObject takes the same kind of ObjectName string as CreateObject and returns
        /// nothing, so a failing HRESULT from the component shows up only as a COMException.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(2)]
        public virtual extern void DeleteObject([MarshalAs(UnmanagedType.BStr), In] string ObjectName);
        /// <summary>
        /// The one-byte result is marshaled as a signed sbyte, so a value above 127 from the
        /// component arrives negative.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(9)]
        public virtual extern sbyte SetChkKikan([In] int val);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(7)]
        public virtual extern int GetPhantomFileterNum();
        /// <summary>
        /// Both the Tablename argument and the result cross as BSTRs.
        /// </summary>
        [return: MarshalAs(UnmanagedType.BStr)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(3)]
        public virtual extern string GetPathname([MarshalAs(UnmanagedType.BStr), In] string Tablename);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(4)]
        public virtual extern void ForceRelease();
        /// <summary>
        /// DispId -552 is the standard ActiveX DISPID_ABOUTBOX, so containers that ask for the
        /// about box by that id reach this member.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(-552)]
        public virtual extern void AboutBox();
        /// <summary>
        /// This is the setter paired with GetPhantomFileterNum (DispIds 8 and 7); it returns an int
        /// of its own.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(8)]
        public virtual extern int SetPhantomFileterNum([In] int num);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(6)]
        public virtual extern short DeleteWndForDbman();
        /// <summary>
        /// SetFileTbl and SetServer each pass one BSTR name in and return a short from the
        /// component.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(12)]
        public virtual extern short SetFileTbl([MarshalAs(UnmanagedType.BStr), In] string fileTblName);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(11)]
        public virtual extern short SetServer([MarshalAs(UnmanagedType.BStr), In] string serverName);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(5)]
        public virtual extern short CheckZombi();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(10)]
        public virtual extern void ZapCache();
    }
}
