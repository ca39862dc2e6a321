/*
 * Declares managed views of dual COM interfaces so .NET code can call into an external COM server;
 * each interface is matched to the server's interface by its GUID, and each method is forwarded
 * through COM instead of running managed code. Four pool interfaces share a common shape: Select,
 * GetRecordNumInBuf, Get by short index, Set, Zap and the StoreToDB methods. IDrsAtlKusuri is a
 * small interface whose four store methods also appear on IDrsAtlKusuriPool. No interface inherits
 * from another, and the same member names carry different DispIds across interfaces, so callers
 * must go through each interface type and not assume shared ids.
 */
namespace CyteRio {
    using System;
    using System.Runtime.InteropServices;
    
    
    /// <summary>
    /// ComImport together with the Guid makes the runtime treat this as an existing COM interface.
    /// Casting a COM object to it issues a QueryInterface for this IID, and that cast fails with
    /// InvalidCastException if the server object lacks the interface. TypeLibType 4160 is 4096 +
    /// 64, the TypeLibTypeFlags FDispatchable plus FDual, and it records the interface as dual.
    /// With no InterfaceType attribute the runtime treats it as dual anyway.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.GuidAttribute("4D63A987-5F84-480D-9061-11EBE86CF5DC")]
    [System.Runtime.InteropServices.TypeLibTypeAttribute(((short)(4160)))]
    public interface IDrsAtlKaigoscPool {
        
        /// <summary>
        /// Because the interface is dual, early-bound calls go through vtable slots in declaration
        /// order. Inserting, removing or reordering members in this interface breaks calls into the
        /// server even if every DispId stays correct. The short result is passed back unchanged for
        /// the caller to check.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        short Select();
        
        /// <summary>
        /// The result arrives as an IDispatch pointer wrapped in a runtime callable wrapper. Its
        /// members are reachable only by late binding or by casting to another imported interface,
        /// and whether that cast succeeds depends on the object the server hands back. ctr is a
        /// short, so positions above 32767 cannot be passed.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(2)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        object Get([System.Runtime.InteropServices.InAttribute()] short ctr);
        
        /// <summary>
        /// Logic is handed to the server as an IDispatch pointer, so the argument must be something
        /// the marshaler can expose that way. Methods here keep the default of turning a failing
        /// HRESULT into a COMException; the short result itself never throws and must be checked by
        /// the caller.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(3)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        short StoreToDB([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.IDispatch)] object Logic, [System.Runtime.InteropServices.InAttribute()] short mode);
        
        /// <summary>
        /// Both values are out parameters, so callers need not initialise them and the marshaler
        /// copies back whatever the server writes. They are ints, the same type as cvisit in
        /// GetTanisuuFromServiceCode and in the cvisit methods of IDrsAtlKusuriPool.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(4)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        short GetVersion(out int StartCvisit, out int EndCvisit);
        
        /// <summary>
        /// With a void return, the only failure signal from this call is a COMException raised from
        /// a failing HRESULT.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(5)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void Zap();
        
        /// <summary>
        /// The count is an int while Get takes a short, so a loop that feeds this count into Get
        /// has to narrow it.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(6)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        int GetRecordNumInBuf();
        
        /// <summary>
        /// DispIds jump from 6 to 9 here. Each id matters only when the member is reached through
        /// IDispatch, and it must equal the id the server assigns for late-bound calls to land on
        /// the right method.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(9)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string GetTblName();
        
        /// <summary>
        /// Like Get, this returns a wrapped IDispatch object, but it takes no argument to pick
        /// which one.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(10)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        object Set();
        
        /// <summary>
        /// For a BSTR return, the marshaler copies the text into a managed string and frees the
        /// native BSTR, so the caller holds only the managed copy.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(11)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string GetVerChar();
        
        /// <summary>
        /// nIndex is a short, and the BSTR result is converted to a managed string the same way as
        /// GetTblName.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(12)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string GetNdxName([System.Runtime.InteropServices.InAttribute()] short nIndex);
        
        /// <summary>
        /// On this interface the result is a short status. The same member on IDrsAtlKusuriPool
        /// returns void, so code shared between the two cannot rely on a result.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(13)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        short StoreVersionToDB([System.Runtime.InteropServices.InAttribute()] int StaDate, [System.Runtime.InteropServices.InAttribute()] int EndDate);
        
        /// <summary>
        /// The double is the method's return value, and pnResult is marked both In and Out. The
        /// caller's current value is sent to the server and the server's value is copied back into
        /// the variable after the call. A null bstrServiceCode goes across as a null BSTR pointer.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(16)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        double GetTanisuuFromServiceCode([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string bstrServiceCode, [System.Runtime.InteropServices.InAttribute()] int cvisit, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref short pnResult);
    }
    
    /// <summary>
    /// Members, types and DispIds match IDrsAtlKaigoscPool except that GetTanisuuFromServiceCode is
    /// absent. The IID differs, so an object obtained as one interface can only be used as the
    /// other through a fresh cast that the server must accept.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.GuidAttribute("A4E1372C-A541-449E-AD94-2C61BA0A4EDC")]
    [System.Runtime.InteropServices.TypeLibTypeAttribute(((short)(4160)))]
    public interface IDrsAtlKusExPool {
        
        /// <summary>
        /// Select keeps DispId 1 here, as on IDrsAtlKaigoscPool and IDrsAtlKusExyaPool, but not on
        /// IDrsAtlKusuriPool, where it is 3.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        short Select();
        
        [System.Runtime.InteropServices.DispIdAttribute(2)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        object Get([System.Runtime.InteropServices.InAttribute()] short ctr);
        
        /// <summary>
        /// Same Logic-plus-mode shape as the Kaigosc pool's StoreToDB: Logic crosses as IDispatch,
        /// and the short result must be checked by the caller.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(3)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        short StoreToDB([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.IDispatch)] object Logic, [System.Runtime.InteropServices.InAttribute()] short mode);
        
        /// <summary>
        /// Out parameters behave as in the other pools, with the server's ints copied back after
        /// the call.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(4)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        short GetVersion(out int StartCvisit, out int EndCvisit);
        
        [System.Runtime.InteropServices.DispIdAttribute(5)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void Zap();
        
        [System.Runtime.InteropServices.DispIdAttribute(6)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        int GetRecordNumInBuf();
        
        /// <summary>
        /// DispIds again skip from 6 to 9, matching IDrsAtlKaigoscPool, so late-bound code can use
        /// the same ids against either interface.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(9)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string GetTblName();
        
        [System.Runtime.InteropServices.DispIdAttribute(10)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        object Set();
        
        [System.Runtime.InteropServices.DispIdAttribute(11)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string GetVerChar();
        
        [System.Runtime.InteropServices.DispIdAttribute(12)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string GetNdxName([System.Runtime.InteropServices.InAttribute()] short nIndex);
        
        /// <summary>
        /// Returns a short status, as on the Kaigosc pool.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(13)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        short StoreVersionToDB([System.Runtime.InteropServices.InAttribute()] int StaDate, [System.Runtime.InteropServices.InAttribute()] int EndDate);
    }
    
    /// <summary>
    /// This interface repeats IDrsAtlKusExPool member for member under its own IID. Since no shared
    /// base interface exists, code meant to serve both needs either separate typed paths or late
    /// binding by DispId, and the DispIds match between the two.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.GuidAttribute("6F0290F0-4D5F-4F51-A453-905DA718143E")]
    [System.Runtime.InteropServices.TypeLibTypeAttribute(((short)(4160)))]
    public interface IDrsAtlKusExyaPool {
        
        [System.Runtime.InteropServices.DispIdAttribute(1)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        short Select();
        
        /// <summary>
        /// Get again takes a short index and returns a wrapped IDispatch object.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(2)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        object Get([System.Runtime.InteropServices.InAttribute()] short ctr);
        
        /// <summary>
        /// StoreToDB again takes an IDispatch Logic and a short mode.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(3)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        short StoreToDB([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.IDispatch)] object Logic, [System.Runtime.InteropServices.InAttribute()] short mode);
        
        [System.Runtime.InteropServices.DispIdAttribute(4)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        short GetVersion(out int StartCvisit, out int EndCvisit);
        
        [System.Runtime.InteropServices.DispIdAttribute(5)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void Zap();
        
        [System.Runtime.InteropServices.DispIdAttribute(6)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        int GetRecordNumInBuf();
        
        [System.Runtime.InteropServices.DispIdAttribute(9)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string GetTblName();
        
        [System.Runtime.InteropServices.DispIdAttribute(10)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        object Set();
        
        [System.Runtime.InteropServices.DispIdAttribute(11)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string GetVerChar();
        
        [System.Runtime.InteropServices.DispIdAttribute(12)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string GetNdxName([System.Runtime.InteropServices.InAttribute()] short nIndex);
        
        [System.Runtime.InteropServices.DispIdAttribute(13)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        short StoreVersionToDB([System.Runtime.InteropServices.InAttribute()] int StaDate, [System.Runtime.InteropServices.InAttribute()] int EndDate);
    }
    
    /// <summary>
    /// GetAllFld sits at DispId 1 and the store methods at 43 to 46. The same four store methods
    /// sit at 54 to 57 on IDrsAtlKusuriPool, so a late-bound call by id must use the id of the
    /// interface it targets.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.GuidAttribute("4056678B-0031-4F67-917B-0F3F564C4010")]
    [System.Runtime.InteropServices.TypeLibTypeAttribute(((short)(4160)))]
    public interface IDrsAtlKusuri {
        
        /// <summary>
        /// The BSTR result becomes a managed string, and the native BSTR is freed by the marshaler.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string GetAllFld();
        
        /// <summary>
        /// The four store methods take no arguments, so anything they write has to come from state
        /// the server object already holds.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(43)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        short StoreFukusaToDB();
        
        [System.Runtime.InteropServices.DispIdAttribute(44)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        short StoreFullnameToDB();
        
        [System.Runtime.InteropServices.DispIdAttribute(45)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        short StoreKikakuToDB();
        
        [System.Runtime.InteropServices.DispIdAttribute(46)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        short StoreSeibunGrossToDB();
    }
    
    /// <summary>
    /// Unlike the other pools, ids start with ResetCondition and SetConditionYomi, which moves
    /// Select to 3 and Get to 4. StoreToDB takes only a mode, with no Logic object.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.GuidAttribute("0394424C-10A7-4054-BB73-D81F4042D619")]
    [System.Runtime.InteropServices.TypeLibTypeAttribute(((short)(4160)))]
    public interface IDrsAtlKusuriPool {
        
        [System.Runtime.InteropServices.DispIdAttribute(1)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void ResetCondition();
        
        /// <summary>
        /// Yomi is passed in as a BSTR, and a null string goes across as a null pointer.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(2)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void SetConditionYomi([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string Yomi);
        
        [System.Runtime.InteropServices.DispIdAttribute(3)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        short Select();
        
        [System.Runtime.InteropServices.DispIdAttribute(4)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        object Get([System.Runtime.InteropServices.InAttribute()] short ctr);
        
        /// <summary>
        /// This StoreToDB takes only the mode, so it cannot be called through code written against
        /// the two-argument StoreToDB of the other pools.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(5)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        short StoreToDB([System.Runtime.InteropServices.InAttribute()] short mode);
        
        [System.Runtime.InteropServices.DispIdAttribute(6)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void Zap();
        
        [System.Runtime.InteropServices.DispIdAttribute(7)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        int GetRecordNumInBuf();
        
        /// <summary>
        /// Each array is passed by reference with both In and Out. The marshaler hands each one to
        /// the server and afterwards writes the server's result back into the caller's variable,
        /// which may then refer to a different array. The declaration does not tie KeyFldsNum or
        /// num to the array lengths.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(8)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void SetCId3NcodeSeq([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref System.Array Id3, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref System.Array Ncode, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref System.Array Seq, [System.Runtime.InteropServices.InAttribute()] short KeyFldsNum, [System.Runtime.InteropServices.InAttribute()] short num);
        
        [System.Runtime.InteropServices.DispIdAttribute(9)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        short GetVersion(out int StartCvisit, out int EndCvisit);
        
        [System.Runtime.InteropServices.DispIdAttribute(10)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string GetTblName();
        
        [System.Runtime.InteropServices.DispIdAttribute(11)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        object Set();
        
        /// <summary>
        /// Find uses the key triple short Id3, int Ncode and short Seq. SetCId3NcodeSeqTandoku and
        /// the WithExpiredRec lookups take the same triple in the same order.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(12)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        short Find([System.Runtime.InteropServices.InAttribute()] short Id3, [System.Runtime.InteropServices.InAttribute()] int Ncode, [System.Runtime.InteropServices.InAttribute()] short Seq);
        
        /// <summary>
        /// Scalar counterpart of SetCId3NcodeSeq: it takes one Id3, Ncode and Seq by value instead
        /// of arrays, plus KeyFldsNum, and returns a short.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(13)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        short SetCId3NcodeSeqTandoku([System.Runtime.InteropServices.InAttribute()] short Id3, [System.Runtime.InteropServices.InAttribute()] int Ncode, [System.Runtime.InteropServices.InAttribute()] short Seq, [System.Runtime.InteropServices.InAttribute()] short KeyFldsNum);
        
        [System.Runtime.InteropServices.DispIdAttribute(14)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string GetVerChar();
        
        /// <summary>
        /// Close is declared before Open, which fixes their vtable slots but says nothing about the
        /// order in which they must be called.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(15)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        short Close([System.Runtime.InteropServices.InAttribute()] short Flash);
        
        [System.Runtime.InteropServices.DispIdAttribute(16)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        short Open([System.Runtime.InteropServices.InAttribute()] short OpenFlag);
        
        [System.Runtime.InteropServices.DispIdAttribute(17)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string GetNdxName([System.Runtime.InteropServices.InAttribute()] short nIndex);
        
        /// <summary>
        /// GetFldLen and GetFldType both take the field name as a BSTR. One returns a short and the
        /// other a string.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(18)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        short GetFldLen([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string FldName);
        
        [System.Runtime.InteropServices.DispIdAttribute(19)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string GetFldType([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string FldName);
        
        /// <summary>
        /// Unlike the other three pools, StoreVersionToDB returns void here, so a failure can
        /// surface only as a COMException.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(20)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void StoreVersionToDB([System.Runtime.InteropServices.InAttribute()] int StaDate, [System.Runtime.InteropServices.InAttribute()] int EndDate);
        
        /// <summary>
        /// pos is a short, like Get's ctr.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(21)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        short RemoveByPos([System.Runtime.InteropServices.InAttribute()] short pos);
        
        /// <summary>
        /// GetCvisit returns an int and SetCvisit takes an int, the same type as GetVersion's out
        /// values.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(22)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        int GetCvisit();
        
        [System.Runtime.InteropServices.DispIdAttribute(23)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        short SetCvisit([System.Runtime.InteropServices.InAttribute()] int cvisit);
        
        [System.Runtime.InteropServices.DispIdAttribute(24)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        short GetKuKigenVer();
        
        /// <summary>
        /// DispIds jump from 24 to 54 here, and later from 57 to 74 and from 79 to 82. Late-bound
        /// calls must use these exact ids, while early-bound calls depend only on declaration
        /// order.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(54)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        short StoreFukusaToDB();
        
        [System.Runtime.InteropServices.DispIdAttribute(55)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        short StoreFullnameToDB();
        
        [System.Runtime.InteropServices.DispIdAttribute(56)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        short StoreKikakuToDB();
        
        [System.Runtime.InteropServices.DispIdAttribute(57)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        short StoreSeibunGrossToDB();
        
        /// <summary>
        /// YJCODE carries no In attribute, but a by-value string is marshaled in only by default,
        /// so its direction matches the other parameters.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(74)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        short FindAndRegOBBENIARec([System.Runtime.InteropServices.InAttribute()] short Id3, [System.Runtime.InteropServices.InAttribute()] int Ncode, [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string YJCODE);
        
        [System.Runtime.InteropServices.DispIdAttribute(75)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        short DelAllGenRec();
        
        [System.Runtime.InteropServices.DispIdAttribute(76)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        short FindOBBENIARec([System.Runtime.InteropServices.InAttribute()] short Id3, [System.Runtime.InteropServices.InAttribute()] int Ncode, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string YJCODE);
        
        /// <summary>
        /// GetGenName and GetGenNameWORegKusuri take the same Id3 and Ncode pair and both return a
        /// BSTR. Only their DispIds and slots tell them apart.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(77)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string GetGenName([System.Runtime.InteropServices.InAttribute()] short Id3, [System.Runtime.InteropServices.InAttribute()] int Ncode);
        
        [System.Runtime.InteropServices.DispIdAttribute(78)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        short RegOBBENIARecAll();
        
        [System.Runtime.InteropServices.DispIdAttribute(79)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string GetGenNameWORegKusuri([System.Runtime.InteropServices.InAttribute()] short Id3, [System.Runtime.InteropServices.InAttribute()] int Ncode);
        
        /// <summary>
        /// UpdateOBBENIARec and UpdateOBBENIARec2 have identical signatures. They are distinguished
        /// only by DispId 82 versus 83 and by vtable position.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(82)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        short UpdateOBBENIARec([System.Runtime.InteropServices.InAttribute()] short Id3, [System.Runtime.InteropServices.InAttribute()] int Ncode, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string YJCODE);
        
        [System.Runtime.InteropServices.DispIdAttribute(83)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        short UpdateOBBENIARec2([System.Runtime.InteropServices.InAttribute()] short Id3, [System.Runtime.InteropServices.InAttribute()] int Ncode, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string YJCODE);
        
        /// <summary>
        /// These two take the full Id3, Ncode and Seq triple instead of a YJCODE string.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(84)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        short FindAndRegOBBENIARecWithExpiredRec([System.Runtime.InteropServices.InAttribute()] short Id3, [System.Runtime.InteropServices.InAttribute()] int Ncode, [System.Runtime.InteropServices.InAttribute()] short Seq);
        
        [System.Runtime.InteropServices.DispIdAttribute(85)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        short FindOBBENIARecWithExpiredRec([System.Runtime.InteropServices.InAttribute()] short Id3, [System.Runtime.InteropServices.InAttribute()] int Ncode, [System.Runtime.InteropServices.InAttribute()] short Seq);
        
        [System.Runtime.InteropServices.DispIdAttribute(87)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void ZapCache();
        
        /// <summary>
        /// These versions add an int orgCvisit to the triple, the same type as the cvisit values
        /// elsewhere in the interface.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(89)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        short FindAndRegOBBENIARecWithExpiredRec2([System.Runtime.InteropServices.InAttribute()] short Id3, [System.Runtime.InteropServices.InAttribute()] int Ncode, [System.Runtime.InteropServices.InAttribute()] short Seq, [System.Runtime.InteropServices.InAttribute()] int orgCvisit);
        
        [System.Runtime.InteropServices.DispIdAttribute(90)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        short FindOBBENIARecWithExpiredRec2([System.Runtime.InteropServices.InAttribute()] short Id3, [System.Runtime.InteropServices.InAttribute()] int Ncode, [System.Runtime.InteropServices.InAttribute()] short Seq, [System.Runtime.InteropServices.InAttribute()] int orgCvisit);
        
        /// <summary>
        /// Same parameter list as FindAndRegOBBENIARec at DispId 74, but reached through DispId 91
        /// and the last vtable slot.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(91)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        short FindAndRegOBBENIARecWORegKusuri([System.Runtime.InteropServices.InAttribute()] short Id3, [System.Runtime.InteropServices.InAttribute()] int Ncode, [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string YJCODE);
    }
}
