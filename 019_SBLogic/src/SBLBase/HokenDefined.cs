using System;
using System.Collections.Generic;
using SailBoatLib;

namespace SBLBase
{
    /// <summary>
    /// Settings of the engine that steer the logics (site options). Each field starts at the value a new
    /// installation has; the host sets them before a calculation.
    /// </summary>
    public class SBLGlobalSettings
    {
        /// <summary>Prefix messages with "SBLogic:nnn:nn ".</summary>
        public bool SBL_NUM_MESSAGEBOX;
        /// <summary>Compute the consumption tax (logic 997).</summary>
        public bool SHOUHIZEI_KEISAN = true;
        /// <summary>Rounding of the consumption tax: 1 down, 2 half up, 3 up; 4-6 the same to 10 yen.</summary>
        public int SHOUHIZEI_HASUU = 1;
        public int CalculateWholeMonth;
        public int NOMSG_NANBYOUGAIRAI;
        public int SBL_CHECK_GAIRAIKANRIKASAN;
        public int SBL_CHUSYA_YAKUZAI_NOMATOME;
        public int SBL_CTSHINDAN_NO_HOKEN_CHECK;
        public int SBL_CYOUZAIKIHON_KANRI_HOKEN_CHECK;
        public int SBL_DOUJITSU_SHOUNI_JIKANGAI;
        public int SBL_GAZOSHINDAN_KANRIKASAN_SHOW;
        public int SBL_JINKOUJINZOU_MUKOU_GAIRAIKANRI;
        public int SBL_KENSA_BUNTEN_LATEPHASE;
        public int SBL_NOSHOW_TOKUTEI_WITHZAITAKU;
        public int SBL_NYUIN_GAIHAKU;
        public int SBL_REPLACE_KAISHIBI_TO_SENTAKUCOMMENT;
        public int SBL_SEISHIN_NYUIN_YEAR;
        public int SBL_SHOUNIKAKARI_AUTOINPUT;
        public int SBL_TOKKEISHINRYO_MAXTEN;
        public int SBL_YAKUZAI_TOTAL_MONTH;
        public int SBL_YAKUZAI_TOTAL_SAMEPARENT;
    }

    /// <summary>
    /// The engine's definitions the logics share: engine handles (set by Init), settings, group and code
    /// numbers of the master, ranges (R_), result flags (HO_), phases and revision dates. The logic bases derive
    /// from it, so the logics use these names bare as well as qualified.
    /// </summary>
    public abstract class HokenDefined
    {
        // ---- engine handles (SBLBaseHP.Init) and settings ----
        public static ISBLFunction SBLF { get; set; }
        public static IMCINF01 HC01 { get; set; }
        public static IMCINF03 HC03 { get; set; }
        public static IMCINF04 HC04 { get; set; }
        public static IMCINF07 HC07 { get; set; }
        public static IGBINF01 GB01 { get; set; }
        public static SBLGlobalSettings GS = new SBLGlobalSettings();
        /// <summary>Running under the receipt program 7 (Hoken7): the automatic inputs and warnings it wants.</summary>
        public static bool Hoken7Mode;
        /// <summary>Hospital (HALGO_BYOUIN) or clinic.</summary>
        public static int BYOUIN_OR_SHINRYOU = HALGO_SHINRYOU;
        public const int HALGO_BYOUIN = 1, HALGO_SHINRYOU = 2;
        /// <summary>Counting mode of the window calculation (1: count the insured's payments).</summary>
        public static int G_mado_keisan_ct;
        /// <summary>Visit numbers of a combined claim (the window of visits the claim covers).</summary>
        public static int sta_comeh = 0, end_comeh = int.MaxValue;

        /// <summary>TRUE and FALSE of the engine: a flag that reads as bool and as int (1 / 0).</summary>
        public struct HBool
        {
            private readonly bool v;
            public HBool(bool v) { this.v = v; }
            public static implicit operator bool(HBool b) { return b.v; }
            public static implicit operator int(HBool b) { return b.v ? 1 : 0; }
        }
        public static readonly HBool TRUE = new HBool(true), FALSE = new HBool(false);
        public const int NOT_EXIST = -1;
        public const int IDYES = 6, IDRETRY = 4;

        // ---- results of a logic on a row ----
        public const int HO_YUKOU = 1, HO_MUKOU = 2, HO_YUMU_MA = 3, HO_HYOUKA = 4;

        // ---- phases (run in ascending order) ----
        public const short SBPHASE_BEFORE10 = -10, SBPHASE_DEFAULT = 0, SBPHASE_FINAL = 10, SBPHASE_SHOUHIZEI = 20, SBPHASE_ERRCHECK = 30;

        // ---- ranges of LOCATE_/COUNT_/TOTAL/KASAN_CK (SailBoatLib.SBRange) and periods of CHECK_KIKANNAI ----
        public const int R_1REC = SBRange.R_1REC, R_1SHOHOU = SBRange.R_1SHOHOU, R_1RAIIN = SBRange.R_1RAIIN, R_1DAY = SBRange.R_1DAY,
            R_CAL_1M = SBRange.R_CAL_1M, R_ALL = SBRange.R_ALL, R_ALL_B = SBRange.R_ALL_B, R_NYUINBI = SBRange.R_NYUINBI;
        public const int R_MUKOU_MUSHI_REC = SBRange.R_MUKOU_MUSHI_REC, R_GAIRAI_REC = SBRange.R_GAIRAI_REC, R_NYUIN_REC = SBRange.R_NYUIN_REC,
            R_SAME_DOCTOR = SBRange.R_SAME_DOCTOR, R_SAME_SHINRYOUKA = SBRange.R_SAME_SHINRYOUKA, R_SAME_HOKEN = SBRange.R_SAME_HOKEN,
            R_SAME_HOKEN2 = SBRange.R_SAME_HOKEN2, R_SAME_HOKEN3 = SBRange.R_SAME_HOKEN3, R_AFTER = SBRange.R_AFTER,
            R_ORG_SHOHOU = SBRange.R_ORG_SHOHOU, R_REIS_KO_YUKOU = SBRange.R_REIS_KO_YUKOU;
        /// <summary>Periods back from the calculation date (days, or months as 1000 + n).</summary>
        public const int R_1WEEK = 7, R_2WEEK = 14, R_30DAYS = 30, R_1MONTH = 1001, R_3MONTH = 1003, R_12MONTH = 1012,
            R_24MONTH = 1024, R_36MONTH = 1036;
        /// <summary>Every logic (COUNT_SUM_LC).</summary>
        public const uint LC_ALL_CHECK = 0xffffffff;
        /// <summary>Options of the YUKOU/MUKOU helpers (low bits: the kind of check).</summary>
        public const int HALGO_BY_ID_SUM = 0x100, HALGO_NO_ID_CHECK = 0x200, HALGO_COUNT_LOGIC = 0x400;
        /// <summary>Count step of COUNT_SUM_LC (each row counts one).</summary>
        public const int INC_ONE = 1;
        /// <summary>Kind of MI_cm_search_abs: items of a visit.</summary>
        public const int COME = 1;

        // ---- group numbers (id3) of the master ----
        public const int SHOSHIN = 1, SAISHIN = 2, SAISHINMIN = 2, SHIDOU = 3, SHIDOU_SONOTA = 4;
        public const int NAIHUKU = 5, NAIHUKUMIN = 5, NAIYAKU = 5, TONHUKU = 6, TONYAKU = 6, GAIYOU = 7, GAIYAKU = 7, GAIYOUMAX = 13;
        public const int CHUSHAMIN = 14, CHUSHA = 14, CHUSHAYAKU = 14, ZYOUMYAKU = 15, TENTEKI = 16, CHUYAKU = 17, CHUSHAMAX = 19;
        public const int SHOCHIMIN = 20, SHOCHI = 20, SHOCHIMAX = 24, SHUJYUTUMIN = 25, SHUJYUTUMAX = 29, MASUIMIN = 30, MASUIMAX = 31;
        public const int KENSAMIN = 32, KENSA = 32, KENSAMAX = 39, GAZOUMIN = 40, GAZOU = 40, GAZOUMAX = 44;
        public const int RIGAKUMIN = 45, RIGAKUMAX = 47, SEISHINMIN = 48, SEISHINMAX = 50, HOUSHARYO = 51, YUKETUMIN = 52, YUKETUMAX = 53;
        public const int GIBUSUMIN = 54, GIBUSUMAX = 55, SONOTAMAX = 59, SONOTAZAITAKU = 60, TOKUTEIYAKU = 61, TOKUYAKU_KYU = 62;
        public const int SHOHOUSENMIN = 63, MANSEI_1 = 64, UIRUSU = 65, HIHUKATOKU = 66, ID_SUUJI_SHUSHOKU = 67, CM_KASAN = 99;

        // ---- codes under CM_KASAN (and other fixed codes) ----
        public const int CM_CHOUKI = 10, CM_GAIRAI_KOUHATSU_TAISEI1 = 11, CM_GAIRAI_KOUHATSU_TAISEI2 = 12, CM_IPPANMEI_KASAN1 = 13,
            CM_IPPANMEI_KASAN2 = 14, CM_JIDOUSHISHUNKI_KANRI = 15, CM_KOWAKE_SHOUHIZEI = 16, CM_MA_CHO = 17, CM_MA_SHO = 18,
            CM_SAI_KYU = 19, CM_SAI_SIN = 20, CM_SAI_TIME = 21, CM_SHOCHI_SHOU = 22, CM_SHOHOU = 23, CM_SHOHOU_NYUYOUJI = 24,
            CM_TSUUIN_SEI_JIDOU = 25, CM_NYUIN_KIKAN_T_IPPAN1_14DAYS = 26, CM_NYUIN_KIKAN_T_IPPAN1_30DAYS = 27,
            CM_NYUIN_KIKAN_T_IPPAN1_OVER180DAYS = 28, CM_NYUIN_KIKAN_T_IPPAN2_14DAYS = 29, CM_NYUIN_KIKAN_T_IPPAN2_30DAYS = 30,
            CM_NYUIN_KIKAN_T_IPPAN2_OVER180DAYS = 31;
        public const int TOTAL_TOYAKU_YAKU = 40, TOTAL_ZAITAKU_YAKU = 41, TOTAL_CHUSHA_YAKU = 42, TOTAL_CHUSHA_YAKU2 = 43,
            TOTAL_KENSA3_YAKU = 44, TOTAL_GA_YAKU = 45, TOTAL_SHOCHI_YAKU = 46, TOTAL_RI_YAKU = 47, TOTAL_SEISHIN_YAKU = 48,
            TOTAL_OPE_YAKU = 49, TOTAL_YU_YAKU = 50, TOTAL_GIB_YAKU = 51, TOTAL_MASUI_YAKU = 52, TOTAL_HOUSHA_YAKU = 53,
            TOTAL_7_TAZAI_INFO = 54, TOTAL_KOUSEISHIN_TAZAI_INFO = 55, TOTAL_KENSA1_BASE = 56, TOTAL_KENSA2_BASE = 57,
            TOTAL_KENSA3_BASE = 58;
        public const int NCODE_CHIIKIHOUKATU_SHINRYOU_KASAN = 1061, NCODE_GAIRAIKANRI_KASAN = 1062,
            NCODE_GAIRAIKANRI_KASAN_ROU_BYOIN = 1063, NCODE_GAIRAIKANRI_KASAN_ROU_SINRYO = 1064,
            NCODE_KASAN_ROUSAI_NYUIN13 = 60, NCODE_KASAN_ROUSAI_NYUIN101 = 61;
        /// <summary>Units of a number modifier (SET_SUUJI_SHUSHOKU): a date.</summary>
        public const int TANNI_JIKOKU = 26;

        // ---- time categories, care levels, drug flags, disease flags ----
        public const int JIKANGAI = 1, KYUJITU = 2, SHINYA = 3;
        public const int YOUKAIGO_1 = 1, YOUSHIEN_1 = 11, YOUSHIEN_2 = 12;
        public const int MA_YAKU = 0x01, DOKUYAKU = 0x02, KAKUSEIZAI = 0x04, KOU_SEISHIN = 0x08, SANZAI_KONGOU = 0x10;
        public const int SICK_SHUBYOUMEI = 0x01, SICK_HIFUKA_1 = 0x02, SICK_HIFUKA_2 = 0x04, SICK_UIRUSU = 0x08;

        // ---- inpatient basics ----
        public const int BYOINNYUIN_KASAN = 1, BYOINTOKUBETSU_NYUIN_KASAN = 2, SANTEI_NANBYOU_KANJYA = 1;
        public const int NYUINKIHONRYO_1 = 1, NYUINKIHONRYO_2 = 2, NYUINKIHONRYO_3 = 3, NYUINKIHONRYO_4 = 4, NYUINKIHONRYO_5 = 5,
            NYUINKIHONRYO_6 = 6, NYUINKIHONRYO_7 = 7, NYUINKIHONRYO_SONOTA = 0;
        /// <summary>Reduction (points) for hospitals without an infection-prevention system.</summary>
        public const int TEN_INNNAIKANSENBOUSHI_MIJITSUSHI_GENZSAN = 5;

        /// <summary>Logic numbers of the 2024 revision (inpatient management fees and their bases).</summary>
        public static class HOKEN_202406
        {
            public const uint NYUINKANRIRYO_KIDAITEN = 18600, NYUINKANRIRYO_FUKUGOU_KIDAITEN = 18601,
                NYUINKANRIRYO_KEIHIKAIGO_KIDAITEN = 18602, NYUINKANRIRYO_CHIIKI_KIDAITEN = 18603,
                NYUINKANRIRYO_CHIIKIKAIGO_KIDAITEN = 18604, NYUINKANRIRYO_Z_KIDAITEN = 18605,
                NYUINKANRIRYO_FUKUGOUZ_KIDAITEN = 18606, A631_SBL_NYUIN_KANRI = 18607, A631_SBL_NYUIN_KANRI_FUKUGOU = 18608;
        }

        /// <summary>Limits of the algorithm buffers.</summary>
        public static class AL
        {
            public const int RECMAX = 1024;
        }

        /// <summary>Points of a psychotropic reduction for one row (debug output).</summary>
        public class KouseishinTenItem
        {
            public double kouseishinTenBefore;
            public double kouseishinTen;
            public double otherTen;
            public double otherTenBefore;
            public double genzanTen;
            public int nisuu;
        }

        // ---- revision dates (Heisei year and month) and the open end ----
        public const int H8_START_DATE = 19960401, H9_START_DATE = 19970401, H10_START_DATE = 19980401, H12_START_DATE = 20000401,
            H14_START_DATE = 20020401, H1410_START_DATE = 20021001, H1506_START_DATE = 20030601, H1509_START_DATE = 20030901,
            H1604_START_DATE = 20040401, H1804_START_DATE = 20060401, H2004_START_DATE = 20080401, H2204_START_DATE = 20100401,
            H2404_START_DATE = 20120401, H2604_START_DATE = 20140401, H2610_START_DATE = 20141001, H2704_START_DATE = 20150401,
            H2804_START_DATE = 20160401;
        public const int KEISAN_END_DATE = 99991231;

        // ---- fallback points when the master lacks the code (this library carries no fee table: 0) ----
        public static int TEN_CHOUKI() { return 0; }
        public static int TEN_CHOUKI_N() { return 0; }
        public static int TEN_CHO_DAYS() { return 0; }
        public static int TEN_CHO_DAYS_KISAI() { return 0; }
        public static int TEN_GAIRAIKANRI_KASAN() { return 0; }
        public static int TEN_GAIRAIKANRI_KASAN_ROU_BYOIN() { return 0; }
        public static int TEN_GAIRAIKANRI_KASAN_ROU_SINRYO() { return 0; }
        public static int TEN_HIFUKA_TOKUTEI1() { return 0; }
        public static int TEN_HIFUKA_TOKUTEI2() { return 0; }
        public static int TEN_JIKO_KOUTAI1() { return 0; }
        public static int TEN_JIKO_KOUTAI2() { return 0; }
        public static int TEN_KANEN_VIRUS1() { return 0; }
        public static int TEN_KANEN_VIRUS2() { return 0; }
        public static int TEN_KANEN_VIRUS3() { return 0; }
        public static int TEN_KETUEKIKAGAKU1() { return 0; }
        public static int TEN_KETUEKIKAGAKU2() { return 0; }
        public static int TEN_KETUEKIKAGAKU3() { return 0; }
        public static int TEN_NAIBUNPI1() { return 0; }
        public static int TEN_NAIBUNPI2() { return 0; }
        public static int TEN_NAIBUNPI3() { return 0; }
        public static int TEN_NYUIN_MAX_KUTEN() { return 0; }
        public static int TEN_NYUYOU_KYUKYU() { return 0; }
        public static int TEN_SAI_KYU() { return 0; }
        public static int TEN_SAI_TIME() { return 0; }
        public static int TEN_SAI_TIME2() { return 0; }
        public static int TEN_SHOHOU() { return 0; }
        public static int TEN_SHOHOU2() { return 0; }
        public static int TEN_SHOHOU_NYUYOUJI() { return 0; }
        public static int TEN_SHOUNIKA_SAI_SIN() { return 0; }
        public static int TEN_SHUKKETU1() { return 0; }
        public static int TEN_SHUKKETU2() { return 0; }
        public static int TEN_SYUYOU_MARK2_1() { return 0; }
        public static int TEN_SYUYOU_MARK2_2() { return 0; }
        public static int TEN_SYUYOU_MARK2_3() { return 0; }
        public static int TEN_ZAITA_MAKKIKANGO11() { return 0; }
        public static int TEN_ZAITA_MAKKIKANGO12() { return 0; }
        public static int TEN_ZAITA_MAKKIKANGO21() { return 0; }
        public static int TEN_ZAITA_MAKKIKANGO22() { return 0; }
        public static int TEN_TOKUTEISIKKAN_RYOYO1() { return 0; }
        public static int TEN_TOKUTEISIKKAN_RYOYO2() { return 0; }
        public static int TEN_TOKUTEISIKKAN_RYOYO3() { return 0; }
        public static int TEN_UIRUS1() { return 0; }
        public static int TEN_NYUIN_SEISHIN_KIKAN_1_14() { return 0; }
        public static int TEN_NYUIN_SEISHIN_KIKAN_15_30() { return 0; }
        public static int TEN_NYUIN_SEISHIN_KIKAN_91_180() { return 0; }
        public static int TEN_NYUIN_SEISHIN_KIKAN_91_180_TOKU() { return 0; }
        public static int TEN_NYUIN_SEISHIN_KIKAN_181_1Y() { return 0; }

        // ---- message texts ----
        public const string halgo1_tmpstr1 = "外来管理加算の保険者負担分を算定しますか";
        public const string halgo8_tmpstr0 = "麻薬等加算";
        public const string halgo15_tmpstr0 = "特定疾患療養管理料(100床以上200床未満の病院)";
        public const string halgo15_tmpstr01 = "特定疾患療養管理料(100床未満の病院)";
        public const string halgo15_tmpstr1 = "特定疾患療養管理料(診療所)";
        public const string halgo15_tmpstr10 = "ウイルス疾患指導料";
        public const string halgo15_tmpstr11 = "皮膚科特定疾患指導管理料(Ⅰ)";
        public const string halgo15_tmpstr12 = "皮膚科特定疾患指導管理料(Ⅱ)";
        public const string halgo15_tmpstr22 = "{0}は今月既に算定されています。算定しますか";
        public const string halgo15_tmpstr47 = "乳幼児育児栄養指導料";
        public const string halgo15_tmpstr48 = "特定疾患療養管理料";
        public const string halgo15_tmpstr52 = "特定疾患療養管理料(100床未満の病院)";
        public const string halgo15_tmpstr53 = "特定疾患療養管理料(100床以上200床未満の病院)";
        public const string halgo15_tmpstr54 = "特定疾患療養管理料(診療所)";
        public const string halgo15_tmpstr56 = "乳幼児育児栄養指導料(情報通信機器)";
        public const string halgo15_tmpstr57 = "小児かかりつけ診療料";
        public const string halgo20_tmpstr4b = "介護報酬の単位数が取得できません。要介護度と算定要件を確認してください";
        public const string halgo20_tmpstr5a = "要支援の利用者にはこのサービスコードは算定できません";
        public const string halgo20_tmpstr5b = "要介護の利用者にはこのサービスコードは算定できません";
    }
}
