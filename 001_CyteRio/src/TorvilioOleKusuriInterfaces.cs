/*
 * Declares three late-bound COM dispatch interfaces that managed code uses to call members on
 * external COM objects: two pools with positional Get, Set, select, store and version members, and
 * a smaller interface with one string getter and four parameterless store members. Each interface
 * is bound to its COM counterpart by its Guid. Every call goes through IDispatch::Invoke using the
 * member's DispId, so the numbers, parameter widths and marshalling attributes define the
 * contract, and declaration order does not. Get and Set on the pools return further IDispatch
 * objects, which the caller casts or calls late-bound.
 */
namespace CyteRio
{
    /// <summary>
    /// Pool interface bound by the IID below. Casting a COM object to it makes the runtime query
    /// for that IID, and an object that does not answer for it throws InvalidCastException. Its
    /// DispIds run from 3 to 13 with none skipped.
    /// </summary>
    [System.Runtime.InteropServices.ComImport]    // 0x00000001
    [System.Runtime.InteropServices.InterfaceTypeAttribute(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)]    // 0x00000002
    [System.Runtime.InteropServices.TypeLibTypeAttribute(System.Runtime.InteropServices.TypeLibTypeFlags.FDispatchable)]    // 0x00001000
    [System.Runtime.InteropServices.GuidAttribute(@"A0F1AD3D-89A1-406F-A5EA-730F9686968C")]
    public interface ITorvilioOleKusExyaPool
    {
        /// <summary>
        /// Select takes no arguments and returns Int16, which is narrower than the Int32 that
        /// GetRecordNumInBuf returns.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(3)]    // 0x00000003
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]    // 0x00001000 // 0x00000080
        System.Int16 Select();

        #region Methods

        /// <summary>
        /// Get takes an Int16 position and returns the item as an IDispatch pointer in a runtime
        /// callable wrapper, so callers cast it to a dispatch interface or call it late-bound.
        /// Positions above 32767 cannot be passed, even though GetRecordNumInBuf returns an Int32.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(4)]    // 0x00000004
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]    // 0x00001000 // 0x00000080
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.IDispatch)]    // 0x0000001A
        object Get(System.Int16 ctr);

        /// <summary>
        /// Logic is passed as an IDispatch pointer, so a managed object passed here must be
        /// exposable to COM through IDispatch. StoreToDB on ITorvilioOleKusuriPool takes only mode,
        /// so the two declarations are not interchangeable.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(5)]    // 0x00000005
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]    // 0x00001000 // 0x00000080
        System.Int16 StoreToDB([System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.IDispatch)] object Logic, // 0x0000001A
                               System.Int16 mode);

        /// <summary>
        /// Both arguments are passed by reference so the COM object can write Int32 values back
        /// into the caller's variables. C# requires them to be assigned before the call, and the
        /// Int16 result is separate from those two values.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(6)]    // 0x00000006
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]    // 0x00001000 // 0x00000080
        System.Int16 GetVersion(ref System.Int32 StartCvisit,
                                ref System.Int32 EndCvisit);

        /// <summary>
        /// Zap returns void, so the caller receives no result from it.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(7)]    // 0x00000007
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]    // 0x00001000 // 0x00000080
        void Zap();

        /// <summary>
        /// Returns Int32, the widest integer on this interface, while Get and Select work in Int16.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(8)]    // 0x00000008
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]    // 0x00001000 // 0x00000080
        System.Int32 GetRecordNumInBuf();

        /// <summary>
        /// The table name comes back as a BSTR, which the marshaller converts to a managed string.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(9)]    // 0x00000009
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]    // 0x00001000 // 0x00000080
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]    // 0x00000013
        string GetTblName();

        /// <summary>
        /// Set takes no arguments and returns another IDispatch object instead of the Int16 that
        /// Select and StoreToDB return.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(10)]    // 0x0000000a
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]    // 0x00001000 // 0x00000080
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.IDispatch)]    // 0x0000001A
        object Set();

        /// <summary>
        /// GetVerChar returns text, while GetVersion returns two Int32 values through ref
        /// parameters, so the same object offers both forms.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(11)]    // 0x0000000b
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]    // 0x00001000 // 0x00000080
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]    // 0x00000013
        string GetVerChar();

        /// <summary>
        /// nIndex is Int16 and the name comes back as a BSTR string. The pool interface declares
        /// GetNdxName with the same signature, but under DispId 29 instead of 12.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(12)]    // 0x0000000c
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]    // 0x00001000 // 0x00000080
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]    // 0x00000013
        string GetNdxName(System.Int16 nIndex);

        /// <summary>
        /// This returns Int16. The method of the same name on ITorvilioOleKusuriPool returns void,
        /// so the two declarations are not interchangeable.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(13)]    // 0x0000000d
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]    // 0x00001000 // 0x00000080
        System.Int16 StoreVersionToDB(System.Int32 StaDate,
                                      System.Int32 EndDate);

        #endregion
    }
    
    /// <summary>
    /// Small interface whose IID differs from ITorvilioOleKusuriPool's only in the last character
    /// of its first segment. Its DispIds are 30, 38, 39, 41 and 46, and three of those numbers
    /// belong to other members on the pool interface.
    /// </summary>
    [System.Runtime.InteropServices.ComImport]    // 0x00000001
    [System.Runtime.InteropServices.InterfaceTypeAttribute(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)]    // 0x00000002
    [System.Runtime.InteropServices.TypeLibTypeAttribute(System.Runtime.InteropServices.TypeLibTypeFlags.FDispatchable)]    // 0x00001000
    [System.Runtime.InteropServices.GuidAttribute(@"AC0458B2-1CEA-101D-B871-EA224B33045E")]
    public interface ITorvilioOleKusuri
    {
        #region Methods

        /// <summary>
        /// GetAllFld takes no argument and returns one BSTR string. DispId 30 is GetFldLen on the
        /// pool interface, so this number only means GetAllFld on an object that implements this
        /// interface.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(30)]    // 0x0000001e
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]    // 0x00001000 // 0x00000080
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]    // 0x00000013
        string GetAllFld();

        /// <summary>
        /// StoreFukusaToDB, StoreFullnameToDB, StoreKikakuToDB and StoreSeibunGrossToDB use DispIds
        /// 38, 39, 41 and 46 here. The same names use 47, 48, 50 and 55 on ITorvilioOleKusuriPool.
        /// Copying a declaration between the two interfaces without its own DispId would invoke a
        /// different member.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(38)]    // 0x00000026
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]    // 0x00001000 // 0x00000080
        System.Int16 StoreFukusaToDB();

        /// <summary>
        /// On the pool interface, DispId 39 is GetKuKigenVer, while this member's name sits there
        /// at 48.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(39)]    // 0x00000027
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]    // 0x00001000 // 0x00000080
        System.Int16 StoreFullnameToDB();

        /// <summary>
        /// DispId 41 is not used on the pool interface, where StoreKikakuToDB is 50. Like the other
        /// store members here, it takes no arguments and returns Int16.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(41)]    // 0x00000029
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]    // 0x00001000 // 0x00000080
        System.Int16 StoreKikakuToDB();

        /// <summary>
        /// This is the last of the four parameterless store members, each returning Int16. The same
        /// name is DispId 55 on the pool interface.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(46)]    // 0x0000002e
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]    // 0x00001000 // 0x00000080
        System.Int16 StoreSeibunGrossToDB();

        #endregion
    }
    
    /// <summary>
    /// This is the pool interface for drug records, bound by this GUID. It differs from
    /// ITorvilioOleKusuri only in the final segment of the GUID, so check every character when
    /// editing either one.
    /// </summary>
    [System.Runtime.InteropServices.ComImport]    // 0x00000001
    [System.Runtime.InteropServices.InterfaceTypeAttribute(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)]    // 0x00000002
    [System.Runtime.InteropServices.TypeLibTypeAttribute(System.Runtime.InteropServices.TypeLibTypeFlags.FDispatchable)]    // 0x00001000
    [System.Runtime.InteropServices.GuidAttribute(@"AC0458B0-1CEA-101D-B871-EA224B33045E")]
    public interface ITorvilioOleKusuriPool
    {
        #region Methods

        /// <summary>
        /// ResetCondition takes nothing and returns void, so no result comes back from it. It uses
        /// DispId 13, the number that StoreVersionToDB uses on ITorvilioOleKusExyaPool.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(13)]    // 0x0000000d
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]    // 0x00001000 // 0x00000080
        void ResetCondition();

        /// <summary>
        /// Yomi is passed as a BSTR, and the member returns void, so no result shows how the value
        /// was handled.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(14)]    // 0x0000000e
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]    // 0x00001000 // 0x00000080
        void SetConditionYomi([System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string Yomi); // 0x00000013

        /// <summary>
        /// On this interface Select is DispId 15. ITorvilioOleKusExyaPool uses DispId 3 for the
        /// member of the same name, so each interface needs its own numbering.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(15)]    // 0x0000000f
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]    // 0x00001000 // 0x00000080
        System.Int16 Select();

        /// <summary>
        /// Same shape as Get on ITorvilioOleKusExyaPool, but at DispId 16 instead of 4: an Int16
        /// position goes in and an IDispatch object comes out.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(16)]    // 0x00000010
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]    // 0x00001000 // 0x00000080
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.IDispatch)]    // 0x0000001A
        object Get(System.Int16 ctr);

        /// <summary>
        /// Unlike StoreToDB on ITorvilioOleKusExyaPool, this one takes no object argument, only the
        /// Int16 mode.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(17)]    // 0x00000011
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]    // 0x00001000 // 0x00000080
        System.Int16 StoreToDB(System.Int16 mode);

        /// <summary>
        /// Returns void like its counterpart on ITorvilioOleKusExyaPool, but at DispId 18 instead
        /// of 7. ZapCache at DispId 88 is a separate member.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(18)]    // 0x00000012
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]    // 0x00001000 // 0x00000080
        void Zap();

        /// <summary>
        /// Returns Int32, matching the ITorvilioOleKusExyaPool version at DispId 8.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(19)]    // 0x00000013
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]    // 0x00001000 // 0x00000080
        System.Int32 GetRecordNumInBuf();

        /// <summary>
        /// Id3, Ncode and Seq are passed by reference so the object can write back into them, while
        /// KeyFldsNum and num are passed by value. The call returns void. SetCId3NcodeSeqTandoku
        /// takes the same three values by value and returns Int16.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(20)]    // 0x00000014
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]    // 0x00001000 // 0x00000080
        void SetCId3NcodeSeq(ref System.Int16 Id3,
                             ref System.Int32 Ncode,
                             ref System.Int16 Seq,
                             System.Int16 KeyFldsNum,
                             System.Int16 num);

        /// <summary>
        /// Same signature as GetVersion on ITorvilioOleKusExyaPool. Both ref Int32 variables must
        /// be assigned before the call, and the call can change them.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(21)]    // 0x00000015
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]    // 0x00001000 // 0x00000080
        System.Int16 GetVersion(ref System.Int32 StartCvisit,
                                ref System.Int32 EndCvisit);

        /// <summary>
        /// Returns a BSTR converted to a managed string, as on the other pool interface at DispId
        /// 9.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(22)]    // 0x00000016
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]    // 0x00001000 // 0x00000080
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]    // 0x00000013
        string GetTblName();

        /// <summary>
        /// Takes no arguments and returns an IDispatch object that the caller must cast or call
        /// late-bound. It is DispId 23 here and 10 on ITorvilioOleKusExyaPool.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(23)]    // 0x00000017
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]    // 0x00001000 // 0x00000080
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.IDispatch)]    // 0x0000001A
        object Set();

        /// <summary>
        /// Find takes its three values by value: Id3 and Seq as Int16 and Ncode as Int32. Ncode can
        /// therefore exceed 32767 while the other two cannot. Find2 at DispId 109 takes none of
        /// them and returns Int32.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(24)]    // 0x00000018
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]    // 0x00001000 // 0x00000080
        System.Int16 Find(System.Int16 Id3,
                          System.Int32 Ncode,
                          System.Int16 Seq);

        /// <summary>
        /// By-value counterpart of SetCId3NcodeSeq, without the num argument. Unlike that void
        /// method, it returns an Int16 result the caller can check.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(25)]    // 0x00000019
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]    // 0x00001000 // 0x00000080
        System.Int16 SetCId3NcodeSeqTandoku(System.Int16 Id3,
                                            System.Int32 Ncode,
                                            System.Int16 Seq,
                                            System.Int16 KeyFldsNum);

        /// <summary>
        /// Returns text as a BSTR, alongside the two Int32 values that GetVersion returns.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(26)]    // 0x0000001a
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]    // 0x00001000 // 0x00000080
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]    // 0x00000013
        string GetVerChar();

        /// <summary>
        /// Close takes an Int16 flag and returns Int16. Open at DispId 28 takes its own Int16 flag.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(27)]    // 0x0000001b
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]    // 0x00001000 // 0x00000080
        System.Int16 Close(System.Int16 Flash);

        /// <summary>
        /// Open's DispId directly follows Close's, but dispatch goes by number, so their order in
        /// this declaration has no effect on calls.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(28)]    // 0x0000001c
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]    // 0x00001000 // 0x00000080
        System.Int16 Open(System.Int16 OpenFlag);

        /// <summary>
        /// Same signature as GetNdxName on ITorvilioOleKusExyaPool, reached here through DispId 29.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(29)]    // 0x0000001d
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]    // 0x00001000 // 0x00000080
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]    // 0x00000013
        string GetNdxName(System.Int16 nIndex);

        /// <summary>
        /// FldName is passed as a BSTR and the result comes back as Int16, so it cannot exceed
        /// 32767. DispId 30 is GetAllFld on ITorvilioOleKusuri.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(30)]    // 0x0000001e
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]    // 0x00001000 // 0x00000080
        System.Int16 GetFldLen([System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string FldName); // 0x00000013

        /// <summary>
        /// Both the field name and the result are BSTR strings, so the answer is returned as text
        /// rather than as a numeric code.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(31)]    // 0x0000001f
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]    // 0x00001000 // 0x00000080
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]    // 0x00000013
        string GetFldType([System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string FldName); // 0x00000013

        /// <summary>
        /// This one returns void, unlike the Int16 result of StoreVersionToDB on
        /// ITorvilioOleKusExyaPool. No status value can be read from this call.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(32)]    // 0x00000020
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]    // 0x00001000 // 0x00000080
        void StoreVersionToDB(System.Int32 StaDate,
                              System.Int32 EndDate);

        /// <summary>
        /// pos is Int16, like Get's ctr, and RemoveByPos returns Int16. Numbers 34 to 36 are unused
        /// on this interface, which works because members are found by number, not by position.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(33)]    // 0x00000021
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]    // 0x00001000 // 0x00000080
        System.Int16 RemoveByPos(System.Int16 pos);

        /// <summary>
        /// GetCvisit returns Int32, the same width as SetCvisit's argument, GetVersion's two ref
        /// values and orgCvisit in the WithExpiredRec2 members.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(37)]    // 0x00000025
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]    // 0x00001000 // 0x00000080
        System.Int32 GetCvisit();

        /// <summary>
        /// On ITorvilioOleKusuri, DispId 38 is StoreFukusaToDB, so these numbers only hold for
        /// objects that implement this interface.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(38)]    // 0x00000026
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]    // 0x00001000 // 0x00000080
        System.Int16 SetCvisit(System.Int32 cvisit);

        /// <summary>
        /// Takes no arguments and returns Int16. DispIds 40 to 43 are not declared on this
        /// interface.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(39)]    // 0x00000027
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]    // 0x00001000 // 0x00000080
        System.Int16 GetKuKigenVer();

        /// <summary>
        /// Returns Int16 rather than bool, so callers must compare the number themselves instead of
        /// testing a boolean.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(44)]    // 0x0000002c
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]    // 0x00001000 // 0x00000080
        System.Int16 IsInnaiDbf();

        /// <summary>
        /// DispIds 47, 48, 50 and 55 hold the four parameterless store members, each returning
        /// Int16. Numbers 45, 46, 49 and 51 to 54 are not declared here.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(47)]    // 0x0000002f
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]    // 0x00001000 // 0x00000080
        System.Int16 StoreFukusaToDB();

        /// <summary>
        /// Same shape as StoreFukusaToDB, at the next number, 48.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(48)]    // 0x00000030
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]    // 0x00001000 // 0x00000080
        System.Int16 StoreFullnameToDB();

        /// <summary>
        /// DispId 50; number 49 is skipped.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(50)]    // 0x00000032
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]    // 0x00001000 // 0x00000080
        System.Int16 StoreKikakuToDB();

        /// <summary>
        /// DispId 55 is the last of the store members, and the numbering then jumps to 75.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(55)]    // 0x00000037
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]    // 0x00001000 // 0x00000080
        System.Int16 StoreSeibunGrossToDB();

        /// <summary>
        /// YJCODE is declared as LPWStr here, while FindAndRegOBBENIARecWORegKusuri declares it as
        /// BStr. Keep each declaration as it stands, because the marshalling attribute decides how
        /// the string is passed.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(75)]    // 0x0000004b
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]    // 0x00001000 // 0x00000080
        System.Int16 FindAndRegOBBENIARec(System.Int16 Id3,
                                       System.Int32 Ncode,
                                       [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.LPWStr)] string YJCODE); // 0x00000015

        /// <summary>
        /// DelAllGenRec takes no Id3 or Ncode, unlike the find and name members around it, and
        /// returns Int16.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(76)]    // 0x0000004c
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]    // 0x00001000 // 0x00000080
        System.Int16 DelAllGenRec();

        /// <summary>
        /// Same signature as FindAndRegOBBENIARec, with YJCODE also passed as LPWStr. Only the name
        /// and DispId 77 tell the two apart.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(77)]    // 0x0000004d
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]    // 0x00001000 // 0x00000080
        System.Int16 FindOBBENIARec(System.Int16 Id3,
                                 System.Int32 Ncode,
                                 [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.LPWStr)] string YJCODE); // 0x00000015

        /// <summary>
        /// Takes Id3 and Ncode and returns a name as a BSTR string. GetGenNameWORegKusuri and
        /// GetGenNameWORegKusuri2 share this exact signature at DispIds 80 and 95.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(78)]    // 0x0000004e
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]    // 0x00001000 // 0x00000080
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]    // 0x00000013
        string GetGenName(System.Int16 Id3,
                          System.Int32 Ncode);

        /// <summary>
        /// Unlike the OBBENIA find members, it takes no Id3, Ncode or YJCODE, and returns Int16.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(79)]    // 0x0000004f
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]    // 0x00001000 // 0x00000080
        System.Int16 RegOBBENIARecAll();

        /// <summary>
        /// Identical signature to GetGenName, so only DispId 80 routes the call to this member
        /// instead.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(80)]    // 0x00000050
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]    // 0x00001000 // 0x00000080
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]    // 0x00000013
        string GetGenNameWORegKusuri(System.Int16 Id3,
                                     System.Int32 Ncode);

        /// <summary>
        /// Same signature and LPWStr YJCODE as FindOBBENIARec. UpdateOBBENIARec2 at DispId 84 is
        /// declared identically.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(83)]    // 0x00000053
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]    // 0x00001000 // 0x00000080
        System.Int16 UpdateOBBENIARec(System.Int16 Id3,
                                   System.Int32 Ncode,
                                   [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.LPWStr)] string YJCODE); // 0x00000015

        /// <summary>
        /// Differs from UpdateOBBENIARec only in name and DispId. Because the signatures match,
        /// swapping the two numbers would call the other member with no type error.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(84)]    // 0x00000054
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]    // 0x00001000 // 0x00000080
        System.Int16 UpdateOBBENIARec2(System.Int16 Id3,
                                    System.Int32 Ncode,
                                    [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.LPWStr)] string YJCODE); // 0x00000015

        /// <summary>
        /// The WithExpiredRec variants take Seq where the OBBENIA methods above take YJCODE. The
        /// overloads are distinguished only by name and DispId, not by signature.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(85)]    // 0x00000055
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]    // 0x00001000 // 0x00000080
        System.Int16 FindAndRegOBBENIARecWithExpiredRec(System.Int16 Id3,
                                                     System.Int32 Ncode,
                                                     System.Int16 Seq);

        /// <summary>
        /// Same three parameters as FindAndRegOBBENIARecWithExpiredRec, with an Int16 Seq in place
        /// of YJCODE.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(86)]    // 0x00000056
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]    // 0x00001000 // 0x00000080
        System.Int16 FindOBBENIARecWithExpiredRec(System.Int16 Id3,
                                               System.Int32 Ncode,
                                               System.Int16 Seq);

        /// <summary>
        /// ZapCache is a void member separate from Zap at DispId 18, and neither returns a result.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(88)]    // 0x00000058
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]    // 0x00001000 // 0x00000080
        void ZapCache();

        /// <summary>
        /// Adds an Int32 orgCvisit to the parameters of FindAndRegOBBENIARecWithExpiredRec. Its
        /// width matches GetCvisit's result and SetCvisit's argument.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(90)]    // 0x0000005a
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]    // 0x00001000 // 0x00000080
        System.Int16 FindAndRegOBBENIARecWithExpiredRec2(System.Int16 Id3,
                                                      System.Int32 Ncode,
                                                      System.Int16 Seq,
                                                      System.Int32 orgCvisit);

        /// <summary>
        /// Takes the same four parameters as FindAndRegOBBENIARecWithExpiredRec2 and is reached
        /// through DispId 91.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(91)]    // 0x0000005b
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]    // 0x00001000 // 0x00000080
        System.Int16 FindOBBENIARecWithExpiredRec2(System.Int16 Id3,
                                                System.Int32 Ncode,
                                                System.Int16 Seq,
                                                System.Int32 orgCvisit);

        /// <summary>
        /// The marshaller allocates a BSTR for YJCODE on this call, instead of passing the LPWStr
        /// pointer used by the other YJCODE members.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(92)]    // 0x0000005c
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]    // 0x00001000 // 0x00000080
        System.Int16 FindAndRegOBBENIARecWORegKusuri(System.Int16 Id3,
                                                  System.Int32 Ncode,
                                                  [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string YJCODE); // 0x00000013

        /// <summary>
        /// Third member with GetGenName's signature; DispId 95 is what selects it.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(95)]    // 0x0000005f
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]    // 0x00001000 // 0x00000080
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]    // 0x00000013
        string GetGenNameWORegKusuri2(System.Int16 Id3,
                                      System.Int32 Ncode);

        /// <summary>
        /// loc is Int32, and both values returned through ref parameters are Int16 here.
        /// GetSentakuCommentId3Ncode2 returns commentNcode as Int32, so only that version can
        /// return a value above 32767.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(99)]    // 0x00000063
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]    // 0x00001000 // 0x00000080
        System.Int16 GetSentakuCommentId3Ncode(System.Int16 Id3,
                                               System.Int32 Ncode,
                                               System.Int32 loc,
                                               ref System.Int16 commentId3,
                                               ref System.Int16 commentNcode);

        /// <summary>
        /// Returns Int16 for the given Id3 and Ncode. GetSentakuCommentCount2 adds an Int16
        /// groupNo.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(100)]    // 0x00000064
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]    // 0x00001000 // 0x00000080
        System.Int16 GetSentakuCommentCount(System.Int16 Id3,
                                            System.Int32 Ncode);

        /// <summary>
        /// aNcode is a single Int32 passed by reference, so it must be assigned before the call and
        /// the object can change the caller's variable.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(101)]    // 0x00000065
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]    // 0x00001000 // 0x00000080
        System.Int16 SetSentakuNyuryokuzumiCommentNcode(ref System.Int32 aNcode);

        /// <summary>
        /// Takes the same Id3 and Ncode pair and returns Int16. The groupNo taken by
        /// GetSentakuCommentCount2 and GetSentakuCommentId3Ncode2 is also Int16, so any group value
        /// passed back through them must stay within the Int16 range.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(102)]    // 0x00000066
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]    // 0x00001000 // 0x00000080
        System.Int16 GetSentakuCommentGroupCount(System.Int16 Id3,
                                                 System.Int32 Ncode);

        /// <summary>
        /// Same Id3 and Ncode as GetSentakuCommentCount, plus an Int16 groupNo.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(103)]    // 0x00000067
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]    // 0x00001000 // 0x00000080
        System.Int16 GetSentakuCommentCount2(System.Int16 Id3,
                                             System.Int32 Ncode,
                                             System.Int16 groupNo);

        /// <summary>
        /// Adds groupNo before loc and widens commentNcode to ref Int32, while commentId3 stays ref
        /// Int16. Both ref variables need values before the call.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(104)]    // 0x00000068
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]    // 0x00001000 // 0x00000080
        System.Int16 GetSentakuCommentId3Ncode2(System.Int16 Id3,
                                                System.Int32 Ncode,
                                                System.Int16 groupNo,
                                                System.Int32 loc,
                                                ref System.Int16 commentId3,
                                                ref System.Int32 commentNcode);

        /// <summary>
        /// Name is passed as an LPWStr, and two values come back through pid3 (Int16) and pncode
        /// (Int32). The return value is Int32.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(105)]    // 0x00000069
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]    // 0x00001000 // 0x00000080
        System.Int32 SearchSentakuCommentByName([System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.LPWStr)] string Name,
                                                ref System.Int16 pid3,
                                                ref System.Int32 pncode);

        /// <summary>
        /// Select2 takes no arguments like Select, but returns Int32, which can hold values beyond
        /// Select's Int16 range.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(108)]    // 0x0000006c
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]    // 0x00001000 // 0x00000080
        System.Int32 Select2();

        /// <summary>
        /// Find2 takes none of Find's three parameters and returns Int32 instead of Int16.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(109)]    // 0x0000006d
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]    // 0x00001000 // 0x00000080
        System.Int32 Find2();

        #endregion
    }
}
