/*
 * Gives each coclass an empty interface that inherits its primary interface, so a creatable
 * wrapper class can list both. It also declares primary interfaces as plain member lists, each
 * member pinned to a DispId. Finally it declares the database control's event source: an empty
 * hidden dispinterface, an event interface bound to it through ComEventInterface, and the
 * provider's teardown, which unadvises each sink before releasing the connection point.
 */
using System;
using System.Runtime.InteropServices;

namespace CyteRio
{
    // The coclass interfaces: each coclass XClass implements X, which carries its primary interface.
    public interface CDrsOleAppendLogicPool : IDrsOleAppendLogicPool { }
    public interface CDrsOleGetup : IDrsOleGetup { }
    public interface CDrsOleGovMasterPool : IDrsOleGovMasterPool { }
    public interface CDrsOleKaigoscPool : IDrsOleKaigoscPool { }
    public interface CDrsOleKusExyaPool : ITorvilioOleKusExyaPool { }
    public interface CDrsOleKusuri : ITorvilioOleKusuri { }
    public interface CDrsOleKusuriPool : ITorvilioOleKusuriPool { }
    public interface CDrsOleLogicPool : IDrsOleLogicPool { }
    public interface CDrsOleMasVerAppendLogic : IDrsOleMasVerAppendLogic { }
    public interface CDrsOleMasVerSBCommentExp : ITorvilioOleMasVerSBCommentExp { }
    public interface CDrsOleMasVerSBCommentLgc : ITorvilioOleMasVerSBCommentLgc { }
    public interface CDrsOleRdnMasterPool : ITorvilioOleRdnMasterPool { }
    public interface CDrsOleSBCommentExpPool : ITorvilioOleSBCommentExpPool { }
    public interface CDrsOleSBCommentLgcPool : IDrsOleSBCommentLgcPool { }
    public interface CDrsOleSBCommentPool : IDrsOleSBCommentPool { }
    public interface DrsAtlAppendLogicPool : IDrsAtlAppendLogicPool { }
    public interface DrsAtlDBMain : IDrsAtlDBMain { }
    public interface DrsAtlGetup : IDrsAtlGetup { }
    public interface DrsAtlGovMasterPool : IDrsAtlGovMasterPool { }
    public interface DrsAtlKSSetPool : IDrsAtlKSSetPool { }
    public interface DrsAtlKaigoscPool : IDrsAtlKaigoscPool { }
    public interface DrsAtlKusExPool : IDrsAtlKusExPool { }
    public interface DrsAtlKusExyaPool : IDrsAtlKusExyaPool { }
    public interface DrsAtlKusuri : IDrsAtlKusuri { }
    public interface DrsAtlKusuriPool : IDrsAtlKusuriPool { }
    public interface DrsAtlLogicPool : IDrsAtlLogicPool { }
    public interface DrsAtlMasVer : IDrsAtlMasVer { }
    public interface DrsAtlMasVerAppendLogic : IDrsAtlMasVerAppendLogic { }
    public interface DrsAtlMasVerGovMaster : IDrsAtlMasVerGovMaster { }
    /// <summary>
    /// The base here is an ITorvilio interface, not an IDrs one, and the wrapper class lists the
    /// same pair, as DrsAtlMasVerSBCommentExpClass does with ITorvilioAtlMasVerSBCommentExp.
    /// </summary>
    public interface DrsAtlMasVerSBCommentExp : ITorvilioAtlMasVerSBCommentExp { }
    public interface DrsAtlMasVerSBCommentLgc : ITorvilioAtlMasVerSBCommentLgc { }
    public interface DrsAtlMasVerSetmenu : ITorvilioAtlMasVerSetmenu { }
    public interface DrsAtlRdnMasterPool : ITorvilioAtlRdnMasterPool { }
    public interface DrsAtlSBCommentExpPool : ITorvilioAtlSBCommentExpPool { }
    public interface DrsAtlSBCommentLgcPool : ITorvilioAtlSBCommentLgcPool { }
    public interface DrsAtlSBCommentPool : IDrsAtlSBCommentPool { }
    public interface DrsAtlSetmenuPool : IDrsAtlSetmenuPool { }
    /// <summary>
    /// The only coclass interface with two bases, the control's dispatch interface and its event
    /// interface, so one reference carries both the calls and the event hookup.
    /// </summary>
    public interface DrsOleDbMain : _DDrsOleDbMain, _DDrsOleDbMainEvents_Event { }
    public interface DrsOleKSSetPool : IDrsOleKSSetPool { }
    public interface DrsOleMasVerKSSet : IDrsOleMasVerKSSet { }
    public interface DrsOleMasVerSetmenu : ITorvilioOleMasVerSetmenu { }
    public interface DrsOleSetmenuPool : IDrsOleSetmenuPool { }

    // Primary interfaces the type library's copy lacks, rebuilt from the members of their coclass.
    public interface IDrsOleAppendLogicPool
    {
        /// <summary>
        /// Ids start at 3, and this pool has no Select, Get, Zap or Set, unlike the GovMaster and
        /// Kaigosc pools below, so a caller binding by id must use these numbers and not another
        /// pool's.
        /// </summary>
        [DispId(3)] short StoreToDB(short mode);
        /// <summary>
        /// Both values are ref, so the caller must initialise them before the call, whereas the Atl
        /// comment pool declares them out.
        /// </summary>
        [DispId(4)] short GetVersion(ref int StartCvisit, ref int EndCvisit);
        [DispId(5)] int GetRecordNumInBuf();
        [DispId(6)] string GetTblName();
        [DispId(7)] string GetVerChar();
        [DispId(8)] string GetNdxName(short nIndex);
        [DispId(9)] short StoreVersionToDB(int StaDate, int EndDate);
        [DispId(10)] int CountAppendLogics(short Id3, int Ncode, short Seq);
        /// <summary>
        /// CountAppendLogics, this method and the two variants below share the key Id3, Ncode, Seq;
        /// type and Logic come back through ref, and the variants add a cvisit input or a kikan
        /// output.
        /// </summary>
        [DispId(11)] int GetAppendLogics(short Id3, int Ncode, short Seq, ref short type, ref int Logic);
        [DispId(12)] short IsKikan();
        [DispId(13)] short AddAppendLogic(short Id3, int Ncode, short Seq, short type, int Logic, int kikan);
        [DispId(14)] int GetAppendLogicsWithCvisit(short Id3, int Ncode, short Seq, int cvisit, ref short type, ref int Logic);
        [DispId(15)] int GetAppendLogicsAndKikan(short Id3, int Ncode, short Seq, ref short type, ref int Logic, ref int kikan);
    }
    public interface IDrsOleGetup
    {
        [DispId(2)] string GetGetupDatName(short loc);
        [DispId(3)] string GetDatName(short loc);
        [DispId(4)] string GetDatDescription(short loc);
        [DispId(5)] string GetDatDateAndAuthor(short loc);
        [DispId(6)] string SrchGetupDatName(string lpDatName);
        [DispId(7)] short InitGetupInfo();
        [DispId(8)] short GetDatLocation(string lpDatName);
        [DispId(9)] string GetFullPathGetupDatName(short loc);
    }
    public interface IDrsOleGovMasterPool
    {
        /// <summary>
        /// Select returns object here, a short in the Kaigosc pool and an Array in the Atl comment
        /// pool, so callers cannot treat the three alike.
        /// </summary>
        [DispId(3)] object Select();
        [DispId(4)] object Get(short ctr);
        [DispId(5)] short StoreToDB(object Logic, short mode);
        [DispId(6)] short GetVersion(ref int StartCvisit, ref int EndCvisit);
        [DispId(7)] void Zap();
        [DispId(8)] int GetRecordNumInBuf();
        [DispId(9)] string GetTblName();
        [DispId(10)] object Set();
        [DispId(11)] string GetVerChar();
        [DispId(12)] string GetNdxName(short nIndex);
        [DispId(13)] short StoreVersionToDB(int StaDate, int EndDate);
        [DispId(14)] short SetCDencd(string Dencd);
        [DispId(15)] int GetCvisit();
        [DispId(16)] short SetCvisit(int cvisit);
        [DispId(17)] short GetLastUpdateDate();
    }
    public interface IDrsOleKSSetPool
    {
        /// <summary>
        /// The same three methods as IDrsAtlSetmenuPool, but at ids 3 to 5 instead of 1 to 3.
        /// </summary>
        [DispId(3)] string GetTblName();
        [DispId(4)] string GetNdxName(short nIndex);
        [DispId(5)] short StoreVersionToDB(int StaDate, int EndDate);
    }
    public interface IDrsOleKaigoscPool
    {
        [DispId(3)] short Select();
        [DispId(4)] object Get(short ctr);
        [DispId(5)] short StoreToDB(object Logic, short mode);
        [DispId(6)] short GetVersion(ref int StartCvisit, ref int EndCvisit);
        [DispId(7)] void Zap();
        [DispId(8)] int GetRecordNumInBuf();
        [DispId(9)] string GetTblName();
        [DispId(10)] object Set();
        [DispId(11)] string GetVerChar();
        [DispId(12)] string GetNdxName(short nIndex);
        [DispId(13)] short StoreVersionToDB(int StaDate, int EndDate);
        /// <summary>
        /// The quantity comes back as the double, while the status is written to pnResult, which,
        /// being ref, must be initialised first.
        /// </summary>
        [DispId(14)] double GetTanisuuFromServiceCode(string bstrServiceCode, int cvisit, ref short pnResult);
    }
    public interface IDrsAtlSBCommentPool
    {
        [DispId(1)] Array Select();
        [DispId(2)] object Get(short ctr);
        [DispId(3)] short StoreToDB(object Logic, short mode);
        [DispId(4)] short GetVersion(out int StartCvisit, out int EndCvisit);
        [DispId(5)] void Zap();
        [DispId(6)] int GetRecordNumInBuf();
        /// <summary>
        /// Ids skip 7 and 8 here and 14 and 15 further down; the gaps must stay, since late-bound
        /// calls dispatch by id, not by position.
        /// </summary>
        [DispId(9)] string GetTblName();
        [DispId(10)] object Set();
        [DispId(11)] string GetVerChar();
        [DispId(12)] string GetNdxName(short nIndex);
        [DispId(13)] short StoreVersionToDB(int StaDate, int EndDate);
        [DispId(16)] short SetCId3Ncode(short Id3, int Ncode);
        [DispId(17)] int GetCvisit();
        [DispId(18)] short SetCvisit(int cvisit);
        /// <summary>
        /// Logic is a uint here, while IDrsOleAppendLogicPool passes Logic as int and StoreToDB
        /// takes it as object.
        /// </summary>
        [DispId(19)] short SetCLogic(uint Logic);
    }
    public interface IDrsAtlSetmenuPool
    {
        [DispId(1)] string GetTblName();
        [DispId(2)] string GetNdxName(short nIndex);
        [DispId(3)] short StoreVersionToDB(int StaDate, int EndDate);
    }

    // The control's event source; no event is known (the sink helper declares none).
    [ComImport, Guid("AC0458A9-1CEA-101D-B871-EA224B33045E"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), TypeLibType(TypeLibTypeFlags.FHidden | TypeLibTypeFlags.FDispatchable)]
    public interface _DDrsOleDbMainEvents { }
    /// <summary>
    /// ComEventInterface binds the empty source interface to the provider class; with no events
    /// declared, nothing can be subscribed through _DDrsOleDbMainEvents_Event.
    /// </summary>
    [ComEventInterface(typeof(_DDrsOleDbMainEvents), typeof(_DDrsOleDbMainEvents_EventProvider))]
    public interface _DDrsOleDbMainEvents_Event { }

    internal sealed partial class _DDrsOleDbMainEvents_EventProvider
    {
        // Disconnects every sink still advised and lets the connection point go.
        public void Finalize()
        {
            // Returns at once when no connection point is held, so a second call after teardown
            // does nothing.
            if (m_ConnectionPoint == null) return;
            // Each sink is unadvised by the cookie it holds, and this has to come before the
            // release below, since Unadvise goes through the connection point; the sink list
            // itself is left as it is.
            foreach (_DDrsOleDbMainEvents_SinkHelper sink in m_aEventSinkHelpers) m_ConnectionPoint.Unadvise(sink.m_dwCookie);
            Marshal.ReleaseComObject(m_ConnectionPoint);
            // Clearing the field is what makes the early return above apply on a later call.
            m_ConnectionPoint = null;
        }
    }
}
