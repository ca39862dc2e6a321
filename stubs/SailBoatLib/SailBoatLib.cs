// Stand-in for the SB receipt engine's interop library (SailBoatLib). The logic libraries (019 SBLogic_HP202404,
// 018 SBAddCmt) reach the engine through these interfaces, which SBLBase.HokenDefined holds (SBLF, HC01, HC03,
// HC04, HC07, GB01). Only the members the logics call are here; SBEngine implements them over a claim's records.
using System;

namespace SailBoatLib
{
    /// <summary>Record field numbers for FI_GET_NUM_HOKEN / FI_SET_NUM_HOKEN / SET_NUM_HOKEN.</summary>
    public enum hokenLab
    {
        id_1 = 1,
        id_9 = 9,
        id_12 = 12,
        COUNT = 13,
        id_14 = 14,
        name = 0x10,
        sub_name = 0x19,
        upper_9 = 0x29,
        comment = 0x47,
    }

    /// <summary>The searches and inserts of the algorithm (logic) layer.</summary>
    public interface ISBLFunction
    {
        /// <summary>Number of records of the claim.</summary>
        int MI_SBL_GET_RANGE(int phAlgo);
        /// <summary>The result flags (HO_YUKOU, HO_MUKOU, HO_HYOUKA) a logic left on a record; 0 when none.</summary>
        int MI_SBL_GET_RONRI_KEKKA(int phAlgo, int loc, uint logic);
        /// <summary>Whether the patient has a disease with any of the flags on that visit.</summary>
        bool MI_SBL_HAS_DISEASE(int phAlgo, uint comeh, int flags);
        /// <summary>Whether the patient holds an insurance of that kind.</summary>
        bool MI_SBL_HAS_HOKENSHURUI(int phAlgo, int kind);
        /// <summary>Inserts the item (id3, ncode) under the order (oyaId3, oyaNcode) of rec's visit, creating the
        /// order when the visit has none; with id3 0 only the order. newLoc gets the new record; rec follows it.</summary>
        void MI_SBL_INSERT_NOREDO(int phAlgo, ref int rec, uint logic, ref int newLoc, int oyaId3, int oyaNcode, int id3, int ncode, int seq);
        /// <summary>Whether the record is billed (not invalid, not deleted).</summary>
        bool MI_SBL_IS_VALID(int phAlgo, int loc);
        /// <summary>Records carrying the logic in the period around loc; the count, the locations in locs.</summary>
        /// <summary>The row the engine follows for the running logic (it moves when rows are inserted before it).</summary>
        int MI_SBL_GET_REC(int phAlgo);
        void MI_SBL_SET_REC(int phAlgo, int loc);
        int MI_SBL_SEARCH_BY_LC(int phAlgo, int loc, uint logic, int ptKiteKbn, int hosyuKbn, int hks, int kouhiKbn, int sinKbn, int kikan, int sikibetuRange, int listCount, int fukagetu, int nisugetu, ref Array locs);
    }

    /// <summary>Claim information (dates, searches by absolute position).</summary>
    public interface IMCINF01
    {
        long MI_GET_KEISAN_DATE(int phAlgo, int loc);
        /// <summary>The first record from start up to end (exclusive) with group id3 and code ncode on the visit
        /// comeh, with id_4 id4 and child kind idKo (kind COME: a visit-level item); found gets the number of
        /// matches, the result is the first one or -1.</summary>
        int MI_cm_search_abs(int phAlgo, int start, int end, ref int found, int id3, int ncode, uint comeh, int id4, int kind, int idKo);
    }

    /// <summary>Point arithmetic.</summary>
    public interface IMCINF03
    {
        /// <summary>Points of the record's own items (its children included) times rate, each line rounded.</summary>
        double FI_cm_sum_shoteitenwrate(int phAlgo, int loc, double rate, double kasanCount);
    }

    /// <summary>Insurance handling.</summary>
    public interface IMCINF04
    {
        void MI_CHANGE_JIHI2(int phAlgo, int loc, short hoFlag, int totalLoc);
        void MI_CHECKANDMAKE_HOKEN_CHIGAI_MUSHI_2(int phAlgo, int loc, uint logic, short hoFlag, int range, int id3, int ncode, string name, double ten);
    }

    /// <summary>The claim's records: fields, names, inserts, logic results.</summary>
    public interface IMCINF07
    {
        int CurrentPhase { get; }
        int CurrentPhaseInDeferCall { get; }
        void DeferCall(int phAlgo, int logic, int deferredLogic, int phase);
        object FI_GET_NUM_HOKEN(int phAlgo, int loc, int field);
        uint FI_GET_NUM_HOKEN_STATUS(int phAlgo, int loc, uint field);
        void FI_GET_NUM_PERSON_HONAME_HOLOGIC(int phAlgo, int hokenIndex, ref Array logics);
        void FI_SET_NUM_HOKEN(int phAlgo, short hoFlag, int loc, int field, object value);
        void FI_SET_NUM_HOKEN_STATUS(int phAlgo, short hoFlag, int loc, int field, int value);
        string GetKUName(short id3, int ncode);
        string GetKU_NAME(int phAlgo, int loc);
        string GetKuKcode(short id3, int ncode, int seq);
        void InsertKo2(int phAlgo, ref int oya, ref int to, uint logic, int id3, int ncode, int seq = 0);
        void InsertOya(int phAlgo, ref int rec, ref int oyaLoc, uint logic, int id3, int ncode, int seq);
        int MI_GetLogicByLoc(int phAlgo, int loc, int index);
        int MI_GetLogicCt(int phAlgo, int loc);
        void MI_KASAN_AND_SETLOC_STR(int phAlgo, ref int rec, uint logic, int hoFlag, int hokenLoc, byte id3, uint ncode, int ten, ref int newLoc, string str);
        void MI_SETRONRIKEKKA(int phAlgo, int rec, short hoFlag, int loc, int logic, int result);
        void ReplaceItem2(int phAlgo, ref int loc, uint logic, short hoFlag, int id3, int ncode, int seq);
        void SetDate(int phAlgo, int loc, int year, int month, int day, int flag);
        short SetTanisuuFromServiceCode(int phAlgo, int loc);
        /// <summary>Master points of (id3, ncode) at a price position; def when the master has none there.</summary>
        double GetKuTen(short id3, int ncode, int loc, double def);
        /// <summary>Master billing code of (id3, ncode) at a price position (0 when none).</summary>
        int GetKuDencd(short id3, int ncode, int loc);
        /// <summary>Drug flags of (id3, ncode) (MA_YAKU, DOKUYAKU, ...) and its drug kind (NAIYAKU, ...).</summary>
        int GetKuKusuri(short id3, int ncode, out int kind);
        /// <summary>The master items carrying a logic.</summary>
        void MI_GET_MASTER_BY_LOGIC(uint logic, out short[] id3s, out int[] ncodes);
        /// <summary>An error (kind 1) or a warning (kind 0) for the operator.</summary>
        void MI_OUT_MESSAGE(int phAlgo, int kind, string msg);
        /// <summary>Asks the operator; the answer (0 no, nonzero yes or the chosen entry).</summary>
        int MI_CHECK_USER(int phAlgo, string msg);
    }

    /// <summary>Global settings of the engine.</summary>
    public interface IGBINF01
    {
        int GB_G_DPCDataMode { get; }
        int GB_HOKENDISKOUT_SWITCH { get; }
        int GB_JIHI_SHOUHIZEI_UCHI_SOTO { get; }
        int GB_PAPER_CODE { get; }
        void MI_set_GB_G_YakujoRoujinKenkou(int value);
        /// <summary>Scan mode (index 0: S -1, O 0, T 1) and start-up modes of the engine.</summary>
        int GET_NUM_hoken_mode(int index);
        int GET_NUM_ho_kidou_mode(int index);
    }
}
