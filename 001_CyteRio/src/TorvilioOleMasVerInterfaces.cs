/*
 * Declares COM dispatch interfaces through which managed code drives objects implemented outside
 * the program. Five interfaces hand out pool objects by an int, by table name or by a neighbouring
 * pool. Two pool interfaces select, store and report versions. Every interface is
 * InterfaceIsIDispatch, so each call goes through IDispatch::Invoke with the DispId shown; the
 * ids, not the order of declaration, must match the server. Pools come back typed as object, so a
 * caller casts them to the pool interface it expects, which makes the runtime query the object for
 * that interface's Guid.
 */
using System.Runtime.InteropServices;

namespace CyteRio
{
    /// <summary>
    /// Casting a COM object to this interface makes the runtime call QueryInterface with this Guid,
    /// so the Guid must match the one the server registers.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute]
    [System.Runtime.InteropServices.GuidAttribute("AC0458B4-1CEA-101D-B871-EA224B33045E")]
    [System.Runtime.InteropServices.TypeLibTypeAttribute(TypeLibTypeFlags.FDispatchable)]
    [System.Runtime.InteropServices.InterfaceTypeAttribute(ComInterfaceType.InterfaceIsIDispatch)]
    public interface ITorvilioOleMasVerLogic
    {
        /// <summary>
        /// The int goes by value to dispatch id 2, and the IDispatch pointer that comes back is
        /// wrapped in a runtime callable wrapper typed as object.
        /// </summary>
        [DispId(2)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object GetPool(int cvisit);
        
        /// <summary>
        /// The pool argument is marshalled as an IDispatch pointer, and a null argument is sent as
        /// a null pointer; what the server does with null is decided on its side.
        /// </summary>
        [DispId(3)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object GetPrevPool([MarshalAs(UnmanagedType.IDispatch)] object POOL);
        
        [DispId(4)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object GetNextPool([MarshalAs(UnmanagedType.IDispatch)] object POOL);
        
        /// <summary>
        /// The table name is marshalled as a BSTR, and a null string becomes a null BSTR rather
        /// than an empty one.
        /// </summary>
        [DispId(5)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object GetPoolWithTblName([MarshalAs(UnmanagedType.BStr)] string Tablename);

        /// <summary>
        /// Arguments go in declared order, source first and destination second, so swapping them at
        /// a call site reverses the copy.
        /// </summary>
        [DispId(6)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object MakeNewTableByCopy([MarshalAs(UnmanagedType.BStr)] string SrcTableName, [MarshalAs(UnmanagedType.BStr)] string DstTableName);
        
        /// <summary>
        /// The result is a signed byte rather than bool, so callers test the raw value the server
        /// returns.
        /// </summary>
        [DispId(7)]
        sbyte IfTableExist([MarshalAs(UnmanagedType.BStr)] string Tablename);
        
        /// <summary>
        /// Dispatch uses id 1 even though this member is declared last; moving it in the source
        /// changes nothing, but renumbering it would.
        /// </summary>
        [DispId(1)]
        void DeleteObject();
    }

    /// <summary>
    /// This interface has the same members and DispIds as ITorvilioOleMasVerLogic but its own Guid.
    /// The two are separate COM types, so one cannot be cast to the other.
    /// </summary>
    [ComImport]
    [System.Runtime.InteropServices.GuidAttribute("8F08260D-B601-45E1-B0E1-3F4A3237073F")]
    [System.Runtime.InteropServices.TypeLibTypeAttribute(TypeLibTypeFlags.FDispatchable)]
    [System.Runtime.InteropServices.InterfaceTypeAttribute(ComInterfaceType.InterfaceIsIDispatch)]
    public interface ITorvilioOleMasVerRdnMaster
    {
        [DispId(2)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object GetPool(int cvisit);
        
        [DispId(3)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object GetPrevPool([MarshalAs(UnmanagedType.IDispatch)] object POOL);

        [DispId(4)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object GetNextPool([MarshalAs(UnmanagedType.IDispatch)] object POOL);
        
        [DispId(5)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object GetPoolWithTblName([MarshalAs(UnmanagedType.BStr)] string Tablename);
        
        [DispId(6)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object MakeNewTableByCopy([MarshalAs(UnmanagedType.BStr)] string SrcTableName, [MarshalAs(UnmanagedType.BStr)] string DstTableName);
        
        [DispId(7)]
        sbyte IfTableExist([MarshalAs(UnmanagedType.BStr)] string Tablename);
        
        /// <summary>
        /// As in the interface above, DeleteObject is reached through id 1, which is only valid for
        /// the interfaces that keep this numbering.
        /// </summary>
        [DispId(1)]
        void DeleteObject();
    }

    /// <summary>
    /// Same members and ids as the two interfaces above under another Guid, so a wrapper obtained
    /// for one cannot be cast to this one.
    /// </summary>
    [ComImport]
    [GuidAttribute("937534B7-5685-438E-9D2B-FB302BB072BE")]
    [System.Runtime.InteropServices.TypeLibTypeAttribute(TypeLibTypeFlags.FDispatchable)]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface ITorvilioOleMasVerSBComment
    {
        [DispId(2)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object GetPool(int cvisit);
        
        [DispId(3)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object GetPrevPool([MarshalAs(UnmanagedType.IDispatch)] object POOL);

        [DispId(4)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object GetNextPool([MarshalAs(UnmanagedType.IDispatch)] object POOL);
        
        [DispId(5)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object GetPoolWithTblName([MarshalAs(UnmanagedType.BStr)] string Tablename);
        
        [DispId(6)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object MakeNewTableByCopy([MarshalAs(UnmanagedType.BStr)] string SrcTableName, [MarshalAs(UnmanagedType.BStr)] string DstTableName);
        
        [DispId(7)]
        sbyte IfTableExist([MarshalAs(UnmanagedType.BStr)] string Tablename);
        
        [DispId(1)]
        void DeleteObject();
    }

    /// <summary>
    /// Another copy of the seven-member layout with its own Guid.
    /// </summary>
    [ComImport]
    [GuidAttribute("F5695031-79E6-411F-BDE2-781FE7504740")]
    [System.Runtime.InteropServices.TypeLibTypeAttribute(TypeLibTypeFlags.FDispatchable)]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface ITorvilioOleMasVerSBCommentExp
    {
        [DispId(2)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object GetPool(int cvisit);
        
        [DispId(3)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object GetPrevPool([MarshalAs(UnmanagedType.IDispatch)] object POOL);

        [DispId(4)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object GetNextPool([MarshalAs(UnmanagedType.IDispatch)] object POOL);
        
        [DispId(5)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object GetPoolWithTblName([MarshalAs(UnmanagedType.BStr)] string Tablename);
        
        [DispId(6)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object MakeNewTableByCopy([MarshalAs(UnmanagedType.BStr)] string SrcTableName, [MarshalAs(UnmanagedType.BStr)] string DstTableName);
        
        [DispId(7)]
        sbyte IfTableExist([MarshalAs(UnmanagedType.BStr)] string Tablename);
        
        [DispId(1)]
        void DeleteObject();
    }

    /// <summary>
    /// Same layout again, ids 1 to 7, with a distinct Guid.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute]
    [System.Runtime.InteropServices.GuidAttribute("2C9EDD34-5931-401B-9EDF-E7CA56271973")]
    [System.Runtime.InteropServices.TypeLibTypeAttribute(TypeLibTypeFlags.FDispatchable)]
    [System.Runtime.InteropServices.InterfaceTypeAttribute(ComInterfaceType.InterfaceIsIDispatch)]
    public interface ITorvilioOleMasVerSBCommentLgc
    {
        [DispId(2)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object GetPool(int cvisit);
        
        [DispId(3)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object GetPrevPool([MarshalAs(UnmanagedType.IDispatch)] object POOL);

        [DispId(4)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object GetNextPool([MarshalAs(UnmanagedType.IDispatch)] object POOL);
        
        [DispId(5)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object GetPoolWithTblName([MarshalAs(UnmanagedType.BStr)] string Tablename);

        [DispId(6)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object MakeNewTableByCopy([MarshalAs(UnmanagedType.BStr)] string SrcTableName, [MarshalAs(UnmanagedType.BStr)] string DstTableName);
        
        [DispId(7)]
        sbyte IfTableExist([MarshalAs(UnmanagedType.BStr)] string Tablename);
        
        [DispId(1)]
        void DeleteObject();
    }

    /// <summary>
    /// This interface numbers its members differently: ids run 1 to 5, and it has no
    /// MakeNewTableByCopy or DeleteObject.
    /// </summary>
    [ComImport]
    [System.Runtime.InteropServices.GuidAttribute("D7BADADE-A3F5-40CE-AC58-D6A4E61C74E3")]
    [System.Runtime.InteropServices.TypeLibTypeAttribute(TypeLibTypeFlags.FDispatchable)]
    [System.Runtime.InteropServices.InterfaceTypeAttribute(ComInterfaceType.InterfaceIsIDispatch)]
    public interface ITorvilioOleMasVerSetmenu
    {
        /// <summary>
        /// Here GetPool is id 1, which the other interfaces in this file give to DeleteObject.
        /// Invoking through the wrong declaration would reach a different member.
        /// </summary>
        [DispId(1)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object GetPool(int cvisit);
        
        [DispId(2)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object GetPrevPool([MarshalAs(UnmanagedType.IDispatch)] object POOL);

        [DispId(3)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object GetNextPool([MarshalAs(UnmanagedType.IDispatch)] object POOL);
        
        [DispId(4)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object GetPoolWithTblName([MarshalAs(UnmanagedType.BStr)] string Tablename);
        
        /// <summary>
        /// IfTableExist is id 5 here against 7 in the seven-member interfaces.
        /// </summary>
        [DispId(5)]
        sbyte IfTableExist([MarshalAs(UnmanagedType.BStr)] string Tablename);
    }

    /// <summary>
    /// Ids start at 3; no members are declared for ids 1 and 2.
    /// </summary>
    [ComImport]
    [GuidAttribute("4AA4D768-25DB-466D-A744-0BDC17EFF8DE")]
    [TypeLibTypeAttribute(TypeLibTypeFlags.FDispatchable)]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface ITorvilioOleRdnMasterPool
    {
        /// <summary>
        /// Returns a short status from the server, which callers read without any conversion in
        /// this declaration.
        /// </summary>
        [DispId(3)]
        short Select();
        
        /// <summary>
        /// The logic object is marshalled as IDispatch and the mode as a 16-bit value.
        /// </summary>
        [DispId(4)]
        short StoreToDB([MarshalAs(UnmanagedType.IDispatch)] object Logic, short mode);
        
        /// <summary>
        /// Both ints are passed by reference, so the server gets the caller's current values and
        /// may write new ones back into the same variables.
        /// </summary>
        [DispId(5)]
        short GetVersion(ref int StartCvisit, ref int EndCvisit);
        
        [DispId(6)]
        void Zap();
        
        /// <summary>
        /// Count returned as a 32-bit int, unlike the short statuses of the other members.
        /// </summary>
        [DispId(7)]
        int GetRecordNumInBuf();
        
        /// <summary>
        /// The marshaller copies the returned BSTR into a managed string and frees the BSTR.
        /// </summary>
        [DispId(8)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetTblName();
        
        [DispId(9)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetVerChar();
        
        /// <summary>
        /// The index is a 16-bit value; which indexes are valid is up to the server.
        /// </summary>
        [DispId(10)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetNdxName(short nIndex);
        
        /// <summary>
        /// Two 32-bit ints passed by value at id 11.
        /// </summary>
        [DispId(11)]
        short StoreVersionToDB(int StaDate, int EndDate);
    }

    [ComImport]
    [GuidAttribute("E33870E0-BDE2-4862-89E5-9F7E94EE7A7F")]
    [TypeLibTypeAttribute(TypeLibTypeFlags.FDispatchable)]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface ITorvilioOleSBCommentExpPool
    {
        /// <summary>
        /// Select shares id 3 with the other pool interface.
        /// </summary>
        [DispId(3)]
        short Select();
        
        /// <summary>
        /// Takes a 16-bit counter and returns an IDispatch-wrapped object typed as object.
        /// </summary>
        [DispId(4)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object Get(short ctr);
        
        /// <summary>
        /// From here on, each shared member has an id one higher than in ITorvilioOleRdnMasterPool
        /// because Get occupies 4. Code moving between the two pool types must use each interface's
        /// own declaration.
        /// </summary>
        [DispId(5)]
        short StoreToDB([MarshalAs(UnmanagedType.IDispatch)] object Logic, short mode);
        
        [DispId(6)]
        short GetVersion(ref int StartCvisit, ref int EndCvisit);
        
        [DispId(7)]
        void Zap();
        
        [DispId(8)]
        int GetRecordNumInBuf();
        
        [DispId(9)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetTblName();

        /// <summary>
        /// Set takes no arguments yet returns an IDispatch object. Sitting between GetTblName and
        /// GetVerChar, it pushes the later ids two above the other pool: GetVerChar 9 to 11,
        /// GetNdxName 10 to 12, StoreVersionToDB 11 to 13.
        /// </summary>
        [DispId(10)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object Set();
        
        [DispId(11)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetVerChar();
        
        [DispId(12)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetNdxName(short nIndex);
        
        [DispId(13)]
        short StoreVersionToDB(int StaDate, int EndDate);
        
        /// <summary>
        /// Only this pool declares this member; it passes a 16-bit and a 32-bit value and returns a
        /// short.
        /// </summary>
        [DispId(14)]
        short SetCId3Ncode(short Id3, int Ncode);
    }
}
