/*
 * Declares managed views of COM dual interfaces that are implemented outside this code, so C# can
 * call those objects through runtime-callable wrappers. Casting a COM object to one of these types
 * makes the runtime query it for the interface by its Guid. Early-bound calls then go through
 * vtable slots in the order the members are declared here, while late-bound callers use the DispId
 * values instead. The pool accessors return untyped IDispatch objects, which callers cast to an
 * interface the object actually supports. None of these interfaces inherits from another, so two
 * members with the same name in different interfaces share neither a slot nor a dispatch ID.
 */
namespace CyteRio
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// Early-bound calls find each member by its position in this list, so inserting, removing or
    /// reordering members shifts every later slot and makes calls land on the wrong native method.
    /// The DispIds here run from 3 to 23 (0x17) with no gaps, and 20 is written in decimal between
    /// 0x13 (19) and 0x15 (21).
    /// </summary>
    [ComImport, Guid("AC0458B6-1CEA-101D-B871-EA224B33045E"), InterfaceType(ComInterfaceType.InterfaceIsDual), TypeLibType(TypeLibTypeFlags.FDual)]
    public interface IDrsOleLogicPool
    {
        /// <summary>
        /// With PreserveSig, the short declared here is the native return value itself. No HRESULT
        /// is turned into an exception, so a failure shows up only in the number the call returns.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(3)]
        short Select();
        /// <summary>
        /// ctr is a 16-bit short, so a caller's int index must be narrowed before the call. The
        /// result comes back as a bare IDispatch object whose interface the caller has to
        /// establish.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(4)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object Get(short ctr);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(5)]
        short StoreToDB([MarshalAs(UnmanagedType.IDispatch)] object Logic, short mode);
        /// <summary>
        /// Each ref int is marshaled as a pointer to the caller's own variable, so values the
        /// native side writes land in StartCvisit and EndCvisit after the call. C# requires both to
        /// be assigned before they are passed.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(6)]
        short GetVersion(ref int StartCvisit, ref int EndCvisit);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(7)]
        void Zap();
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(8)]
        int GetRecordNumInBuf();
        /// <summary>
        /// pTabane is marshaled as the address of one int variable, and nMax travels separately as
        /// a 16-bit count. The short result is likewise a raw native value under PreserveSig.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(9)]
        short GetTabaneFromKobetu(int kobetu, ref int pTabane, short nMax);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(10)]
        short GetKobetuFromTabane(int Tabane, ref int pKobetu, short nMax);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(11)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetTblName();
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(12)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object Set();
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(13)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetVerChar();
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(14)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetNdxName(short nIndex);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(15)]
        short StoreVersionToDB(int StaDate, int EndDate);
        /// <summary>
        /// These Single variants take a position and return one int per call, and the two Num
        /// variants below return a short. None of these four methods has a by-reference or array
        /// argument.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(0x10)]
        int GetTabaneFromKobetuSingle(int kobetu, short pos);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(0x11)]
        int GetKobetuFromTabaneSingle(int Tabane, short pos);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(0x12)]
        short GetTabaneFromKobetuNum(int kobetu);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(0x13)]
        short GetKobetuFromTabaneNum(int Tabane);
        /// <summary>
        /// pVar is marshaled as an in/out VARIANT, so whatever the native side stores comes back
        /// boxed in pVar. The caller must check its runtime type before using it.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(20)]
        short GetTabaneFromKobetuSA(int kobetu, [MarshalAs(UnmanagedType.Struct)] ref object pVar, short nMax);
        /// <summary>
        /// pKobetu carries no MarshalAs, so the System.Array gets the default COM marshaling as a
        /// SAFEARRAY. Unlike pVar above, it is not passed by reference.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(0x15)]
        short GetKobetuFromTabaneSA(int Tobetu, Array pKobetu, short nMax);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(0x16)]
        int GetPtr();
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(0x17)]
        void ZapCache();
    }

    /// <summary>
    /// GetNextPool and GetPrevPool take a pool object back as IDispatch, so the argument should be
    /// a COM object such as one that GetPool returned. A purely managed object passed there is
    /// exposed to the native side through a COM-callable wrapper instead.
    /// </summary>
    [ComImport, InterfaceType(ComInterfaceType.InterfaceIsDual), TypeLibType(TypeLibTypeFlags.FDual), Guid("40830462-1DC5-101D-B871-EA224B33045E")]
    public interface IDrsOleMasVer
    {
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(1)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object GetPool(int cvisit);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(2)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object GetNextPool([MarshalAs(UnmanagedType.IDispatch)] object POOL);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(3)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object GetPrevPool([MarshalAs(UnmanagedType.IDispatch)] object POOL);
        /// <summary>
        /// Tablename is marshaled as an input-only BSTR, so any text the native side writes into it
        /// never reaches the caller. Only the short result comes back.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(4)]
        short GetTblName(int cvisit, [MarshalAs(UnmanagedType.BStr)] string Tablename);
    }

    /// <summary>
    /// The members match IDrsOleMasVerGovMaster, IDrsOleMasVerKaigosc and IDrsOleMasVerKusEx name
    /// for name and DispId for DispId. Even so, each interface has its own Guid, and an object that
    /// answers for one of them need not answer for the others.
    /// </summary>
    [ComImport, Guid("073CC06D-9061-4F3C-AB73-67A4ED91A150"), TypeLibType(TypeLibTypeFlags.FDual), InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface IDrsOleMasVerAppendLogic
    {
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(1)]
        void DeleteObject();
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(2)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object GetPool(int cvisit);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(3)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object GetPrevPool([MarshalAs(UnmanagedType.IDispatch)] object POOL);
        [DispId(4)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object GetNextPool([MarshalAs(UnmanagedType.IDispatch)] object POOL);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(5)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object GetPoolWithTblName([MarshalAs(UnmanagedType.BStr)] string Tablename);
        /// <summary>
        /// Both table names are input BSTRs, and the new object comes back as IDispatch, in the
        /// same way as the pool accessors.
        /// </summary>
        [DispId(6)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object MakeNewTableByCopy([MarshalAs(UnmanagedType.BStr)] string SrcTableName, [MarshalAs(UnmanagedType.BStr)] string DstTableName);
        /// <summary>
        /// The result is a signed byte rather than a marshaled bool, so callers compare the number
        /// themselves instead of treating it as true or false.
        /// </summary>
        [DispId(7)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        sbyte IfTableExist([MarshalAs(UnmanagedType.BStr)] string Tablename);
    }

    /// <summary>
    /// The attributes appear in a different order here than in the interfaces above, which has no
    /// effect. Only member order, Guid, DispId and marshaling define how calls bind.
    /// </summary>
    [ComImport, Guid("E9921230-00FA-4BCB-8FA3-C373C012B7C6"), InterfaceType(ComInterfaceType.InterfaceIsDual), TypeLibType(TypeLibTypeFlags.FDual)]
    public interface IDrsOleMasVerGovMaster
    {
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(1)]
        void DeleteObject();
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(2)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object GetPool(int cvisit);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(3)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object GetPrevPool([MarshalAs(UnmanagedType.IDispatch)] object POOL);
        [DispId(4)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        object GetNextPool([MarshalAs(UnmanagedType.IDispatch)] object POOL);
        [DispId(5), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object GetPoolWithTblName([MarshalAs(UnmanagedType.BStr)] string Tablename);
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(6)]
        object MakeNewTableByCopy([MarshalAs(UnmanagedType.BStr)] string SrcTableName, [MarshalAs(UnmanagedType.BStr)] string DstTableName);
        [DispId(7), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        sbyte IfTableExist([MarshalAs(UnmanagedType.BStr)] string Tablename);
    }

    /// <summary>
    /// This interface has five members, and its same-named accessors carry different DispIds:
    /// GetPrevPool is 1 and GetPool is 3, whereas in IDrsOleMasVerAppendLogic GetPrevPool is 3. A
    /// late-bound caller must therefore use the IDs from this declaration.
    /// </summary>
    [ComImport, Guid("95A8345A-713C-429A-B16E-655E2F2E9C60"), TypeLibType(TypeLibTypeFlags.FDual), InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface IDrsOleMasVerKSSet
    {
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(1)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object GetPrevPool([MarshalAs(UnmanagedType.IDispatch)] object POOL);
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(2)]
        object GetNextPool([MarshalAs(UnmanagedType.IDispatch)] object POOL);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(3)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object GetPool(int cvisit);
        [DispId(4), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object GetPoolWithTblName([MarshalAs(UnmanagedType.BStr)] string Tablename);
        [DispId(5), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        sbyte IfTableExist([MarshalAs(UnmanagedType.BStr)] string Tablename);
    }

    /// <summary>
    /// The first declared member takes the first slot after the seven inherited from IUnknown and
    /// IDispatch. That places DeleteObject at slot 7 and IfTableExist at slot 13, so the native
    /// object must lay out its methods in this same order.
    /// </summary>
    [ComImport, Guid("46D10965-5545-4406-BB94-2718248C8F5B"), InterfaceType(ComInterfaceType.InterfaceIsDual), TypeLibType(TypeLibTypeFlags.FDual)]
    public interface IDrsOleMasVerKaigosc
    {
        [DispId(1), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void DeleteObject();
        [DispId(2)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        object GetPool(int cvisit);
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [DispId(3), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        object GetPrevPool([MarshalAs(UnmanagedType.IDispatch)] object POOL);
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(4)]
        object GetNextPool([MarshalAs(UnmanagedType.IDispatch)] object POOL);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(5)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object GetPoolWithTblName([MarshalAs(UnmanagedType.BStr)] string Tablename);
        [DispId(6), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object MakeNewTableByCopy([MarshalAs(UnmanagedType.BStr)] string SrcTableName, [MarshalAs(UnmanagedType.BStr)] string DstTableName);
        [DispId(7), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        sbyte IfTableExist([MarshalAs(UnmanagedType.BStr)] string Tablename);
    }

    /// <summary>
    /// Because slot positions follow declaration order, GetPoolWithTblName, the fifth member, sits
    /// at slot 11 here. Moving it would redirect early-bound calls to a different native method.
    /// </summary>
    [ComImport, InterfaceType(ComInterfaceType.InterfaceIsDual), TypeLibType(TypeLibTypeFlags.FDual), Guid("7819654E-0224-46B4-A741-0A07D892B72E")]
    public interface IDrsOleMasVerKusEx
    {
        [DispId(1), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void DeleteObject();
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(2)]
        object GetPool(int cvisit);
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [DispId(3), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        object GetPrevPool([MarshalAs(UnmanagedType.IDispatch)] object POOL);
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(4)]
        object GetNextPool([MarshalAs(UnmanagedType.IDispatch)] object POOL);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(5)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object GetPoolWithTblName([MarshalAs(UnmanagedType.BStr)] string Tablename);
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [DispId(6), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        object MakeNewTableByCopy([MarshalAs(UnmanagedType.BStr)] string SrcTableName, [MarshalAs(UnmanagedType.BStr)] string DstTableName);
        [DispId(7), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        sbyte IfTableExist([MarshalAs(UnmanagedType.BStr)] string Tablename);
    }

    /// <summary>
    /// Unlike the other seven-member interfaces, this one gives GetNextPool DispId 3 and
    /// GetPrevPool DispId 4, and it declares them in that order, which also swaps their vtable
    /// slots. An eighth member follows them.
    /// </summary>
    [ComImport, TypeLibType(TypeLibTypeFlags.FDual), InterfaceType(ComInterfaceType.InterfaceIsDual), Guid("AC0458AC-1CEA-101D-B871-EA224B33045E")]
    public interface IDrsOleMasVerKusuri
    {
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(1)]
        void DeleteObject();
        [DispId(2), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object GetPool(int cvisit);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(3)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object GetNextPool([MarshalAs(UnmanagedType.IDispatch)] object POOL);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(4)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object GetPrevPool([MarshalAs(UnmanagedType.IDispatch)] object POOL);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(5)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object GetPoolWithTblName([MarshalAs(UnmanagedType.BStr)] string Tablename);
        [DispId(6), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object MakeNewTableByCopy([MarshalAs(UnmanagedType.BStr)] string TableFrom, [MarshalAs(UnmanagedType.BStr)] string TableTo);
        [DispId(7), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        sbyte IfTableExist([MarshalAs(UnmanagedType.BStr)] string Tablename);
        /// <summary>
        /// Under PreserveSig, the int here is the native return value passed through unchanged.
        /// </summary>
        [DispId(8), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        int GetDiskSpace();
    }
}
