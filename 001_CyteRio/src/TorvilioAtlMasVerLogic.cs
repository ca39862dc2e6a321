/*
 * Declares managed views of nine dual COM interfaces, so that managed code can call native objects
 * through stubs the runtime supplies instead of through its own code. Six of them share one
 * surface for getting pools, copying tables and testing for a table. Five of those six are
 * identical; the Setmenu one drops DeleteObject and MakeNewTableByCopy and numbers its DispIds
 * from 1. The other three share a pool surface that selects, reads and stores records, reports
 * version bounds and returns names. Every object argument or result is an untyped IDispatch
 * reference, and each member's position in its interface fixes its vtable slot.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace CyteRio
{
    /// <summary>
    /// When a COM object is cast to this interface, the runtime queries it for this Guid, so
    /// changing the Guid makes that cast fail. TypeLibType 0x1040 combines the FDual (0x40) and
    /// FDispatchable (0x1000) flags. With no InterfaceType attribute the interface is treated as
    /// dual, so the members below take vtable slots after IUnknown and IDispatch in the order they
    /// are declared.
    /// </summary>
    [ComImport, TypeLibType(0x1040), Guid("7A943043-9300-4CAF-BB56-7FF14C6A4482")]
    public interface ITorvilioAtlMasVerLogic
    {

        /// <summary>
        /// None of these methods has a body. InternalCall lets the runtime forward each call to the
        /// native object, and because PreserveSig is not set, a failing HRESULT surfaces as an
        /// exception instead of a return value.
        /// </summary>
        [DispId(0x00000001)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        void DeleteObject();

        /// <summary>
        /// The int goes by value. The returned IDispatch pointer comes back wrapped as a plain
        /// object, and a null pointer comes back as null, so check the result before casting it to
        /// any interface.
        /// </summary>
        [DispId(0x00000002)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        object GetPool([In] int cvisit);

        /// <summary>
        /// GetPrevPool and GetNextPool each take a pool reference and return another, so a walk
        /// begins from a GetPool or GetPoolWithTblName result and feeds each result back in. What
        /// comes back past either end is decided by the native object.
        /// </summary>
        [DispId(0x00000003)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        object GetPrevPool([In, MarshalAs(UnmanagedType.IDispatch)] object POOL);

        [DispId(0x00000004)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        object GetNextPool([In, MarshalAs(UnmanagedType.IDispatch)] object POOL);

        /// <summary>
        /// The runtime makes a BSTR copy of the string for the call and frees it afterwards; a null
        /// string goes across as a null BSTR.
        /// </summary>
        [DispId(0x00000005)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        object GetPoolWithTblName([In, MarshalAs(UnmanagedType.BStr)] string Tablename);

        /// <summary>
        /// Source comes first and destination second. Both are strings, so the compiler cannot
        /// catch the two being swapped.
        /// </summary>
        [DispId(0x00000006)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        object MakeNewTableByCopy([In, MarshalAs(UnmanagedType.BStr)] string SrcTableName, [In, MarshalAs(UnmanagedType.BStr)] string DstTableName);

        /// <summary>
        /// The result is one signed byte, and the shown code gives its values no meaning, so test
        /// it as a number rather than treating it as a bool.
        /// </summary>
        [DispId(0x00000007)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        sbyte IfTableExist([In, MarshalAs(UnmanagedType.BStr)] string Tablename);
    }

    // *********************************************************************//
    // Interface: ITorvilioAtlMasVerRdnMaster
    // GUID:      {CBDB83BE-DF70-44B7-B21E-CA3BEA896FA8}
    // *********************************************************************//
    [ComImport, TypeLibType(0x1040), Guid("CBDB83BE-DF70-44B7-B21E-CA3BEA896FA8")]
    public interface ITorvilioAtlMasVerRdnMaster
    {
        /// <summary>
        /// The member order and DispIds here match ITorvilioAtlMasVerLogic one for one. The same
        /// rules on vtable order apply.
        /// </summary>
        [DispId(0x00000001)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        void DeleteObject();

        /// <summary>
        /// A call on this interface reaches the slot of whatever native object answered this Guid,
        /// even though ITorvilioAtlMasVerLogic has a method of the same name. Moving between the
        /// two interfaces is a separate cast, and so a separate query.
        /// </summary>
        [DispId(0x00000002)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        object GetPool([In] int cvisit);

        [DispId(0x00000003)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        object GetPrevPool([In, MarshalAs(UnmanagedType.IDispatch)] object POOL);

        [DispId(0x00000004)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        object GetNextPool([In, MarshalAs(UnmanagedType.IDispatch)] object POOL);

        [DispId(0x00000005)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        object GetPoolWithTblName([In, MarshalAs(UnmanagedType.BStr)] string Tablename);

        [DispId(0x00000006)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        object MakeNewTableByCopy([In, MarshalAs(UnmanagedType.BStr)] string SrcTableName, [In, MarshalAs(UnmanagedType.BStr)] string DstTableName);

        /// <summary>
        /// IfTableExist holds the last slot, after MakeNewTableByCopy; inserting a member above it
        /// would move this slot and every later call would land on the wrong native method.
        /// </summary>
        [DispId(0x00000007)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        sbyte IfTableExist([In, MarshalAs(UnmanagedType.BStr)] string Tablename);
    }

    // *********************************************************************//
    // Interface: ITorvilioAtlMasVerSBComment
    // GUID:      {BD227589-16E8-44FD-B000-03D20C46D456}
    // *********************************************************************//
    [ComImport, TypeLibType(0x1040), Guid("BD227589-16E8-44FD-B000-03D20C46D456")]
    public interface ITorvilioAtlMasVerSBComment
    {

        /// <summary>
        /// This list has the same layout as ITorvilioAtlMasVerLogic. Keep both in step only if the
        /// native interfaces change together.
        /// </summary>
        [DispId(0x00000001)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        void DeleteObject();

        /// <summary>
        /// GetPool here has the same signature and DispId 2 as on the other logic interfaces, but
        /// the call is bound to this interface's Guid, so it cannot stand in for a reference of
        /// another interface type.
        /// </summary>
        [DispId(0x00000002)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        object GetPool([In] int cvisit);

        [DispId(0x00000003)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        object GetPrevPool([In, MarshalAs(UnmanagedType.IDispatch)] object POOL);

        [DispId(0x00000004)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        object GetNextPool([In, MarshalAs(UnmanagedType.IDispatch)] object POOL);

        [DispId(0x00000005)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        object GetPoolWithTblName([In, MarshalAs(UnmanagedType.BStr)] string Tablename);

        [DispId(0x00000006)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        object MakeNewTableByCopy([In, MarshalAs(UnmanagedType.BStr)] string SrcTableName, [In, MarshalAs(UnmanagedType.BStr)] string DstTableName);

        /// <summary>
        /// IfTableExist keeps the sbyte result of the matching slots elsewhere, and the same
        /// numeric check applies to it.
        /// </summary>
        [DispId(0x00000007)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        sbyte IfTableExist([In, MarshalAs(UnmanagedType.BStr)] string Tablename);
    }

    // *********************************************************************//
    // Interface: ITorvilioAtlMasVerSBCommentExp
    // GUID:      {EDB8EF6D-54AD-484F-8AD0-EC6D9EB1CE53}
    // *********************************************************************//
    [ComImport, TypeLibType(0x1040), Guid("EDB8EF6D-54AD-484F-8AD0-EC6D9EB1CE53")]
    public interface ITorvilioAtlMasVerSBCommentExp
    {
        /// <summary>
        /// DeleteObject has no result to inspect, so a failure shows only as an exception from the
        /// call itself.
        /// </summary>
        [DispId(0x00000001)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        void DeleteObject();

        [DispId(0x00000002)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        object GetPool([In] int cvisit);

        [DispId(0x00000003)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        object GetPrevPool([In, MarshalAs(UnmanagedType.IDispatch)] object POOL);

        [DispId(0x00000004)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        object GetNextPool([In, MarshalAs(UnmanagedType.IDispatch)] object POOL);

        [DispId(0x00000005)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        object GetPoolWithTblName([In, MarshalAs(UnmanagedType.BStr)] string Tablename);

        [DispId(0x00000006)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        object MakeNewTableByCopy([In, MarshalAs(UnmanagedType.BStr)] string SrcTableName, [In, MarshalAs(UnmanagedType.BStr)] string DstTableName);

        /// <summary>
        /// IfTableExist is still the seventh declared member here, so its slot lines up with the
        /// other full logic interfaces.
        /// </summary>
        [DispId(0x00000007)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        sbyte IfTableExist([In, MarshalAs(UnmanagedType.BStr)] string Tablename);
    }

    // *********************************************************************//
    // Interface: ITorvilioAtlMasVerSBCommentLgc
    // GUID:      {84D9046A-19A9-45A2-A1A1-0A61EF752506}
    // *********************************************************************//
    [ComImport, TypeLibType(0x1040), Guid("84D9046A-19A9-45A2-A1A1-0A61EF752506")]
    public interface ITorvilioAtlMasVerSBCommentLgc
    {

        /// <summary>
        /// DeleteObject keeps the first slot after the IDispatch methods, the same position it has
        /// in the other full logic interfaces.
        /// </summary>
        [DispId(0x00000001)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        void DeleteObject();

        [DispId(0x00000002)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        object GetPool([In] int cvisit);

        [DispId(0x00000003)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        object GetPrevPool([In, MarshalAs(UnmanagedType.IDispatch)] object POOL);

        [DispId(0x00000004)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        object GetNextPool([In, MarshalAs(UnmanagedType.IDispatch)] object POOL);

        [DispId(0x00000005)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        object GetPoolWithTblName([In, MarshalAs(UnmanagedType.BStr)] string Tablename);

        [DispId(0x00000006)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        object MakeNewTableByCopy([In, MarshalAs(UnmanagedType.BStr)] string SrcTableName, [In, MarshalAs(UnmanagedType.BStr)] string DstTableName);

        /// <summary>
        /// IfTableExist takes the same BSTR table name as GetPoolWithTblName, so the same string
        /// can be used to test for a table and then fetch its pool.
        /// </summary>
        [DispId(0x00000007)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        sbyte IfTableExist([In, MarshalAs(UnmanagedType.BStr)] string Tablename);
    }

    // *********************************************************************//
    // Interface: ITorvilioAtlMasVerSetmenu
    // GUID:      {E02B1AB2-7C78-45EB-8AD7-68D8F1D1F737}
    // *********************************************************************//
    [ComImport, TypeLibType(0x1040), Guid("E02B1AB2-7C78-45EB-8AD7-68D8F1D1F737")]
    public interface ITorvilioAtlMasVerSetmenu
    {

        /// <summary>
        /// This interface has no DeleteObject, so GetPool takes the first slot and DispId 1. An
        /// object reached through it cannot be driven by code that expects the seven-member layout
        /// of the other logic interfaces.
        /// </summary>
        [DispId(0x00000001)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        object GetPool([In] int cvisit);

        [DispId(0x00000002)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        object GetPrevPool([In, MarshalAs(UnmanagedType.IDispatch)] object POOL);

        [DispId(0x00000003)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        object GetNextPool([In, MarshalAs(UnmanagedType.IDispatch)] object POOL);

        [DispId(0x00000004)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        object GetPoolWithTblName([In, MarshalAs(UnmanagedType.BStr)] string Tablename);

        /// <summary>
        /// There is no MakeNewTableByCopy here, so IfTableExist moves up to the fifth slot and
        /// DispId 5; a late-bound call by DispId 7 would not reach it.
        /// </summary>
        [DispId(0x00000005)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        sbyte IfTableExist([In, MarshalAs(UnmanagedType.BStr)] string Tablename);
    }

    // *********************************************************************//
    // Interface: ITorvilioAtlRdnMasterPool
    // GUID:      {61B79E06-2803-4765-8233-75C4637C157F}
    // *********************************************************************//
    [ComImport, TypeLibType(0x1040), Guid("61B79E06-2803-4765-8233-75C4637C157F")]
    public interface ITorvilioAtlRdnMasterPool
    {
        /// <summary>
        /// Select, Get and GetRecordNumInBuf share no parameter, so any link between them lies in
        /// the native object's state. The short result of Select has no meaning assigned in the
        /// shown code.
        /// </summary>
        [DispId(0x00000001)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        short Select();

        /// <summary>
        /// ctr is a short, with a range of -32768 to 32767. Check an int index before narrowing it,
        /// since an unchecked cast wraps: 40000 becomes -25536.
        /// </summary>
        [DispId(0x00000002)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        object Get([In] short ctr);

        /// <summary>
        /// Logic goes across as its IDispatch pointer along with a short mode; the shown code
        /// defines no mode values, and the short result comes back directly rather than as an
        /// HRESULT.
        /// </summary>
        [DispId(0x00000003)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        short StoreToDB([In, MarshalAs(UnmanagedType.IDispatch)] object Logic, [In] short mode);

        /// <summary>
        /// Both ints are out parameters, so the caller need not set them first. The runtime passes
        /// their addresses and the values are read after the native call returns; the short result
        /// is separate from them.
        /// </summary>
        [DispId(0x00000004)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        short GetVersion(out int StartCvisit, out int EndCvisit);

        /// <summary>
        /// Zap takes no arguments and returns nothing, so nothing in the call reports what it
        /// changed.
        /// </summary>
        [DispId(0x00000005)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        void Zap();

        /// <summary>
        /// The count comes back as an int, wider than the short that Get accepts.
        /// </summary>
        [DispId(0x00000006)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        int GetRecordNumInBuf();

        /// <summary>
        /// DispIds 7 and 8 are not declared. Vtable slots follow declaration order, not DispId, so
        /// GetTblName takes the slot right after GetRecordNumInBuf; the DispId gap matters only for
        /// calls through IDispatch.
        /// </summary>
        [DispId(0x00000009)]
        [return: MarshalAs(UnmanagedType.BStr)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        string GetTblName();

        /// <summary>
        /// Set takes nothing and returns an IDispatch-wrapped object, or null if the native pointer
        /// is null.
        /// </summary>
        [DispId(0x0000000a)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        object Set();

        /// <summary>
        /// The runtime turns the returned BSTR into a managed string and frees the BSTR; a null
        /// BSTR becomes null.
        /// </summary>
        [DispId(0x0000000b)]
        [return: MarshalAs(UnmanagedType.BStr)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        string GetVerChar();

        /// <summary>
        /// nIndex has the same short range as Get's ctr; the name comes back as a BSTR converted to
        /// a string.
        /// </summary>
        [DispId(0x0000000c)]
        [return: MarshalAs(UnmanagedType.BStr)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        string GetNdxName([In] short nIndex);

        /// <summary>
        /// StoreVersionToDB takes two ints in start-then-end order; the shown code gives them no
        /// encoding, and they are passed by value with a short result.
        /// </summary>
        [DispId(0x0000000d)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        short StoreVersionToDB([In] int StaDate, [In] int EndDate);
    }

    // *********************************************************************//
    // Interface: ITorvilioAtlSBCommentExpPool
    // GUID:      {480F9144-4B6D-4D6D-B0DB-A75F2D6284EC}
    // *********************************************************************//
    [ComImport, TypeLibType(0x1040), Guid("480F9144-4B6D-4D6D-B0DB-A75F2D6284EC")]
    public interface ITorvilioAtlSBCommentExpPool
    {

        /// <summary>
        /// The layout is identical to ITorvilioAtlRdnMasterPool, including the gap between DispIds 6
        /// and 9.
        /// </summary>
        [DispId(0x00000001)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        short Select();

        [DispId(0x00000002)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        object Get([In] short ctr);

        /// <summary>
        /// StoreToDB has the same signature and DispId as on ITorvilioAtlRdnMasterPool, but the
        /// call goes to the native object that answered this interface's Guid.
        /// </summary>
        [DispId(0x00000003)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        short StoreToDB([In, MarshalAs(UnmanagedType.IDispatch)] object Logic, [In] short mode);

        [DispId(0x00000004)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        short GetVersion(out int StartCvisit, out int EndCvisit);

        [DispId(0x00000005)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        void Zap();

        [DispId(0x00000006)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        int GetRecordNumInBuf();

        [DispId(0x00000009)]
        [return: MarshalAs(UnmanagedType.BStr)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        string GetTblName();

        [DispId(0x0000000a)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        object Set();

        [DispId(0x0000000b)]
        [return: MarshalAs(UnmanagedType.BStr)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        string GetVerChar();

        [DispId(0x0000000c)]
        [return: MarshalAs(UnmanagedType.BStr)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        string GetNdxName([In] short nIndex);

        /// <summary>
        /// StoreVersionToDB is the last slot, so a member added after it shifts nothing above,
        /// while one inserted earlier would move it.
        /// </summary>
        [DispId(0x0000000d)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        short StoreVersionToDB([In] int StaDate, [In] int EndDate);
    }

    // *********************************************************************//
    // Interface: ITorvilioAtlSBCommentLgcPool
    // GUID:      {92712A6A-927A-4983-9036-1C6426B80572}
    // *********************************************************************//
    [ComImport, TypeLibType(0x1040), Guid("92712A6A-927A-4983-9036-1C6426B80572")]
    public interface ITorvilioAtlSBCommentLgcPool
    {

        /// <summary>
        /// The layout is identical to ITorvilioAtlRdnMasterPool, including the gap between DispIds 6
        /// and 9.
        /// </summary>
        [DispId(0x00000001)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        short Select();

        /// <summary>
        /// Get's short index range applies here as on the other pool interfaces, so narrow int
        /// indexes with a check.
        /// </summary>
        [DispId(0x00000002)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        object Get([In] short ctr);

        /// <summary>
        /// The Logic argument is any IDispatch object; nothing in the declaration ties it to one of
        /// the logic interfaces.
        /// </summary>
        [DispId(0x00000003)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        short StoreToDB([In, MarshalAs(UnmanagedType.IDispatch)] object Logic, [In] short mode);

        [DispId(0x00000004)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        short GetVersion(out int StartCvisit, out int EndCvisit);

        [DispId(0x00000005)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        void Zap();

        [DispId(0x00000006)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        int GetRecordNumInBuf();

        [DispId(0x00000009)]
        [return: MarshalAs(UnmanagedType.BStr)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        string GetTblName();

        [DispId(0x0000000a)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        object Set();

        [DispId(0x0000000b)]
        [return: MarshalAs(UnmanagedType.BStr)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        string GetVerChar();

        [DispId(0x0000000c)]
        [return: MarshalAs(UnmanagedType.BStr)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        string GetNdxName([In] short nIndex);

        /// <summary>
        /// StoreVersionToDB is the last declared member and keeps DispId 13, the same as in the
        /// other two pool interfaces.
        /// </summary>
        [DispId(0x0000000d)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        short StoreVersionToDB([In] int StaDate, [In] int EndDate);
    }
}
