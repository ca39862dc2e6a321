/*
 * Exposes five COM classes to .NET so that managed code can create them with new and call their
 * members as ordinary methods. Each class carries a CLSID in its Guid attribute and is marked
 * creatable. Every member is declared extern with InternalCall, so the runtime forwards each call
 * to the COM object behind the instance, and the managed side keeps no state of its own. The three
 * version classes return other COM objects as IDispatch-typed object results from GetPool,
 * GetPrevPool, GetNextPool and related calls, and the caller must cast those results or late-bind
 * to them before calling into them. The two pool classes take short arguments such as ctr and pos,
 * carry strings as BSTRs, and exchange arrays as SAFEARRAYs in both directions.
 */
namespace CyteRio
{
    /// <summary>
    /// Creating an instance with new asks COM to build the object registered under this Guid, and
    /// the call throws a COMException if that class is not registered. ClassInterfaceType.None
    /// means no extra class interface is exposed, so the members are reached only through the two
    /// interfaces listed after the colon.
    /// </summary>
    [global::System.Runtime.InteropServices.ComImport()]
    [global::System.Runtime.InteropServices.ClassInterface(global::System.Runtime.InteropServices.ClassInterfaceType.None)]
    [global::System.Runtime.InteropServices.Guid("9D905DC7-FF0E-46B5-9515-E747D3D74482")]
    [global::System.Runtime.InteropServices.TypeLibType(global::System.Runtime.InteropServices.TypeLibTypeFlags.FCanCreate)]
    public class DrsAtlKusuriPoolClass : IDrsAtlKusuriPool, DrsAtlKusuriPool
    {
        
        /// <summary>
        /// Takes no arguments and returns void, so any effect stays inside the COM object. The only
        /// failure signal a caller can see is an exception raised from a failing HRESULT.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(1)]
        public virtual extern void ResetCondition();
        
        /// <summary>
        /// The InAttribute on a by-value string means the marshaler builds a fresh BSTR for the
        /// call and frees it afterward. The server therefore cannot hand a changed Yomi back
        /// through this parameter.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(2)]
        public virtual extern void SetConditionYomi([global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string Yomi);
        
        /// <summary>
        /// Returns a short. Get below also takes a short ctr, so any index a caller derives has to
        /// fit in -32768..32767 before it can be passed on.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(3)]
        public virtual extern short Select();
        
        /// <summary>
        /// The result arrives as an IDispatch pointer wrapped as object, and a null pointer comes
        /// back as null. A ctr of 40000 cannot be written without a cast, and an unchecked cast to
        /// short wraps it to -25536.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(4)]
        [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        public virtual extern object Get([global::System.Runtime.InteropServices.InAttribute()] short ctr);
        
        /// <summary>
        /// mode is a plain 16-bit input, and the short result is the COM retval. A failing HRESULT
        /// therefore surfaces as a COMException rather than as a particular returned short.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(5)]
        public virtual extern short StoreToDB([global::System.Runtime.InteropServices.InAttribute()] short mode);
        
        /// <summary>
        /// Zap and ZapCache (DispId 87) are separate members that both take and return nothing.
        /// Their signatures alone do not show which server state each affects.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(6)]
        public virtual extern void Zap();
        
        /// <summary>
        /// The value comes back as a 32-bit int, while Get and RemoveByPos take a short. Positions
        /// above short.MaxValue (32767) cannot be named through those parameters without wrapping.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(7)]
        public virtual extern int GetRecordNumInBuf();
        
        /// <summary>
        /// All three arrays travel as SAFEARRAYs in and out, and the marshaler may assign a new
        /// System.Array to each caller variable on return. Other references to the old array need
        /// not see the result. Because the arrays are passed by ref, each argument must be an
        /// assigned variable, while KeyFldsNum and num are plain 16-bit inputs.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(8)]
        public virtual extern void SetCId3NcodeSeq([global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.OutAttribute()] ref System.Array Id3, [global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.OutAttribute()] ref System.Array Ncode, [global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.OutAttribute()] ref System.Array Seq, [global::System.Runtime.InteropServices.InAttribute()] short KeyFldsNum, [global::System.Runtime.InteropServices.InAttribute()] short num);
        
        /// <summary>
        /// The server writes both out parameters, so callers can pass uninitialized int variables
        /// and should read StartCvisit and EndCvisit only after the call returns. The short result
        /// is separate from them.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(9)]
        public virtual extern short GetVersion(out int StartCvisit, out int EndCvisit);
        
        /// <summary>
        /// The marshaler turns the returned BSTR into a managed string and frees the BSTR, so the
        /// caller holds an ordinary string with no COM lifetime attached.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(10)]
        [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)]
        public virtual extern string GetTblName();
        
        /// <summary>
        /// Like Get, returns an IDispatch wrapper. Each wrapper holds a COM reference until
        /// Marshal.ReleaseComObject is called on it or the wrapper is collected, so fetching many
        /// objects in a loop keeps all those references alive until then.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(11)]
        [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        public virtual extern object Set();
        
        /// <summary>
        /// The key is three values of different widths: Id3 and Seq are short and Ncode is int. The
        /// same trio with the same widths recurs in SetCId3NcodeSeqTandoku and the WithExpiredRec
        /// members, so one set of variables passes unchanged to each.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(12)]
        public virtual extern short Find([global::System.Runtime.InteropServices.InAttribute()] short Id3, [global::System.Runtime.InteropServices.InAttribute()] int Ncode, [global::System.Runtime.InteropServices.InAttribute()] short Seq);
        
        /// <summary>
        /// Takes the same key fields as SetCId3NcodeSeq, but each one by value instead of in an
        /// array. Nothing is written back to the caller, and there is no num argument; KeyFldsNum
        /// stays as the fourth parameter.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(13)]
        public virtual extern short SetCId3NcodeSeqTandoku([global::System.Runtime.InteropServices.InAttribute()] short Id3, [global::System.Runtime.InteropServices.InAttribute()] int Ncode, [global::System.Runtime.InteropServices.InAttribute()] short Seq, [global::System.Runtime.InteropServices.InAttribute()] short KeyFldsNum);
        
        /// <summary>
        /// GetVersion returns two ints through out parameters, and this member returns a string.
        /// They are independent calls to the server, and nothing on the managed side keeps their
        /// results in step.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(14)]
        [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)]
        public virtual extern string GetVerChar();
        
        /// <summary>
        /// Flash is a 16-bit input. Close and Open (DispId 16) both return a short as the COM
        /// retval, so an HRESULT failure arrives as an exception and any other outcome only through
        /// the returned value.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(15)]
        public virtual extern short Close([global::System.Runtime.InteropServices.InAttribute()] short Flash);
        
        /// <summary>
        /// OpenFlag is passed by value with no managed check, so any short value reaches the server
        /// unchanged.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(16)]
        public virtual extern short Open([global::System.Runtime.InteropServices.InAttribute()] short OpenFlag);
        
        /// <summary>
        /// nIndex is a short, and the name returns as a managed string converted from a BSTR. The
        /// wrapper does no range check, so the server alone decides what an out-of-range index
        /// yields.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(17)]
        [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)]
        public virtual extern string GetNdxName([global::System.Runtime.InteropServices.InAttribute()] short nIndex);
        
        /// <summary>
        /// FldName goes in as a BSTR, and the length comes back as a short, which caps the value
        /// the server can report at 32767.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(18)]
        public virtual extern short GetFldLen([global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string FldName);
        
        /// <summary>
        /// Takes the same BSTR field name as GetFldLen but returns a string rather than a number.
        /// The two calls look the field up independently by name.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(19)]
        [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)]
        public virtual extern string GetFldType([global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string FldName);
        
        /// <summary>
        /// StaDate and EndDate go in as 32-bit ints, and nothing is returned. The same-named member
        /// on DrsAtlLogicPoolClass (DispId 13) returns a short, so calls written against one class
        /// need changes to compile against the other.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(20)]
        public virtual extern void StoreVersionToDB([global::System.Runtime.InteropServices.InAttribute()] int StaDate, [global::System.Runtime.InteropServices.InAttribute()] int EndDate);
        
        /// <summary>
        /// pos is a short, so an int from GetRecordNumInBuf must be narrowed first. (short)40000
        /// gives -25536 in unchecked code and throws OverflowException in a checked context.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(21)]
        public virtual extern short RemoveByPos([global::System.Runtime.InteropServices.InAttribute()] short pos);
        
        /// <summary>
        /// Returns a 32-bit int, the same width as the cvisit argument of SetCvisit and of GetPool
        /// on the version classes, so the value fits those parameters without conversion.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(22)]
        public virtual extern int GetCvisit();
        
        /// <summary>
        /// cvisit is a 32-bit int passed by value. The wrapper keeps no copy of what it sent, so
        /// reading it back needs GetCvisit.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(23)]
        public virtual extern short SetCvisit([global::System.Runtime.InteropServices.InAttribute()] int cvisit);
        
        /// <summary>
        /// Takes no arguments and returns a short that comes entirely from the server.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(24)]
        public virtual extern short GetKuKigenVer();
        
        /// <summary>
        /// DispIds jump from 24 to 54 here. A DispId is how IDispatch late-bound callers find a
        /// member, so each number must match the server's type information for that name and cannot
        /// be renumbered on the managed side alone.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(54)]
        public virtual extern short StoreFukusaToDB();
        
        /// <summary>
        /// One of four parameterless members (DispIds 54 to 57) that each return a short. They take
        /// no data from the caller, so any input they use must already be held by the COM object.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(55)]
        public virtual extern short StoreFullnameToDB();
        
        /// <summary>
        /// Has the same shape as the other parameterless Store members: no arguments, a short
        /// result, and no mode parameter like the one StoreToDB takes.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(56)]
        public virtual extern short StoreKikakuToDB();
        
        /// <summary>
        /// The last of the four parameterless Store members. Like the others, its short result is
        /// the COM retval and not the HRESULT.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(57)]
        public virtual extern short StoreSeibunGrossToDB();
        
        /// <summary>
        /// Compared with FindOBBENIARec (DispId 76), the only difference is the missing InAttribute
        /// on YJCODE. Default marshaling for a by-value string is already In, so both pass it the
        /// same way.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(74)]
        public virtual extern short FindAndRegOBBENIARec([global::System.Runtime.InteropServices.InAttribute()] short Id3, [global::System.Runtime.InteropServices.InAttribute()] int Ncode, [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string YJCODE);
        
        /// <summary>
        /// No key or filter is passed, so the caller cannot narrow what the call covers. The short
        /// result is the only managed feedback apart from exceptions.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(75)]
        public virtual extern short DelAllGenRec();
        
        /// <summary>
        /// Takes the same three arguments as FindAndRegOBBENIARec: Id3 as short, Ncode as int, and
        /// YJCODE as an in-only BSTR.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(76)]
        public virtual extern short FindOBBENIARec([global::System.Runtime.InteropServices.InAttribute()] short Id3, [global::System.Runtime.InteropServices.InAttribute()] int Ncode, [global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string YJCODE);
        
        /// <summary>
        /// Id3 and Ncode form the key, and the result is a managed string built from the returned
        /// BSTR.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(77)]
        [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)]
        public virtual extern string GetGenName([global::System.Runtime.InteropServices.InAttribute()] short Id3, [global::System.Runtime.InteropServices.InAttribute()] int Ncode);
        
        /// <summary>
        /// Parameterless like the four Store members above, so anything it processes must already
        /// be known to the COM object.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(78)]
        public virtual extern short RegOBBENIARecAll();
        
        /// <summary>
        /// Has exactly the same signature as GetGenName (DispId 77), so switching between them
        /// needs no change to arguments or result handling.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(79)]
        [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)]
        public virtual extern string GetGenNameWORegKusuri([global::System.Runtime.InteropServices.InAttribute()] short Id3, [global::System.Runtime.InteropServices.InAttribute()] int Ncode);
        
        /// <summary>
        /// UpdateOBBENIARec and UpdateOBBENIARec2 (DispId 83) have identical signatures, so the
        /// compiler cannot catch a call to the wrong one; only the name tells them apart.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(82)]
        public virtual extern short UpdateOBBENIARec([global::System.Runtime.InteropServices.InAttribute()] short Id3, [global::System.Runtime.InteropServices.InAttribute()] int Ncode, [global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string YJCODE);
        
        /// <summary>
        /// Shares the exact parameter list of UpdateOBBENIARec, with YJCODE as an in-only BSTR and
        /// a short result.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(83)]
        public virtual extern short UpdateOBBENIARec2([global::System.Runtime.InteropServices.InAttribute()] short Id3, [global::System.Runtime.InteropServices.InAttribute()] int Ncode, [global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string YJCODE);
        
        /// <summary>
        /// Keys on Id3, Ncode and Seq, the same trio as Find, rather than the Id3, Ncode and YJCODE
        /// set used by FindAndRegOBBENIARec.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(84)]
        public virtual extern short FindAndRegOBBENIARecWithExpiredRec([global::System.Runtime.InteropServices.InAttribute()] short Id3, [global::System.Runtime.InteropServices.InAttribute()] int Ncode, [global::System.Runtime.InteropServices.InAttribute()] short Seq);
        
        /// <summary>
        /// Takes the same Id3, Ncode and Seq values as FindAndRegOBBENIARecWithExpiredRec and
        /// returns a short in the same way.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(85)]
        public virtual extern short FindOBBENIARecWithExpiredRec([global::System.Runtime.InteropServices.InAttribute()] short Id3, [global::System.Runtime.InteropServices.InAttribute()] int Ncode, [global::System.Runtime.InteropServices.InAttribute()] short Seq);
        
        /// <summary>
        /// Like Zap, takes no parameters and returns nothing, so the managed side learns nothing
        /// back except through an exception from a failing HRESULT.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(87)]
        public virtual extern void ZapCache();
        
        /// <summary>
        /// Adds orgCvisit, a 32-bit int of the same width as GetCvisit's result, to the Id3, Ncode
        /// and Seq key of FindAndRegOBBENIARecWithExpiredRec.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(89)]
        public virtual extern short FindAndRegOBBENIARecWithExpiredRec2([global::System.Runtime.InteropServices.InAttribute()] short Id3, [global::System.Runtime.InteropServices.InAttribute()] int Ncode, [global::System.Runtime.InteropServices.InAttribute()] short Seq, [global::System.Runtime.InteropServices.InAttribute()] int orgCvisit);
        
        /// <summary>
        /// This method pairs with FindAndRegOBBENIARecWithExpiredRec2 and uses the same extra
        /// orgCvisit argument.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(90)]
        public virtual extern short FindOBBENIARecWithExpiredRec2([global::System.Runtime.InteropServices.InAttribute()] short Id3, [global::System.Runtime.InteropServices.InAttribute()] int Ncode, [global::System.Runtime.InteropServices.InAttribute()] short Seq, [global::System.Runtime.InteropServices.InAttribute()] int orgCvisit);
        
        /// <summary>
        /// As with FindAndRegOBBENIARec, YJCODE is a by-value BStr and is not copied back.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(91)]
        public virtual extern short FindAndRegOBBENIARecWORegKusuri([global::System.Runtime.InteropServices.InAttribute()] short Id3, [global::System.Runtime.InteropServices.InAttribute()] int Ncode, [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string YJCODE);
    }
    
    /// <summary>
    /// A separate COM class with its own CLSID. Its Select, Get, Zap and other names match
    /// DrsAtlKusuriPoolClass, but the DispIds differ (Select is 1 here and 3 there), so late-bound
    /// code must look members up by name on each object.
    /// </summary>
    [global::System.Runtime.InteropServices.ComImport()]
    [global::System.Runtime.InteropServices.Guid("BDBC16E6-02F1-4AF5-B88B-DA47A2E17FF9")]
    [global::System.Runtime.InteropServices.TypeLibType(global::System.Runtime.InteropServices.TypeLibTypeFlags.FCanCreate)]
    [global::System.Runtime.InteropServices.ClassInterface(global::System.Runtime.InteropServices.ClassInterfaceType.None)]
    public class DrsAtlLogicPoolClass : IDrsAtlLogicPool, DrsAtlLogicPool
    {
        
        /// <summary>
        /// Returns a short, the same width as Get's ctr, so the value can be passed to Get without
        /// narrowing.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(1)]
        public virtual extern short Select();
        
        /// <summary>
        /// ctr is a 16-bit input, and the result is an IDispatch wrapper that the caller must cast
        /// or late-bind. It holds a COM reference until it is released or collected.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(2)]
        [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        public virtual extern object Get([global::System.Runtime.InteropServices.InAttribute()] short ctr);
        
        /// <summary>
        /// Unlike StoreToDB on DrsAtlKusuriPoolClass, which takes only mode, this one also takes
        /// Logic as IDispatch. A COM wrapper passes its underlying interface, while a plain managed
        /// object is exposed through a COM-callable wrapper.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(3)]
        public virtual extern short StoreToDB([global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.IDispatch)] object Logic, [global::System.Runtime.InteropServices.InAttribute()] short mode);
        
        /// <summary>
        /// The server writes both out ints, so callers read StartCvisit and EndCvisit only after
        /// the call returns.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(4)]
        public virtual extern short GetVersion(out int StartCvisit, out int EndCvisit);
        
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(5)]
        public virtual extern void Zap();
        
        /// <summary>
        /// Returns an int while Get takes a short ctr, so positions above 32767 cannot be reached
        /// through Get.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(6)]
        public virtual extern int GetRecordNumInBuf();
        
        /// <summary>
        /// pTabane travels by ref as a SAFEARRAY in both directions, and nMax is a separate 16-bit
        /// input. The wrapper does not relate nMax to the array's length; any such relation is
        /// applied by the server.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(7)]
        public virtual extern short GetTabaneFromKobetu([global::System.Runtime.InteropServices.InAttribute()] int kobetu, [global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.OutAttribute()] ref System.Array pTabane, [global::System.Runtime.InteropServices.InAttribute()] short nMax);
        
        /// <summary>
        /// Mirrors GetTabaneFromKobetu: the int input is Tabane and the array returned by ref is
        /// pKobetu, with the same SAFEARRAY marshaling and short nMax.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(8)]
        public virtual extern short GetKobetuFromTabane([global::System.Runtime.InteropServices.InAttribute()] int Tabane, [global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.OutAttribute()] ref System.Array pKobetu, [global::System.Runtime.InteropServices.InAttribute()] short nMax);
        
        /// <summary>
        /// The returned BSTR is converted to a managed string and freed by the marshaler.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(9)]
        [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)]
        public virtual extern string GetTblName();
        
        /// <summary>
        /// Returns an IDispatch-wrapped object in the same way as Get, with the same lifetime rule
        /// for the COM reference it holds.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(10)]
        [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        public virtual extern object Set();
        
        /// <summary>
        /// Returns a string independently of GetVersion's two out ints; nothing keeps the two
        /// results in step.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(11)]
        [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)]
        public virtual extern string GetVerChar();
        
        /// <summary>
        /// nIndex is a short, and the wrapper does no range check before the server receives it.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(12)]
        [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)]
        public virtual extern string GetNdxName([global::System.Runtime.InteropServices.InAttribute()] short nIndex);
        
        /// <summary>
        /// Returns a short here, whereas the same-named member on DrsAtlKusuriPoolClass returns
        /// void.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(13)]
        public virtual extern short StoreVersionToDB([global::System.Runtime.InteropServices.InAttribute()] int StaDate, [global::System.Runtime.InteropServices.InAttribute()] int EndDate);
        
        /// <summary>
        /// Takes the same kobetu input as GetTabaneFromKobetu plus a short pos, and returns a
        /// single int instead of writing an array.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(14)]
        public virtual extern int GetTabaneFromKobetuSingle([global::System.Runtime.InteropServices.InAttribute()] int kobetu, [global::System.Runtime.InteropServices.InAttribute()] short pos);
        
        /// <summary>
        /// Mirrors GetTabaneFromKobetuSingle, taking Tabane and a short pos and returning one int.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(15)]
        public virtual extern int GetKobetuFromTabaneSingle([global::System.Runtime.InteropServices.InAttribute()] int Tabane, [global::System.Runtime.InteropServices.InAttribute()] short pos);
        
        /// <summary>
        /// Takes an int kobetu and returns a short, so the largest value it can report is 32767.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(16)]
        public virtual extern short GetTabaneFromKobetuNum([global::System.Runtime.InteropServices.InAttribute()] int kobetu);
        
        /// <summary>
        /// Mirrors GetTabaneFromKobetuNum, taking an int Tabane and returning a short.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(17)]
        public virtual extern short GetKobetuFromTabaneNum([global::System.Runtime.InteropServices.InAttribute()] int Tabane);
        
        /// <summary>
        /// lptr is a 32-bit int passed by value with no conversion, so the server receives exactly
        /// the 32 bits supplied.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(20)]
        public virtual extern void SetInnerClass([global::System.Runtime.InteropServices.InAttribute()] int lptr);
        
        /// <summary>
        /// Has the same name as DrsAtlKusuriPoolClass.ZapCache but DispId 21 instead of 87, so
        /// late-bound callers must look it up by name.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(21)]
        public virtual extern void ZapCache();
    }
    
    /// <summary>
    /// Creatable under its own CLSID. Its methods return further COM objects as IDispatch wrappers
    /// rather than as managed types.
    /// </summary>
    [global::System.Runtime.InteropServices.ComImport()]
    [global::System.Runtime.InteropServices.TypeLibType(global::System.Runtime.InteropServices.TypeLibTypeFlags.FCanCreate)]
    [global::System.Runtime.InteropServices.Guid("8F3420AD-1DBA-4DB2-B47D-14549FEA8449")]
    [global::System.Runtime.InteropServices.ClassInterface(global::System.Runtime.InteropServices.ClassInterfaceType.None)]
    public class DrsAtlMasVerAppendLogicClass : IDrsAtlMasVerAppendLogic, DrsAtlMasVerAppendLogic
    {
        
        /// <summary>
        /// Releases nothing on the managed side. The wrapper's own COM reference is dropped only by
        /// Marshal.ReleaseComObject or garbage collection, independently of this call.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(1)]
        public virtual extern void DeleteObject();
        
        /// <summary>
        /// cvisit has the same 32-bit width as GetCvisit's result, and the result comes back as an
        /// IDispatch wrapper typed as object.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(2)]
        [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        public virtual extern object GetPool([global::System.Runtime.InteropServices.InAttribute()] int cvisit);
        
        /// <summary>
        /// POOL goes in as IDispatch. A wrapper from an earlier COM call passes its underlying
        /// interface, while a plain managed object is exposed through a COM-callable wrapper.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(3)]
        [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        public virtual extern object GetPrevPool([global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.IDispatch)] object POOL);
        
        /// <summary>
        /// Uses the same marshaling as GetPrevPool. Each call returns a new wrapper holding a COM
        /// reference, so walking forward repeatedly accumulates references until they are released
        /// or collected.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(4)]
        [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        public virtual extern object GetNextPool([global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.IDispatch)] object POOL);
        
        /// <summary>
        /// Tablename goes in as an in-only BSTR, and the result returns as an IDispatch wrapper.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(5)]
        [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        public virtual extern object GetPoolWithTblName([global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string Tablename);
        
        /// <summary>
        /// Both table names go in as separate in-only BSTRs, and the result returns as an
        /// IDispatch-wrapped object.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(6)]
        [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        public virtual extern object MakeNewTableByCopy([global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string SrcTableName, [global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string DstTableName);
        
        /// <summary>
        /// Returns sbyte rather than bool, so the marshaler does no boolean conversion and callers
        /// compare the result as a number.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(7)]
        public virtual extern sbyte IfTableExist([global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string Tablename);
    }
    
    /// <summary>
    /// Has four members only, with GetPool at DispId 1 rather than 2. It lacks DeleteObject,
    /// GetPoolWithTblName, MakeNewTableByCopy and IfTableExist.
    /// </summary>
    [global::System.Runtime.InteropServices.ComImport()]
    [global::System.Runtime.InteropServices.Guid("52D1269A-33BE-42CA-8835-DF7471A4FB34")]
    [global::System.Runtime.InteropServices.TypeLibType(global::System.Runtime.InteropServices.TypeLibTypeFlags.FCanCreate)]
    [global::System.Runtime.InteropServices.ClassInterface(global::System.Runtime.InteropServices.ClassInterfaceType.None)]
    public class DrsAtlMasVerClass : IDrsAtlMasVer, DrsAtlMasVer
    {
        
        /// <summary>
        /// cvisit is a 32-bit int, and the result is an IDispatch wrapper that the caller must cast
        /// or late-bind.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(1)]
        [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        public virtual extern object GetPool([global::System.Runtime.InteropServices.InAttribute()] int cvisit);
        
        /// <summary>
        /// POOL goes in as IDispatch and the result comes back the same way, each call producing a
        /// new wrapper.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(2)]
        [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        public virtual extern object GetPrevPool([global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.IDispatch)] object POOL);
        
        /// <summary>
        /// Uses the same marshaling as GetPrevPool: an IDispatch argument in and a new IDispatch
        /// wrapper out.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(3)]
        [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        public virtual extern object GetNextPool([global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.IDispatch)] object POOL);
        
        /// <summary>
        /// Tablename is an in-only BSTR passed by value, so any change the server makes to the
        /// string it receives never reaches the caller's variable; only the short comes back.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(4)]
        public virtual extern short GetTblName([global::System.Runtime.InteropServices.InAttribute()] int cvisit, [global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string Tablename);
    }
    
    /// <summary>
    /// Has the same member list and DispIds 1 to 7 as DrsAtlMasVerAppendLogicClass under a
    /// different CLSID, so calls against one class type compile against the other by switching the
    /// type.
    /// </summary>
    [global::System.Runtime.InteropServices.ComImport()]
    [global::System.Runtime.InteropServices.ClassInterface(global::System.Runtime.InteropServices.ClassInterfaceType.None)]
    [global::System.Runtime.InteropServices.TypeLibType(global::System.Runtime.InteropServices.TypeLibTypeFlags.FCanCreate)]
    [global::System.Runtime.InteropServices.Guid("1DA6B0B2-12A3-4A14-B3C4-35822B615F55")]
    public class DrsAtlMasVerGovMasterClass : IDrsAtlMasVerGovMaster, DrsAtlMasVerGovMaster
    {
        
        /// <summary>
        /// Dropping the managed wrapper's COM reference still needs Marshal.ReleaseComObject or
        /// collection of the wrapper; this call does not do it.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(1)]
        public virtual extern void DeleteObject();
        
        /// <summary>
        /// cvisit is a 32-bit int, and the result is an IDispatch-wrapped object.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(2)]
        [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        public virtual extern object GetPool([global::System.Runtime.InteropServices.InAttribute()] int cvisit);
        
        /// <summary>
        /// POOL is marshaled as IDispatch, and the result comes back as a new wrapper.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(3)]
        [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        public virtual extern object GetPrevPool([global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.IDispatch)] object POOL);
        
        /// <summary>
        /// Uses the same IDispatch marshaling in both directions as GetPrevPool.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(4)]
        [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        public virtual extern object GetNextPool([global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.IDispatch)] object POOL);
        
        /// <summary>
        /// Tablename is an in-only BSTR, and the object result is an IDispatch wrapper.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(5)]
        [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        public virtual extern object GetPoolWithTblName([global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string Tablename);
        
        /// <summary>
        /// Takes two in-only BSTR names and returns an IDispatch-wrapped object.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(6)]
        [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        public virtual extern object MakeNewTableByCopy([global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string SrcTableName, [global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string DstTableName);
        
        /// <summary>
        /// Returns an sbyte compared as a number, with no boolean conversion by the marshaler.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(7)]
        public virtual extern sbyte IfTableExist([global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string Tablename);
    }
}
