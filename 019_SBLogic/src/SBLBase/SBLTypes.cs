using System;
using System.Collections.Generic;

namespace SBLBase
{
    /// <summary>What a logic library tells the engine about itself.</summary>
    public interface ISBLogicBasicInfo
    {
        long STARTDATE();
        string NBTITLE();
        string DLLNAME();
    }

    /// <summary>A calculation logic as the engine calls it.</summary>
    public interface ISBLogicHP
    {
        /// <summary>The logic numbers the class handles.</summary>
        uint[] GetLogicsHP();
        /// <summary>Past data the engine loads for it: "logic,period,...".</summary>
        string[] ReadPast();
        /// <summary>Hands over the engine objects.</summary>
        void Init(object[] oVT);
        /// <summary>Calculation dates (yyyymmdd) the class applies to: STARTDATE up to ENDDATE.</summary>
        long STARTDATE();
        long ENDDATE();
        /// <summary>Phase the logic runs in (SBPHASE_).</summary>
        short SBPhase();
        /// <summary>Runs the logic on a row.</summary>
        void CalcHP(int AlgoHandle, int AlgoRec, int Algologic, int Algo_Hoken_if_buf);
    }

    /// <summary>
    /// A logic number with its group: a logic attached to a row in a group (group logic + action logic) is one
    /// number, LogicNum. Group 0 or 1 means no group; the number is the action logic itself.
    /// </summary>
    public class LogicPair
    {
        public uint GroupLC;
        public uint ActionLC;

        public LogicPair(uint group, uint action)
        {
            GroupLC = group <= 1 ? 1 : group;
            ActionLC = action;
        }

        /// <summary>Splits a logic number as the engine hands it over.</summary>
        public LogicPair(uint logicNum) : this(logicNum >> 16, logicNum & 0xffff) { }

        public uint LogicNum { get { return GetLogic(GroupLC, ActionLC); } }

        public static uint GetLogic(uint group, uint action)
        {
            return group <= 1 ? action : (group << 16) | action;
        }
    }

    /// <summary>Periods of the searches (ptKiteKbn of SBL_SEARCH_*).</summary>
    public enum SearchPeriod
    {
        YEAR_ONLY = 1,
        同一施設同一保険全体 = 2,
        同一施設同一保険中 = 5,
        TishikiZoufukuKanenZouKensaTokutei = 5,
        KoniKikansyokai = 6,
        今回データのみ = 6,
        Line = 8,
    }

    /// <summary>Whether a search crosses insurances or public expenses (0: no).</summary>
    public enum CrossOption { 検索しない = 0, 検索する = 1 }
    public enum HokenTekiyou { しない = 0, する = 1 }
    /// <summary>Number of billings a SANTEI_CK allows.</summary>
    public enum HOKEN_KIND { 算定罫線 = 1 }
    /// <summary>Short period codes: SI the claim, CO the visit.</summary>
    public enum LC { SI = 5, CO = 6 }
    public enum PTID { ZZ = 0 }

    /// <summary>Which psychotropic prescriptions KouseishinyakuTazaiTouyo looks at.</summary>
    public enum KouseishinOption { None = 0, ALL = 1, c_2_1 = 2, KouShikkan_Shika_Taisyou = 3, 店舗数カウント対象 = 4 }

    /// <summary>Logic numbers of the specimen tests (2018 and 2016 revisions).</summary>
    public static class H30_Logic
    {
        public const uint Hoken_1061 = 1061, Hoken_1062 = 1062, Hoken_1066 = 1066, Hoken_1075 = 1075, Hoken_1078 = 1078, Hoken_1660 = 1660;
    }
    public static class H28_Hoken_n1 { public const uint Hoken_14593 = 14593; }
    public static class H28_Sobyo1 { public const uint Hoken_16347 = 16347; }
    public static class H30_Sobyo1b { public const uint Hoken_18971 = 18971; }

    /// <summary>Qualification records of care service bonuses (their logic numbers).</summary>
    public class sbl621
    {
        public enum CID_COMPOSITE : uint
        {
            ID_JYOUHOU_NINTEI_KASAN_1 = 14701, ID_JYOUHOU_NINTEI_KASAN_2, ID_JYOUHOU_NINTEI_KASAN_3, ID_JYOUHOU_NINTEI_KASAN_4,
            ID_JYOUHOU_NINTEI_KASAN_5, ID_JYOUHOU_NINTEI_KASAN_6, ID_JYOUHOU_NINTEI_KASAN_7, ID_JYOUHOU_NINTEI_KASAN_8,
            ID_JYOUHOU_NINTEI_KASAN_9, ID_JYOUHOU_NINTEI_KASAN_10, ID_JYOUHOU_NINTEI_KASAN_11, ID_JYOUHOU_NINTEI_KASAN_12,
            ID_JYOUHOU_NINTEI_KASAN_13, ID_JYOUHOU_NINTEI_KASAN_14, ID_JYOUHOU_NINTEI_KASAN_15, ID_JYOUHOU_NINTEI_KASAN_16,
            ID_JYOUHOU_NINTEI_KASAN_17, ID_JYOUHOU_NINTEI_KASAN_18,
        }
    }

    /// <summary>Result records of care service bonuses (their logic numbers).</summary>
    public class sbl622
    {
        public enum CID_COMPOSITE : uint { ID_JYOUHOU_HYOUKA_RESULT_ADD = 14763 }
    }

    /// <summary>Layers of a row: LayKasan searches the row and the bonus rows under it.</summary>
    public enum laytype03 { LayKasan = 8 }

    /// <summary>Field numbers of the engine's records.</summary>
    public class LH07
    {
        public enum FI { sub_flag = 0x30 }
    }

    // Types the care-service logic names (aliases of its file); nothing of them is used.
    public class AtenaResult { }
    public class HokenJyogai { }
    public class NinteiKekka { }
    public class SBLServiceFieldsHP { }
    public class myYmdUtil { }

    // Static helper classes a few logics import (using static); their helpers live in SBLBaseHP.
    public static class SBLCommon { }
    public static class SBLCalc { }
    public static class SBLMastar { }
    public static class SBLKasan { }
    public static class SBLTokutei { }
}

namespace SBLBase.Extension
{
    /// <summary>Extensions of the engine types for the logic libraries (018 imports the namespace; none is used).</summary>
    public static class SBLExtension
    {
    }
}
