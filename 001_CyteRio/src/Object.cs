/*
 * Declares seven COM coclass wrappers. Creating one with new makes the runtime instantiate the
 * registered COM class named by its Guid attribute, and each method is an extern with no managed
 * body, so every call is forwarded to that COM object. The classes fall into three groups. Two
 * classes have identical members that take and hand back other objects as IDispatch. Four pool
 * classes share Select, StoreToDB, GetVersion, GetRecordNumInBuf, GetTblName, GetVerChar,
 * GetNdxName and StoreVersionToDB, and all of them except DrsAtlAppendLogicPoolClass also have
 * Zap. The last pool numbers its methods from DispId 1 and adds counting and array-filling
 * lookups. None of the classes declares fields, so no state is kept on the managed side.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace CyteRio
{
    /// <summary>
    /// ClassInterfaceType.None means no class interface is generated, so COM clients reach these
    /// members only through the two listed interfaces. FCanCreate marks the coclass as creatable,
    /// which is what lets new succeed.
    /// </summary>
    [ComImport]
    [TypeLibType(TypeLibTypeFlags.FCanCreate)]
    [Guid("F9F5D743-7EEF-4F73-9115-46175EC7DDA5")]
    [ClassInterface(ClassInterfaceType.None)]
    public class CDrsOleMasVerSBCommentExpClass : ITorvilioOleMasVerSBCommentExp, CDrsOleMasVerSBCommentExp
    {
        /// <summary>
        /// DispIds 1 to 7 are the numbers that late-bound IDispatch callers invoke. They have to
        /// match the COM type library, so renumbering or reordering them breaks those callers even
        /// if the names stay the same.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(1)]
        public virtual extern void DeleteObject();

        /// <summary>
        /// The result is marshaled as an IDispatch pointer and arrives as an untyped object. A null
        /// interface pointer from the COM side comes back as null, so check for it before casting.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(2)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object GetPool(int cvisit);

        /// <summary>
        /// POOL is marshaled as an IDispatch pointer, so an object returned by GetPool or
        /// GetNextPool can be passed straight back in.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(3)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object GetPrevPool([MarshalAs(UnmanagedType.IDispatch)] object POOL);

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(4)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object GetNextPool([MarshalAs(UnmanagedType.IDispatch)] object POOL);

        /// <summary>
        /// The table name is converted to a BSTR for the call, and a null string goes across as a
        /// null BSTR.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(5)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object GetPoolWithTblName([MarshalAs(UnmanagedType.BStr)] string Tablename);

        /// <summary>
        /// Both names are BSTRs: the source comes first and the destination second, so swapping the
        /// arguments swaps their roles.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(6)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object MakeNewTableByCopy([MarshalAs(UnmanagedType.BStr)] string SrcTableName, [MarshalAs(UnmanagedType.BStr)] string DstTableName);

        /// <summary>
        /// The result is a one-byte signed integer, not a bool. C# has no implicit conversion from
        /// sbyte to bool, so callers must compare it against a number.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(7)]
        public virtual extern sbyte IfTableExist([MarshalAs(UnmanagedType.BStr)] string Tablename);
    }

    /// <summary>
    /// This class has the same seven members and DispIds as CDrsOleMasVerSBCommentExpClass but a
    /// different Guid, so new creates a different COM class. Because results come back as plain
    /// object, the runtime type does not show which of the two classes produced them.
    /// </summary>
    [ComImport]
    [ClassInterface(ClassInterfaceType.None)]
    [TypeLibType(TypeLibTypeFlags.FCanCreate)]
    [Guid("ACC569A1-2C16-4D95-B7E7-0C3AB3945F3E")]
    public class CDrsOleMasVerSBCommentLgcClass : ITorvilioOleMasVerSBCommentLgc, CDrsOleMasVerSBCommentLgc
    {
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(1)]
        public virtual extern void DeleteObject();

        /// <summary>
        /// GetPool, GetPrevPool and GetNextPool all pass pool objects as IDispatch, so what one
        /// call returns can be fed directly into the next.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(2)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object GetPool(int cvisit);

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(3)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object GetPrevPool([MarshalAs(UnmanagedType.IDispatch)] object POOL);

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(4)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object GetNextPool([MarshalAs(UnmanagedType.IDispatch)] object POOL);

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(5)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object GetPoolWithTblName([MarshalAs(UnmanagedType.BStr)] string Tablename);

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(6)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object MakeNewTableByCopy([MarshalAs(UnmanagedType.BStr)] string SrcTableName, [MarshalAs(UnmanagedType.BStr)] string DstTableName);

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(7)]
        public virtual extern sbyte IfTableExist([MarshalAs(UnmanagedType.BStr)] string Tablename);
    }

    /// <summary>
    /// DispIds here start at 3, and this pool has no Get, Set or SetCId3Ncode. The same method name
    /// can therefore carry a different DispId than in the other pools, and late-bound callers must
    /// use the number of the specific class.
    /// </summary>
    [ComImport]
    [Guid("F15F5B13-3474-4F5D-A6E1-79D621BF3717")]
    [TypeLibType(TypeLibTypeFlags.FCanCreate)]
    [ClassInterface(ClassInterfaceType.None)]
    public class CDrsOleRdnMasterPoolClass : ITorvilioOleRdnMasterPool, CDrsOleRdnMasterPool
    {
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(3)]
        public virtual extern short Select();

        /// <summary>
        /// Logic is marshaled as IDispatch, so pass a COM object or an object that implements
        /// IDispatch. The short mode value goes across unchanged.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(4)]
        public virtual extern short StoreToDB([MarshalAs(UnmanagedType.IDispatch)] object Logic, short mode);

        /// <summary>
        /// Both arguments are ref, so C# requires them to be assigned before the call. The values
        /// travel in both directions, and whatever the COM object writes back replaces them.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(5)]
        public virtual extern short GetVersion(ref int StartCvisit, ref int EndCvisit);

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(6)]
        public virtual extern void Zap();

        /// <summary>
        /// The count is an int, while GetNdxName takes a short index, so the two ranges are not the
        /// same.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(7)]
        public virtual extern int GetRecordNumInBuf();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(8)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetTblName();

        /// <summary>
        /// The string is received as a BSTR and converted to a managed string.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(9)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetVerChar();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(10)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetNdxName(short nIndex);

        /// <summary>
        /// Takes two ints: StaDate first, then EndDate.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(11)]
        public virtual extern short StoreVersionToDB(int StaDate, int EndDate);
    }

    /// <summary>
    /// This pool adds Get, Set and SetCId3Ncode, which shifts the DispIds. StoreToDB is 5 here but
    /// 4 in CDrsOleRdnMasterPoolClass, and GetVersion is 6 here but 5 there.
    /// </summary>
    [ComImport]
    [Guid("047C5415-2041-4024-8963-EA5FDBDFA6D2")]
    [ClassInterface(ClassInterfaceType.None)]
    [TypeLibType(TypeLibTypeFlags.FCanCreate)]
    public class CDrsOleSBCommentExpPoolClass : ITorvilioOleSBCommentExpPool, CDrsOleSBCommentExpPool
    {
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(3)]
        public virtual extern short Select();

        /// <summary>
        /// ctr is a short, so the highest reachable index is 32767. A GetRecordNumInBuf value of,
        /// say, 40000 cannot be passed without a narrowing cast, and that cast would wrap to a
        /// negative number.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(4)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object Get(short ctr);

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(5)]
        public virtual extern short StoreToDB([MarshalAs(UnmanagedType.IDispatch)] object Logic, short mode);

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(6)]
        public virtual extern short GetVersion(ref int StartCvisit, ref int EndCvisit);

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(7)]
        public virtual extern void Zap();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(8)]
        public virtual extern int GetRecordNumInBuf();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(9)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetTblName();

        /// <summary>
        /// Set takes no arguments and returns an IDispatch object, unlike the Set methods on the
        /// other classes in this file, which take parameters.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(10)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object Set();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(11)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetVerChar();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(12)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetNdxName(short nIndex);

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(13)]
        public virtual extern short StoreVersionToDB(int StaDate, int EndDate);

        /// <summary>
        /// Id3 is a short and Ncode an int. DrsAtlAppendLogicPoolClass's lookup methods take the
        /// same two types in the same order.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(14)]
        public virtual extern short SetCId3Ncode(short Id3, int Ncode);
    }

    /// <summary>
    /// Members and DispIds match CDrsOleSBCommentExpPoolClass one for one, but this class
    /// implements IDrsOleSBCommentLgcPool rather than an ITorvilio interface, so the two classes
    /// cannot be cast to each other's interfaces.
    /// </summary>
    [ComImport]
    [Guid("F4667F92-AC8A-4ACA-9958-13DA5D1156C0")]
    [ClassInterface(ClassInterfaceType.None)]
    [TypeLibType(TypeLibTypeFlags.FCanCreate)]
    public class CDrsOleSBCommentLgcPoolClass : IDrsOleSBCommentLgcPool, CDrsOleSBCommentLgcPool
    {
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(3)]
        public virtual extern short Select();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(4)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object Get(short ctr);

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(5)]
        public virtual extern short StoreToDB([MarshalAs(UnmanagedType.IDispatch)] object Logic, short mode);

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(6)]
        public virtual extern short GetVersion(ref int StartCvisit, ref int EndCvisit);

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(7)]
        public virtual extern void Zap();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(8)]
        public virtual extern int GetRecordNumInBuf();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(9)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetTblName();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(10)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object Set();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(11)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetVerChar();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(12)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetNdxName(short nIndex);

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(13)]
        public virtual extern short StoreVersionToDB(int StaDate, int EndDate);

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(14)]
        public virtual extern short SetCId3Ncode(short Id3, int Ncode);
    }

    [ComImport]
    [TypeLibType(TypeLibTypeFlags.FCanCreate)]
    [Guid("596CEAD1-925C-4207-B2AE-E7E63DFEAE4B")]
    [ClassInterface(ClassInterfaceType.None)]
    public class CDrsOleSBCommentPoolClass : IDrsOleSBCommentPool, CDrsOleSBCommentPool
    {
        /// <summary>
        /// Unlike the other Select methods, which return short, this one returns a VARIANT
        /// (UnmanagedType.Struct) that becomes an object. A VT_I2 result arrives as a boxed short
        /// and VT_EMPTY as null, so callers must test the runtime type before unboxing.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(3)]
        [return: MarshalAs(UnmanagedType.Struct)]
        public virtual extern object Select();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(4)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object Get(short ctr);

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(5)]
        public virtual extern short StoreToDB([MarshalAs(UnmanagedType.IDispatch)] object Logic, short mode);

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(6)]
        public virtual extern short GetVersion(ref int StartCvisit, ref int EndCvisit);

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(7)]
        public virtual extern void Zap();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(8)]
        public virtual extern int GetRecordNumInBuf();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(9)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetTblName();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(10)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object Set();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(11)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetVerChar();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(12)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetNdxName(short nIndex);

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(13)]
        public virtual extern short StoreVersionToDB(int StaDate, int EndDate);

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(14)]
        public virtual extern short SetCId3Ncode(short Id3, int Ncode);

        /// <summary>
        /// The value is an int, the same type that GetPool takes on the MasVer classes.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(15)]
        public virtual extern int GetCvisit();

        /// <summary>
        /// The result is a short rather than void, so the COM side hands back a numeric result for
        /// the caller to check.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(16)]
        public virtual extern short SetCvisit(int cvisit);

        /// <summary>
        /// Logic here is a uint passed by value, whereas StoreToDB takes its Logic as an IDispatch
        /// object.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(17)]
        public virtual extern short SetCLogic(uint Logic);
    }

    /// <summary>
    /// No method in this class carries PreserveSig, and parameters are marked [In] or [Out]
    /// explicitly. DispIds start at 1, so they overlap numerically with different methods on the
    /// other pools.
    /// </summary>
    [ComImport]
    [ClassInterface(ClassInterfaceType.None)]
    [Guid("627F8236-1928-46B8-9DA3-EDEAA76812E1")]
    [TypeLibType(TypeLibTypeFlags.FCanCreate)]
    public class DrsAtlAppendLogicPoolClass : IDrsAtlAppendLogicPool, DrsAtlAppendLogicPool
    {
        /// <summary>
        /// Same parameter types as the other StoreToDB methods, but under DispId 1 rather than 4 or
        /// 5.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1)]
        public virtual extern short StoreToDB([In] [MarshalAs(UnmanagedType.IDispatch)] object Logic, [In] short mode);

        /// <summary>
        /// Both arguments are out, so the caller need not initialize them, and C# treats them as
        /// assigned after the call returns. The other pools use ref for the same parameters.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(2)]
        public virtual extern short GetVersion(out int StartCvisit, out int EndCvisit);

        /// <summary>
        /// Returns an int count, and no method on this class takes a short record index.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(3)]
        public virtual extern int GetRecordNumInBuf();

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(4)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetTblName();

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(5)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetVerChar();

        /// <summary>
        /// Name lookup uses a short index, the same as on the other pools.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(6)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetNdxName([In] short nIndex);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(7)]
        public virtual extern short StoreVersionToDB([In] int StaDate, [In] int EndDate);

        /// <summary>
        /// Takes the same Id3, Ncode and Seq triple as GetAppendLogics and returns an int.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(8)]
        public virtual extern int CountAppendLogics([In] short Id3, [In] int Ncode, [In] short Seq);

        /// <summary>
        /// Both arrays are ref with [In] and [Out], so the callee can read the arrays passed in and
        /// hand back replacements. Read the type and Logic variables after the call instead of
        /// relying on earlier references to the arrays. The int result comes back alongside the
        /// arrays.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(9)]
        public virtual extern int GetAppendLogics([In] short Id3, [In] int Ncode, [In] short Seq, [In] [Out] ref Array type, [In] [Out] ref Array Logic);
    }
}
