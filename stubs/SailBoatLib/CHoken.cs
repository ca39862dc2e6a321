// Stand-in for the SB receipt engine's record structures (SailBoatLib): CHoken is one row of a claim (an order or
// an item under it), CHokenPtr the view of the current claim's rows that the logics index (hoken[rec]), CPerson
// the patient. The rows, the master and the patient are built from input by SBClaim.
using System;
using System.Collections.Generic;

namespace SailBoatLib
{
    /// <summary>Status flags of a row.</summary>
    public class HokenStatus
    {
        public uint tensuu_ga_keisansareta;
        public uint delete_sareta;
        public uint make_de_tukurareta;
        public uint query_make;
        public uint hdl_shouhizei;
        public uint total_no_taishou;
        public uint ten_ga_kingaku;
        public uint genten_sareta;
        public uint total_de_tukurareta;

        public HokenStatus Copy() { return (HokenStatus)MemberwiseClone(); }
    }

    /// <summary>One row of a claim: an order (oya, a top row) or an item under it.</summary>
    public class CHoken
    {
        internal SBClaim claim;

        /// <summary>Group and code of the row's item; seq is the price position (location) used.</summary>
        public short id3;
        public int ncode;
        public byte seq;
        /// <summary>The order row this row belongs to; -1 for an order.</summary>
        public int oya = -1;
        /// <summary>Visit number (cvisit: the date and the visit of the day) and patient number.</summary>
        public uint comeh_no;
        public uint person_no;
        /// <summary>Date of the row: years since 1900, month, day.</summary>
        public int year;
        public byte month;
        public byte day;
        public int age_year;
        public int age_day;
        /// <summary>Class of the row (the group of its order), insurance subject and child kind.</summary>
        public int id_1;
        public int id_3;
        public int id_3_5;
        public byte id_4;
        public int id_4_5;
        public int id_6;
        public string id_6_c_str = "";
        public int id_9;
        public byte id_10_seikyu;
        public int id_11;
        /// <summary>id_12: base amount, id_13: times, id_14: points a time, id_sum: points billed.</summary>
        public double id_12;
        public double id_13;
        public double id_14;
        public float id_sum;
        /// <summary>1: outside the claim (not billed on it).</summary>
        public byte id_hogai;
        public int id_ko;
        public byte id_sub_shohou_no;
        public byte shinryouka;
        public byte doctor;
        public double genka;
        public uint logic_code2;
        public uint ku_dencd;
        public HokenStatus status = new HokenStatus();
        /// <summary>State of the row (HO_ flags): 2 when a logic made it invalid.</summary>
        public int state;

        /// <summary>Inpatient row, insurance index, days of a drug order, time category and minutes of a treatment.</summary>
        public bool nyuin;
        public int hoken;
        public int days;
        public int jikan;
        public int shochi_jikan;
        public int hoken_gai;
        /// <summary>Date of admission (yyyymmdd) for inpatient rows.</summary>
        public int nyuin_date;
        /// <summary>Logics on the row and the result each left (HO_ flags).</summary>
        public List<uint> logics = new List<uint>();
        public Dictionary<uint, int> kekka = new Dictionary<uint, int>();
        /// <summary>Numbered fields and status numbers that have no name above.</summary>
        public Dictionary<int, object> fields = new Dictionary<int, object>();
        public Dictionary<int, uint> statusNo = new Dictionary<int, uint>();

        public CHoken Clone()
        {
            CHoken h = (CHoken)MemberwiseClone();
            h.status = status.Copy();
            h.logics = new List<uint>(logics);
            h.kekka = new Dictionary<uint, int>(kekka);
            h.fields = new Dictionary<int, object>(fields);
            h.statusNo = new Dictionary<int, uint>(statusNo);
            return h;
        }

        public DateTime Date { get { return month == 0 ? DateTime.MinValue : new DateTime(year + 1900, month, day); } }
        public int Ymd { get { return (year + 1900) * 10000 + month * 100 + day; } }

        internal SBMasterItem Master { get { return claim.Master(id3, ncode); } }

        public short SHOCHI_ID3() { return id3; }
        public int SHOCHI_NCODE() { return ncode; }
        public byte SHOCHI_SEQ() { return seq; }
        public int OYA_REC() { return oya < 0 ? claim.IndexOf(this) : oya; }
        private CHoken Oya { get { return oya < 0 || oya >= claim.Rows.Count ? this : claim.Rows[oya]; } }
        public int OYA_ID3() { return Oya.id3; }
        public int OYA_NCODE() { return Oya.ncode; }
        public ushort GET_OYA_ID3() { return (ushort)Oya.id3; }
        public uint GET_OYA_NCODE() { return (uint)Oya.ncode; }
        public uint HOK_COMEH_NO() { return comeh_no; }
        public uint HOKEN_KU_DENCD() { return ku_dencd; }
        /// <summary>Master points at the row's price position.</summary>
        public double MASTER_TEN_D() { SBMasterItem m = Master; return m == null ? 0 : m.Ten(seq); }
        public int MASTER_TEN() { return (int)MASTER_TEN_D(); }
        /// <summary>Age in whole years on the row's date.</summary>
        public int NENREI() { return age_year; }
        public bool IS_GAIRAI() { return !nyuin; }
        public bool IS_NYUIN() { return nyuin; }
        /// <summary>Days of the row's drug order (the order's days; 1 when none is set).</summary>
        public int TOUYAKU_DAYS() { int d = Oya.days; return d > 0 ? d : 1; }
        /// <summary>Months since admission (0 in the month of admission).</summary>
        public int NYUIN_GETU()
        {
            if (!nyuin || nyuin_date == 0) return 0;
            return (year + 1900 - nyuin_date / 10000) * 12 + month - nyuin_date / 100 % 100;
        }
        /// <summary>Month (1-12) of the visit.</summary>
        public int RAIIN_MONTH() { return month; }
        public int SHOCHI_JIKAN() { return shochi_jikan; }
        /// <summary>Time category of the visit: 1 after hours, 2 holiday, 3 late night.</summary>
        public bool IS_JIKANGAI() { return jikan == 1; }
        public bool IS_KYUJITU() { return jikan == 2; }
        public bool IS_SHINYA() { return jikan == 3; }
        /// <summary>Newborn: under 28 days old.</summary>
        public bool IsSHINSEIJI() { return age_year == 0 && age_day < 28; }
        public int HOKEN_GAI() { return hoken_gai; }
    }

    /// <summary>The rows of the claim being calculated, as the logics index them.</summary>
    public class CHokenPtr
    {
        private readonly SBClaim claim;

        /// <summary>The claim the engine is calculating now.</summary>
        public CHokenPtr() : this(SBEngine.CurrentClaim) { }
        public CHokenPtr(int phAlgo) : this(SBEngine.Claim(phAlgo)) { }
        internal CHokenPtr(SBClaim claim) { this.claim = claim; }

        /// <summary>The row at loc; an index outside the claim (NOT_EXIST) reads an empty row, and what is
        /// written to it is lost, as the logics' conditions evaluate such reads before they test the index.</summary>
        public CHoken this[int loc] { get { return loc >= 0 && loc < claim.Rows.Count ? claim.Rows[loc] : new CHoken { claim = claim }; } }
        public int Count { get { return claim.Rows.Count; } }

        /// <summary>
        /// Rows of the search window around loc whose item passes what (searches of the logics). ptKiteKbn is the
        /// period: 1 year, 2 month, 3 week (Sunday to Saturday), 4 day, 5 the claim, 6 the visit, 8 the row itself and
        /// the rows under it; hosyuKbn (0 or less) widens the year/month/week/day period by that many periods back.
        /// A nonzero hks keeps rows of loc's insurance, a nonzero kouhiKbn rows under public expense, a nonzero
        /// sinKbn rows of visits before loc's visit. kikan takes the R_ flags: R_MUKOU_MUSHI_REC also finds invalid
        /// rows, R_GAIRAI_REC / R_NYUIN_REC out- or inpatient rows, R_SAME_DOCTOR / R_SAME_SHINRYOUKA / R_SAME_HOKEN*
        /// rows of loc's doctor / department / insurance. fukagetu..nisugetu, when set, is the range of the
        /// row's class (id_1). Rows come in claim order.
        /// </summary>
        public List<int> Search(int loc, Predicate<CHoken> what, int ptKiteKbn, int hosyuKbn, int hks, int kouhiKbn, int sinKbn, int kikan, int fukagetu, int nisugetu)
        {
            List<int> found = new List<int>();
            if (loc < 0 || loc >= claim.Rows.Count) return found;
            CHoken at = claim.Rows[loc];
            for (int i = 0; i < claim.Rows.Count; i++)
            {
                CHoken h = claim.Rows[i];
                if (!what(h)) continue;
                if (!InPeriod(loc, i, ptKiteKbn, hosyuKbn)) continue;
                if (hks != 0 && h.hoken != at.hoken) continue;
                if (kouhiKbn != 0 && !claim.IsKouhi(h.hoken)) continue;
                if (sinKbn != 0 && !(h.comeh_no < at.comeh_no)) continue;
                if (!Flags(at, h, kikan)) continue;
                if ((fukagetu != 0 || nisugetu != 0) && (h.id_1 < fukagetu || h.id_1 > nisugetu)) continue;
                found.Add(i);
            }
            return found;
        }

        private bool InPeriod(int loc, int i, int pt, int back)
        {
            CHoken at = claim.Rows[loc], h = claim.Rows[i];
            DateTime d0 = at.Date, d = h.Date;
            switch (pt)
            {
                case 1: return d.Year <= d0.Year && d.Year >= d0.Year + back;
                case 2:
                    int m0 = d0.Year * 12 + d0.Month, m = d.Year * 12 + d.Month;
                    return m <= m0 && m >= m0 + back;
                case 3:
                    DateTime w0 = d0.AddDays(-(int)d0.DayOfWeek);
                    return d < w0.AddDays(7) && d >= w0.AddDays(7 * back);
                case 4: return d <= d0 && d >= d0.AddDays(back);
                case 5: return h.id_hogai == 0 && at.year == h.year && at.month == h.month;
                case 6: return h.comeh_no == at.comeh_no;
                case 8: return i == loc || claim.IsUnder(i, loc);
                default: return false;
            }
        }

        /// <summary>Whether row i is in the range (R_ constant) of row loc, for the LOCATE_, COUNT_ and TOTAL
        /// helpers: 1 the row and the rows under it, 2 the order, 3 the visit, 4 the day, 5 the calendar month,
        /// 6 all, 7 all rows before loc, 8 the inpatient days; with R_AFTER only rows after loc.</summary>
        public bool InRange(int loc, int i, int range)
        {
            CHoken at = claim.Rows[loc], h = claim.Rows[i];
            if ((range & SBRange.R_AFTER) != 0 && i <= loc) return false;
            if (!Flags(at, h, range)) return false;
            switch (range & 0xff)
            {
                case SBRange.R_1REC: return i == loc || claim.IsUnder(i, loc);
                case SBRange.R_1SHOHOU: return at.OYA_REC() == h.OYA_REC();
                case SBRange.R_1RAIIN: return at.comeh_no == h.comeh_no;
                case SBRange.R_1DAY: return at.Ymd == h.Ymd;
                case SBRange.R_CAL_1M: return at.year == h.year && at.month == h.month;
                case SBRange.R_ALL: return true;
                case SBRange.R_ALL_B: return i < loc;
                case SBRange.R_NYUINBI: return h.nyuin && at.year == h.year && at.month == h.month;
                default: return at.comeh_no == h.comeh_no;
            }
        }

        private bool Flags(CHoken at, CHoken h, int kikan)
        {
            if ((kikan & SBRange.R_MUKOU_MUSHI_REC) == 0 && (h.status.delete_sareta != 0 || (h.state & 2) != 0)) return false;
            if ((kikan & SBRange.R_GAIRAI_REC) != 0 && h.nyuin) return false;
            if ((kikan & SBRange.R_NYUIN_REC) != 0 && !h.nyuin) return false;
            if ((kikan & SBRange.R_SAME_DOCTOR) != 0 && h.doctor != at.doctor) return false;
            if ((kikan & SBRange.R_SAME_SHINRYOUKA) != 0 && h.shinryouka != at.shinryouka) return false;
            if ((kikan & (SBRange.R_SAME_HOKEN | SBRange.R_SAME_HOKEN2 | SBRange.R_SAME_HOKEN3)) != 0 && h.hoken != at.hoken) return false;
            return true;
        }
    }

    /// <summary>Range kinds (low byte) and flags of the R_ constants (SBLBase.HokenDefined takes these values).</summary>
    public static class SBRange
    {
        public const int R_1REC = 1, R_1SHOHOU = 2, R_1RAIIN = 3, R_1DAY = 4, R_CAL_1M = 5, R_ALL = 6, R_ALL_B = 7, R_NYUINBI = 8;
        public const int R_MUKOU_MUSHI_REC = 0x100, R_GAIRAI_REC = 0x200, R_NYUIN_REC = 0x400, R_SAME_DOCTOR = 0x800,
            R_SAME_SHINRYOUKA = 0x1000, R_SAME_HOKEN = 0x2000, R_SAME_HOKEN2 = 0x4000, R_SAME_HOKEN3 = 0x8000,
            R_AFTER = 0x10000, R_ORG_SHOHOU = 0x20000, R_REIS_KO_YUKOU = 0x40000;
    }

    /// <summary>The patient of the claim being calculated.</summary>
    public class CPerson
    {
        private readonly SBClaim claim;
        public CPerson() { claim = SBEngine.CurrentClaim; }
        /// <summary>Number of insurances the patient holds.</summary>
        public int ho_ct { get { return claim.Hokens.Count; } }
        /// <summary>The insurance at an index (law number, kind, logics).</summary>
        public SBHokenInfo Hoken(int i) { return i >= 0 && i < claim.Hokens.Count ? claim.Hokens[i] : null; }
        /// <summary>Care level (YOUSHIEN_1 ... YOUKAIGO_5).</summary>
        public int youkaigo_kubun { get { return claim.Youkaigo; } }
        public List<SBDisease> Sicks { get { return claim.Diseases; } }
    }
}
