/*
 * Declares early-bound .NET views of COM dual interfaces so managed code can call objects
 * implemented outside the runtime, with the runtime supplying every method body through COM
 * interop. Each interface is matched to a COM object by its Guid attribute, so casting a COM
 * object to one of these types performs a QueryInterface for that identifier and throws
 * InvalidCastException if the object does not support it. The MasVer interfaces hand out objects
 * through GetPool, GetPrevPool and GetNextPool as untyped IDispatch references, which a caller
 * casts to the interface it needs; GetPrevPool and GetNextPool take such an object back as their
 * argument. No method sets PreserveSig, so a failing HRESULT from any call surfaces as an
 * exception, and the declared return type is the value the COM method hands back on success.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace CyteRio
{
    /// <summary>
    /// With no InterfaceType attribute the runtime treats this as dual and binds early-bound calls
    /// by vtable slot in declaration order, not by DispId; inserting, removing or reordering
    /// members here or in any interface below shifts every later slot and sends calls to the wrong
    /// COM method.
    /// </summary>
    [ComImport, Guid("88d068c9-da5f-4acd-b094-f814d77ef0a4"), TypeLibType(TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FDual)]
    public interface IDrsAtlLogicPool
    {
        [DispId(1)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        short Select();
        /// <summary>
        /// The result arrives as a runtime callable wrapper over IDispatch; ctr is a 16-bit short,
        /// so only values from -32768 to 32767 can be passed.
        /// </summary>
        [DispId(2)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        object Get([In] short ctr);
        /// <summary>
        /// Logic crosses as an IDispatch pointer, so an object returned by Get or Set fits this
        /// parameter without conversion; mode is passed through as a plain short.
        /// </summary>
        [DispId(3)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        short StoreToDB([In, MarshalAs(UnmanagedType.IDispatch)] object Logic, [In] short mode);
        /// <summary>
        /// Both bounds come back through out parameters while the short is the method's own result,
        /// so a caller must supply two int variables; they use the same int type as the cvisit
        /// argument of the GetPool methods below.
        /// </summary>
        [DispId(4)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        short GetVersion(out int StartCvisit, out int EndCvisit);
        [DispId(5)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void Zap();
        [DispId(6)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        int GetRecordNumInBuf();
        [DispId(7)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        short GetTabaneFromKobetu([In] int kobetu, [In, Out] ref Array pTabane, [In] short nMax);
        [DispId(8)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        short GetKobetuFromTabane([In] int Tabane, [In, Out] ref Array pKobetu, [In] short nMax);
        [DispId(9)]
        [return: MarshalAs(UnmanagedType.BStr)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        string GetTblName();
        [DispId(10)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        object Set();
        [DispId(11)]
        [return: MarshalAs(UnmanagedType.BStr)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        string GetVerChar();
        [DispId(12)]
        [return: MarshalAs(UnmanagedType.BStr)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        string GetNdxName([In] short nIndex);
        /// <summary>
        /// StaDate and EndDate are plain 32-bit ints; no date type or conversion is applied on the
        /// managed side.
        /// </summary>
        [DispId(13)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        short StoreVersionToDB([In] int StaDate, [In] int EndDate);
        /// <summary>
        /// The Single and Num variants take only scalars and avoid SAFEARRAY marshaling: the Single
        /// form adds a short pos and returns one int, while the Num form takes the int alone and
        /// returns a short.
        /// </summary>
        [DispId(14)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        int GetTabaneFromKobetuSingle([In] int kobetu, [In] short pos);
        [DispId(15)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        int GetKobetuFromTabaneSingle([In] int Tabane, [In] short pos);
        [DispId(16)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        short GetTabaneFromKobetuNum([In] int kobetu);
        [DispId(17)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        short GetKobetuFromTabaneNum([In] int Tabane);
        /// <summary>
        /// DispIds jump from 17 to 20 here, so late-bound callers must use these exact numbers,
        /// while early-bound calls still use the slots directly after GetKobetuFromTabaneNum.
        /// </summary>
        [DispId(20)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void SetInnerClass([In] int lptr);
        [DispId(21)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void ZapCache();
    }

    /// <summary>
    /// Has no DeleteObject, so GetPool is DispId 1 here but DispId 2 in most interfaces below;
    /// late-bound code cannot reuse one DispId for the same method name across these types.
    /// </summary>
    [ComImport, Guid("8857ad1e-3a62-4d02-8dad-8510221d38e2"), TypeLibType(TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FDual)]
    public interface IDrsAtlMasVer
    {
        [DispId(1)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        object GetPool([In] int cvisit);
        /// <summary>
        /// POOL goes in as IDispatch, so an object returned by GetPool, GetPrevPool or GetNextPool
        /// can be passed straight back, since all three return IDispatch.
        /// </summary>
        [DispId(2)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        object GetPrevPool([In, MarshalAs(UnmanagedType.IDispatch)] object POOL);
        [DispId(3)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        object GetNextPool([In, MarshalAs(UnmanagedType.IDispatch)] object POOL);
        /// <summary>
        /// Tablename is marshaled in only, so the COM side receives a BSTR copy and nothing written
        /// to it comes back; the short return is the only output.
        /// </summary>
        [DispId(4)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        short GetTblName([In] int cvisit, [In, MarshalAs(UnmanagedType.BStr)] string Tablename);
    }

    /// <summary>
    /// Has no inheritance link to IDrsAtlMasVer even though the pool methods share names and
    /// signatures, so using an object as the other type needs a separate cast and its own
    /// QueryInterface; the pool methods' DispIds run one higher here because DeleteObject takes
    /// DispId 1.
    /// </summary>
    [ComImport, Guid("deb36395-349e-4722-8fc4-99ed615d2d38"), TypeLibType(TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FDual)]
    public interface IDrsAtlMasVerAppendLogic
    {
        /// <summary>
        /// Being a COM method, this does not release the runtime callable wrapper; the managed
        /// reference is still governed by Marshal.ReleaseComObject or garbage collection.
        /// </summary>
        [DispId(1)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void DeleteObject();
        [DispId(2)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        object GetPool([In] int cvisit);
        [DispId(3)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        object GetPrevPool([In, MarshalAs(UnmanagedType.IDispatch)] object POOL);
        [DispId(4)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        object GetNextPool([In, MarshalAs(UnmanagedType.IDispatch)] object POOL);
        /// <summary>
        /// Takes a table name BSTR where GetPool takes an int cvisit; both return an IDispatch
        /// wrapper.
        /// </summary>
        [DispId(5)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        object GetPoolWithTblName([In, MarshalAs(UnmanagedType.BStr)] string Tablename);
        /// <summary>
        /// Both names cross as separate BSTR copies and the result is an IDispatch wrapper whose
        /// contents are decided by the COM side.
        /// </summary>
        [DispId(6)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        object MakeNewTableByCopy([In, MarshalAs(UnmanagedType.BStr)] string SrcTableName, [In, MarshalAs(UnmanagedType.BStr)] string DstTableName);
        /// <summary>
        /// The result is a signed byte rather than a .NET bool, and C# will not cast sbyte to bool,
        /// so callers compare it against numeric values.
        /// </summary>
        [DispId(7)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        sbyte IfTableExist([In, MarshalAs(UnmanagedType.BStr)] string Tablename);
    }

    /// <summary>
    /// Only this interface carries FNonExtensible, declaring that its IDispatch exposes exactly the
    /// members listed here; its member order and DispIds otherwise match IDrsAtlMasVerAppendLogic,
    /// with which it shares no type relation.
    /// </summary>
    [ComImport, Guid("806f5e4c-62a2-4565-9eae-af80c761679a"), TypeLibType(TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FNonExtensible | TypeLibTypeFlags.FDual)]
    public interface IDrsAtlMasVerGovMaster
    {
        [DispId(1)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void DeleteObject();
        [DispId(2)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        object GetPool([In] int cvisit);
        [DispId(3)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        object GetPrevPool([In, MarshalAs(UnmanagedType.IDispatch)] object POOL);
        [DispId(4)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        object GetNextPool([In, MarshalAs(UnmanagedType.IDispatch)] object POOL);
        [DispId(5)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        object GetPoolWithTblName([In, MarshalAs(UnmanagedType.BStr)] string Tablename);
        [DispId(6)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        object MakeNewTableByCopy([In, MarshalAs(UnmanagedType.BStr)] string SrcTableName, [In, MarshalAs(UnmanagedType.BStr)] string DstTableName);
        [DispId(7)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        sbyte IfTableExist([In, MarshalAs(UnmanagedType.BStr)] string Tablename);
    }

    /// <summary>
    /// Declares the pool methods and IfTableExist but no DeleteObject or MakeNewTableByCopy, so its
    /// DispIds start at 1 and IfTableExist is DispId 5 here rather than 7.
    /// </summary>
    [ComImport, Guid("614a70d0-a4e9-4f51-b8fc-612403d1295b"), TypeLibType(TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FDual)]
    public interface IDrsAtlMasVerKSSet
    {
        [DispId(1)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        object GetPool([In] int cvisit);
        [DispId(2)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        object GetPrevPool([In, MarshalAs(UnmanagedType.IDispatch)] object POOL);
        [DispId(3)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        object GetNextPool([In, MarshalAs(UnmanagedType.IDispatch)] object POOL);
        [DispId(4)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        object GetPoolWithTblName([In, MarshalAs(UnmanagedType.BStr)] string Tablename);
        [DispId(5)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        sbyte IfTableExist([In, MarshalAs(UnmanagedType.BStr)] string Tablename);
    }

    /// <summary>
    /// Same seven members, order and DispIds as IDrsAtlMasVerAppendLogic but a distinct Guid, so a
    /// COM object answers for this type only if it supports that exact identifier.
    /// </summary>
    [ComImport, Guid("75ceafab-be0c-4f01-b43c-60cd44948bc0"), TypeLibType(TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FDual)]
    public interface IDrsAtlMasVerKaigosc
    {
        [DispId(1)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void DeleteObject();
        [DispId(2)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        object GetPool([In] int cvisit);
        [DispId(3)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        object GetPrevPool([In, MarshalAs(UnmanagedType.IDispatch)] object POOL);
        [DispId(4)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        object GetNextPool([In, MarshalAs(UnmanagedType.IDispatch)] object POOL);
        [DispId(5)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        object GetPoolWithTblName([In, MarshalAs(UnmanagedType.BStr)] string Tablename);
        [DispId(6)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        object MakeNewTableByCopy([In, MarshalAs(UnmanagedType.BStr)] string SrcTableName, [In, MarshalAs(UnmanagedType.BStr)] string DstTableName);
        [DispId(7)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        sbyte IfTableExist([In, MarshalAs(UnmanagedType.BStr)] string Tablename);
    }

    /// <summary>
    /// Repeats the seven-member layout; the identical order matters because each of these
    /// interfaces is bound through its own vtable.
    /// </summary>
    [ComImport, Guid("c9f0786c-a86e-4226-ad61-99117312aed8"), TypeLibType(TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FDual)]
    public interface IDrsAtlMasVerKusEx
    {
        [DispId(1)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void DeleteObject();
        [DispId(2)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        object GetPool([In] int cvisit);
        [DispId(3)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        object GetPrevPool([In, MarshalAs(UnmanagedType.IDispatch)] object POOL);
        [DispId(4)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        object GetNextPool([In, MarshalAs(UnmanagedType.IDispatch)] object POOL);
        [DispId(5)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        object GetPoolWithTblName([In, MarshalAs(UnmanagedType.BStr)] string Tablename);
        [DispId(6)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        object MakeNewTableByCopy([In, MarshalAs(UnmanagedType.BStr)] string SrcTableName, [In, MarshalAs(UnmanagedType.BStr)] string DstTableName);
        [DispId(7)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        sbyte IfTableExist([In, MarshalAs(UnmanagedType.BStr)] string Tablename);
    }

    /// <summary>
    /// Declares the same seven-member layout under another Guid, so none of these look-alike
    /// interfaces can stand in for another at a cast.
    /// </summary>
    [ComImport, Guid("33b630f2-8583-4b01-b44b-bd0933a67414"), TypeLibType(TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FDual)]
    public interface IDrsAtlMasVerKusExya
    {
        [DispId(1)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void DeleteObject();
        [DispId(2)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        object GetPool([In] int cvisit);
        [DispId(3)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        object GetPrevPool([In, MarshalAs(UnmanagedType.IDispatch)] object POOL);
        [DispId(4)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        object GetNextPool([In, MarshalAs(UnmanagedType.IDispatch)] object POOL);
        [DispId(5)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        object GetPoolWithTblName([In, MarshalAs(UnmanagedType.BStr)] string Tablename);
        [DispId(6)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        object MakeNewTableByCopy([In, MarshalAs(UnmanagedType.BStr)] string SrcTableName, [In, MarshalAs(UnmanagedType.BStr)] string DstTableName);
        [DispId(7)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        sbyte IfTableExist([In, MarshalAs(UnmanagedType.BStr)] string Tablename);
    }

    /// <summary>
    /// Extends the seven-member layout with GetDiskSpace as the eighth slot and DispId 8; placing
    /// the extra member after the shared ones keeps the earlier slots at the same positions as in
    /// the other interfaces.
    /// </summary>
    [ComImport, Guid("7fa98591-da7e-4d44-9f8e-5ca925d51418"), TypeLibType(TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FDual)]
    public interface IDrsAtlMasVerKusuri
    {
        [DispId(1)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void DeleteObject();
        [DispId(2)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        object GetPool([In] int cvisit);
        [DispId(3)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        object GetPrevPool([In, MarshalAs(UnmanagedType.IDispatch)] object POOL);
        [DispId(4)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        object GetNextPool([In, MarshalAs(UnmanagedType.IDispatch)] object POOL);
        [DispId(5)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        object GetPoolWithTblName([In, MarshalAs(UnmanagedType.BStr)] string Tablename);
        [DispId(6)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        object MakeNewTableByCopy([In, MarshalAs(UnmanagedType.BStr)] string SrcTableName, [In, MarshalAs(UnmanagedType.BStr)] string DstTableName);
        [DispId(7)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        sbyte IfTableExist([In, MarshalAs(UnmanagedType.BStr)] string Tablename);
        /// <summary>
        /// Returns a plain 32-bit int, so whatever the COM side reports reaches managed code within
        /// the int range.
        /// </summary>
        [DispId(8)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        int GetDiskSpace();
    }
}
