/*
 * Declares three COM-imported classes whose members are runtime-supplied stubs with no managed
 * bodies or fields. Creating one with new asks COM for the class with that Guid, and each call is
 * forwarded to the native object through the implemented interfaces, by the declared DispId. All
 * state lives in the native object, so nothing here checks the order of calls such as Open,
 * Select, Get, Find and Close. Several members return IDispatch references, which the caller must
 * cast to an interface or call late-bound.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace CyteRio {
  /// <summary>
  /// ComImport with this Guid turns new CDrsOleKusuriPoolClass() into a COM activation of that
  /// CLSID, so construction throws a COMException when the class is not registered.
  /// ClassInterfaceType.None means no extra class interface is generated, and members are reached
  /// through ITorvilioOleKusuriPool and CDrsOleKusuriPool.
  /// </summary>
  [ComImport, Guid("AC0458B1-1CEA-101D-B871-EA224B33045E"), ClassInterface(ClassInterfaceType.None), TypeLibType(TypeLibTypeFlags.FCanCreate)]
  public class CDrsOleKusuriPoolClass : ITorvilioOleKusuriPool, CDrsOleKusuriPool {
    /// <summary>
    /// Every member in these classes is an extern stub whose body the runtime supplies, so there is
    /// no managed code to step into. PreserveSig keeps the declared signature as the native one,
    /// and the short or int result comes back as is rather than as an exception. The DispId values
    /// must match the native type library exactly and are not contiguous, so do not renumber them.
    /// </summary>
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(13)]
    public virtual extern void ResetCondition();
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(14)]
    public virtual extern void SetConditionYomi([MarshalAs(UnmanagedType.BStr), In] string Yomi);
    /// <summary>
    /// Yomi is marshaled as a BSTR that the marshaler allocates for the call and frees afterwards.
    /// </summary>
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(15)]
    public virtual extern short Select();
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(16)]
    [return: MarshalAs(UnmanagedType.IDispatch)]
    public virtual extern object Get(short ctr);
    /// <summary>
    /// This pool's StoreToDB takes only a mode, while the logic pool's version also takes an
    /// IDispatch argument. They are separate members on separate interfaces, and each must match
    /// its own native signature.
    /// </summary>
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(17)]
    public virtual extern short StoreToDB(short mode);
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(18)]
    public virtual extern void Zap();
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(19)]
    public virtual extern int GetRecordNumInBuf();
    /// <summary>
    /// Id3, Ncode and Seq are passed by reference, so the native method gets their addresses and
    /// any values it writes are seen by the caller after return. KeyFldsNum and num go by value.
    /// SetCId3NcodeSeqTandoku takes the same three keys by value and returns a short.
    /// </summary>
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(20)]
    public virtual extern void SetCId3NcodeSeq(ref short Id3, ref int Ncode, ref short Seq, short KeyFldsNum, short num);
    /// <summary>
    /// StartCvisit and EndCvisit are by-reference ints. C# requires them to be initialized before
    /// the call, and the caller reads whatever the native side writes into them.
    /// </summary>
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(21)]
    public virtual extern short GetVersion(ref int StartCvisit, ref int EndCvisit);
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(22)]
    [return: MarshalAs(UnmanagedType.BStr)]
    public virtual extern string GetTblName();
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(23)]
    [return: MarshalAs(UnmanagedType.IDispatch)]
    public virtual extern object Set();
    /// <summary>
    /// Find takes the same three key values as SetCId3NcodeSeqTandoku, in the same order and
    /// widths: short, int, short.
    /// </summary>
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(24)]
    public virtual extern short Find(short Id3, int Ncode, short Seq);
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(25)]
    public virtual extern short SetCId3NcodeSeqTandoku(short Id3, int Ncode, short Seq, short KeyFldsNum);
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(26)]
    [return: MarshalAs(UnmanagedType.BStr)]
    public virtual extern string GetVerChar();
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(27)]
    public virtual extern short Close(short Flash);
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(28)]
    public virtual extern short Open(short OpenFlag);
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(29)]
    [return: MarshalAs(UnmanagedType.BStr)]
    public virtual extern string GetNdxName(short nIndex);
    /// <summary>
    /// Both this member and GetFldType take the field name as a BSTR. GetFldType also returns a
    /// BSTR, which the marshaler turns into a managed string before freeing the native copy.
    /// </summary>
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(30)]
    public virtual extern short GetFldLen([MarshalAs(UnmanagedType.BStr), In] string FldName);
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(31)]
    [return: MarshalAs(UnmanagedType.BStr)]
    public virtual extern string GetFldType([MarshalAs(UnmanagedType.BStr), In] string FldName);
    /// <summary>
    /// In this class StoreVersionToDB returns nothing, while the logic pool's member of the same
    /// name returns a short. Keep each as declared.
    /// </summary>
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(32)]
    public virtual extern void StoreVersionToDB(int StaDate, int EndDate);
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(33)]
    public virtual extern short RemoveByPos(short pos);
    /// <summary>
    /// cvisit values travel as 32-bit ints in both directions here, the same type used by
    /// GetVersion's StartCvisit and EndCvisit and by the orgCvisit parameters.
    /// </summary>
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(37)]
    public virtual extern int GetCvisit();
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(38)]
    public virtual extern short SetCvisit(int cvisit);
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(39)]
    public virtual extern short GetKuKigenVer();
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(44)]
    public virtual extern short IsInnaiDbf();
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(47)]
    public virtual extern short StoreFukusaToDB();
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(48)]
    public virtual extern short StoreFullnameToDB();
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(50)]
    public virtual extern short StoreKikakuToDB();
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(55)]
    public virtual extern short StoreSeibunGrossToDB();
    /// <summary>
    /// YJCODE is marshaled as a null-terminated UTF-16 pointer (LPWStr), with no length prefix.
    /// FindOBBENIARec, UpdateOBBENIARec, UpdateOBBENIARec2 and SearchSentakuCommentByName pass
    /// their strings the same way.
    /// </summary>
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(75)]
    public virtual extern short FindAndRegOBBENIARec(short Id3, int Ncode, [MarshalAs(UnmanagedType.LPWStr), In] string YJCODE);
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(76)]
    public virtual extern short DelAllGenRec();
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(77)]
    public virtual extern short FindOBBENIARec(short Id3, int Ncode, [MarshalAs(UnmanagedType.LPWStr), In] string YJCODE);
    /// <summary>
    /// A null BSTR result comes back as a null string, so callers should check for null before
    /// using the name. The same holds for GetGenNameWORegKusuri and GetGenNameWORegKusuri2.
    /// </summary>
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(78)]
    [return: MarshalAs(UnmanagedType.BStr)]
    public virtual extern string GetGenName(short Id3, int Ncode);
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(79)]
    public virtual extern short RegOBBENIARecAll();
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(80)]
    [return: MarshalAs(UnmanagedType.BStr)]
    public virtual extern string GetGenNameWORegKusuri(short Id3, int Ncode);
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(83)]
    public virtual extern short UpdateOBBENIARec(short Id3, int Ncode, [MarshalAs(UnmanagedType.LPWStr), In] string YJCODE);
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(84)]
    public virtual extern short UpdateOBBENIARec2(short Id3, int Ncode, [MarshalAs(UnmanagedType.LPWStr), In] string YJCODE);
    /// <summary>
    /// Both this member and FindOBBENIARecWithExpiredRec take Seq as a short in place of the YJCODE
    /// string that the non-Expired variants take.
    /// </summary>
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(85)]
    public virtual extern short FindAndRegOBBENIARecWithExpiredRec(short Id3, int Ncode, short Seq);
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(86)]
    public virtual extern short FindOBBENIARecWithExpiredRec(short Id3, int Ncode, short Seq);
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(88)]
    public virtual extern void ZapCache();
    /// <summary>
    /// The ...2 variants add an int orgCvisit after the same three keys. They have their own
    /// DispIds (90, 91) and are separate native members, not overloads chosen on the native side.
    /// </summary>
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(90)]
    public virtual extern short FindAndRegOBBENIARecWithExpiredRec2(short Id3, int Ncode, short Seq, int orgCvisit);
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(91)]
    public virtual extern short FindOBBENIARecWithExpiredRec2(short Id3, int Ncode, short Seq, int orgCvisit);
    /// <summary>
    /// This overload marshals YJCODE as BStr, while FindAndRegOBBENIARec and FindOBBENIARec use LPWStr.
    /// Keep each attribute as declared, because the native signatures differ.
    /// </summary>
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(92)]
    public virtual extern short FindAndRegOBBENIARecWORegKusuri(short Id3, int Ncode, [MarshalAs(UnmanagedType.BStr), In] string YJCODE);
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(95)]
    [return: MarshalAs(UnmanagedType.BStr)]
    public virtual extern string GetGenNameWORegKusuri2(short Id3, int Ncode);
    /// <summary>
    /// commentNcode is a ref short here but a ref int in GetSentakuCommentId3Ncode2. Each width
    /// must stay as declared to match its own native parameter.
    /// </summary>
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(99)]
    public virtual extern short GetSentakuCommentId3Ncode(short Id3, int Ncode, int loc, ref short commentId3, ref short commentNcode);
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(100)]
    public virtual extern short GetSentakuCommentCount(short Id3, int Ncode);
    /// <summary>
    /// [In, Out] ref int sends the caller's value in and copies the native result back, so aNcode
    /// may hold a different value after the call.
    /// </summary>
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(101)]
    public virtual extern short SetSentakuNyuryokuzumiCommentNcode([In, Out] ref int aNcode);
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(102)]
    public virtual extern short GetSentakuCommentGroupCount(short Id3, int Ncode);
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(103)]
    public virtual extern short GetSentakuCommentCount2(short Id3, int Ncode, short groupNo);
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(104)]
    public virtual extern short GetSentakuCommentId3Ncode2(short Id3, int Ncode, short groupNo, int loc, ref short commentId3, ref int commentNcode);
    /// <summary>
    /// pid3 and pncode are passed by reference so the native side can write into them. Their widths
    /// (short, int) match the Id3 and Ncode pairs elsewhere in this class. The result is an int,
    /// not a short.
    /// </summary>
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(105)]
    public virtual extern int SearchSentakuCommentByName([MarshalAs(UnmanagedType.LPWStr), In] string Name, ref short pid3, ref int pncode);
    /// <summary>
    /// Select2 and Find2 take no arguments and return int, whereas Select and Find return short.
    /// Callers moving between them should widen their result variables.
    /// </summary>
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(108)]
    public virtual extern int Select2();
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(109)]
    public virtual extern int Find2();
  }

  /// <summary>
  /// This class follows the same activation and binding model as the class above, under its own
  /// CLSID. Its DispIds belong to its own interface and are independent of the other classes'
  /// numbers.
  /// </summary>
  [ComImport, Guid("AC0458BE-1CEA-101D-B871-EA224B33045E"), TypeLibType(TypeLibTypeFlags.FCanCreate), ClassInterface(ClassInterfaceType.None)]
  public class CDrsOleLogicPoolClass : IDrsOleLogicPool, CDrsOleLogicPool {
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(3)]
    public virtual extern short Select();
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(4)]
    [return: MarshalAs(UnmanagedType.IDispatch)]
    public virtual extern object Get(short ctr);
    /// <summary>
    /// Logic is passed as an IDispatch pointer. A managed object that is not itself a COM object is
    /// exposed to the native side through a COM callable wrapper.
    /// </summary>
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(5)]
    public virtual extern short StoreToDB([MarshalAs(UnmanagedType.IDispatch), In] object Logic, short mode);
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(6)]
    public virtual extern short GetVersion(ref int StartCvisit, ref int EndCvisit);
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(7)]
    public virtual extern void Zap();
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(8)]
    public virtual extern int GetRecordNumInBuf();
    /// <summary>
    /// pTabane is a single int passed by reference, so the native side receives the address of that
    /// one int. nMax travels as a separate 16-bit value, and GetKobetuFromTabane has the same
    /// shape.
    /// </summary>
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(9)]
    public virtual extern short GetTabaneFromKobetu(int kobetu, ref int pTabane, short nMax);
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(10)]
    public virtual extern short GetKobetuFromTabane(int Tabane, ref int pKobetu, short nMax);
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(11)]
    [return: MarshalAs(UnmanagedType.BStr)]
    public virtual extern string GetTblName();
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(12)]
    [return: MarshalAs(UnmanagedType.IDispatch)]
    public virtual extern object Set();
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(13)]
    [return: MarshalAs(UnmanagedType.BStr)]
    public virtual extern string GetVerChar();
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(14)]
    [return: MarshalAs(UnmanagedType.BStr)]
    public virtual extern string GetNdxName(short nIndex);
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(15)]
    public virtual extern short StoreVersionToDB(int StaDate, int EndDate);
    /// <summary>
    /// These Single variants take a 16-bit pos and return the value as a plain int result instead
    /// of through a ref parameter.
    /// </summary>
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(16)]
    public virtual extern int GetTabaneFromKobetuSingle(int kobetu, short pos);
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(17)]
    public virtual extern int GetKobetuFromTabaneSingle(int Tabane, short pos);
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(18)]
    public virtual extern short GetTabaneFromKobetuNum(int kobetu);
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(19)]
    public virtual extern short GetKobetuFromTabaneNum(int Tabane);
    /// <summary>
    /// UnmanagedType.Struct on an object marshals it as a VARIANT. Because it is ref, the native
    /// side may replace the variant, and the caller sees the new value, possibly of another type,
    /// after return.
    /// </summary>
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(20)]
    public virtual extern short GetTabaneFromKobetuSA(int kobetu, [MarshalAs(UnmanagedType.Struct)] ref object pVar, short nMax);
    /// <summary>
    /// pKobetu is a System.Array with no MarshalAs, so it uses default array marshaling rather than
    /// the VARIANT used by GetTabaneFromKobetuSA. It is not ref, so the native side cannot replace
    /// the array reference itself.
    /// </summary>
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(21)]
    public virtual extern short GetKobetuFromTabaneSA(int Tobetu, Array pKobetu, short nMax);
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(22)]
    public virtual extern int GetPtr();
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(23)]
    public virtual extern void ZapCache();
  }

  /// <summary>
  /// This class uses the same activation model under a third CLSID. Most of its members exchange
  /// IDispatch references to other native objects rather than plain values.
  /// </summary>
  [ComImport, Guid("4B952037-9408-4C07-B624-C54E79C41CEF"), TypeLibType(TypeLibTypeFlags.FCanCreate), ClassInterface(ClassInterfaceType.None)]
  public class CDrsOleMasVerAppendLogicClass : IDrsOleMasVerAppendLogic, CDrsOleMasVerAppendLogic {
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(1)]
    public virtual extern void DeleteObject();
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(2)]
    [return: MarshalAs(UnmanagedType.IDispatch)]
    public virtual extern object GetPool(int cvisit);
    /// <summary>
    /// POOL goes in as IDispatch and another IDispatch reference comes back wrapped as object, and
    /// GetNextPool has the same shape. A null native return arrives as null.
    /// </summary>
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(3)]
    [return: MarshalAs(UnmanagedType.IDispatch)]
    public virtual extern object GetPrevPool([MarshalAs(UnmanagedType.IDispatch), In] object POOL);
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(4)]
    [return: MarshalAs(UnmanagedType.IDispatch)]
    public virtual extern object GetNextPool([MarshalAs(UnmanagedType.IDispatch), In] object POOL);
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(5)]
    [return: MarshalAs(UnmanagedType.IDispatch)]
    public virtual extern object GetPoolWithTblName([MarshalAs(UnmanagedType.BStr), In] string Tablename);
    /// <summary>
    /// Both table names are sent as BSTRs, and the result is an IDispatch reference handed back as
    /// object.
    /// </summary>
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(6)]
    [return: MarshalAs(UnmanagedType.IDispatch)]
    public virtual extern object MakeNewTableByCopy([MarshalAs(UnmanagedType.BStr), In] string SrcTableName, [MarshalAs(UnmanagedType.BStr), In] string DstTableName);
    /// <summary>
    /// The result is a signed single byte (sbyte), not bool, so callers must compare it numerically
    /// rather than treat it as true or false.
    /// </summary>
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(7)]
    public virtual extern sbyte IfTableExist([MarshalAs(UnmanagedType.BStr), In] string Tablename);
  }
}
