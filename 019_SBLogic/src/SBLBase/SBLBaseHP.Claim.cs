using System;
using System.Collections.Generic;
using System.Globalization;
using System.Text.RegularExpressions;
using SailBoatLib;

namespace SBLBase
{
    /// <summary>Dates, insurances, the patient, questions and messages, comments and drugs of SBLBaseHP.</summary>
    public abstract partial class SBLBaseHP
    {
        #region dates
        /// <summary>Calculation date (yyyymmdd): the date of rec.</summary>
        public long GET_KEISAN_DATE() { return hoken != null && rec >= 0 && rec < Range ? hoken[rec].Ymd : 0; }

        /// <summary>Whether the date lies in [START_KEISAN, END_KEISAN).</summary>
        public bool CHECK_KEISAN_HANNI(long date, long START_KEISAN, long END_KEISAN) { return START_KEISAN <= date && date < END_KEISAN; }

        private DateTime Back(DateTime d, int period)
        {
            return period > 1000 ? d.AddMonths(-(period - 1000)) : d.AddDays(-period);
        }

        /// <summary>1 when the row's date lies in the period (R_1WEEK ... R_36MONTH) up to rec's date, else 0.</summary>
        public int CHECK_KIKANNAI(int period, int loc)
        {
            if (loc < 0) return 0;
            DateTime now = hoken[rec].Date, d = hoken[loc].Date;
            return d <= now && d > Back(now, period) ? 1 : 0;
        }

        /// <summary>CHECK_KIKANNAI that also gives the start: the date the row holds (a date comment: the date
        /// entered; else its own date) as year, month, day. R_ALL_B: any date up to rec's.</summary>
        public int CHECK_KIKANNAI_GETKIKAN(int period, int loc, ref int[] start)
        {
            if (loc < 0) return 0;
            DateTime d = hoken[loc].Date;
            GetDateTimeFromSentakuComment(loc, ref d);
            start = new int[] { d.Year, d.Month, d.Day };
            DateTime now = hoken[rec].Date;
            if (period == R_ALL_B) return d <= now ? 1 : 0;
            return d <= now && d > Back(now, period) ? 1 : 0;
        }

        /// <summary>A visit number (cvisit) of a date: ((year - 1985) * 12 + month - 1) * 256 + day * 8.</summary>
        public uint make_cvisit(int year, int month, int day)
        {
            if (year > 1900) year -= 1900;
            return (uint)(((year - 85) * 12 + month - 1) * 256 + day * 8);
        }

        /// <summary>The date of a visit number; the year counted from 1900.</summary>
        public void re_cvisit(uint cvisit, out int year, out int month, out int day)
        {
            year = (int)(cvisit >> 8) / 12 + 85;
            month = (int)(cvisit >> 8) % 12 + 1;
            day = (int)(cvisit & 255) >> 3;
        }

        /// <summary>Length of the stay up to rec: months and days since admission, and all days (day 1 the day of admission).</summary>
        public void COUNT_NYUIN_KIKAN_NISUU(out int months, out int days, out int allDays)
        {
            CHoken h = hoken[rec];
            months = days = allDays = 0;
            if (h.nyuin_date == 0) return;
            DateTime adm = new DateTime(h.nyuin_date / 10000, h.nyuin_date / 100 % 100, h.nyuin_date % 100);
            allDays = (int)(h.Date - adm).TotalDays + 1;
            months = (h.Date.Year - adm.Year) * 12 + h.Date.Month - adm.Month;
            if (h.Date.Day < adm.Day) months--;
            days = (int)(h.Date - adm.AddMonths(months)).TotalDays;
        }
        #endregion

        #region insurance and patient
        private SBHokenInfo HokenOf(int loc) { return new CPerson().Hoken(hoken[loc].hoken); }

        /// <summary>Law number (houbetsu) of the row's insurance.</summary>
        public int GET_HOBETU(int loc) { SBHokenInfo h = HokenOf(loc); return h != null ? h.houbetsu : 0; }
        public bool HOKEN_HOUBETSU_isRousai(int loc) { SBHokenInfo h = HokenOf(loc); return h != null && h.kind == 3; }
        public int HOKEN_HOUBETSU_IsJihi(int loc) { SBHokenInfo h = HokenOf(loc); return h != null && h.kind == 4 ? 1 : 0; }
        public int HOKEN_HOUBETSU_IsShuhoken(int loc) { SBHokenInfo h = HokenOf(loc); return h != null && (h.kind == 1 || h.kind == 5) ? 1 : 0; }
        public int HOKEN_HOUBETSU_IsKouhi(int loc) { SBHokenInfo h = HokenOf(loc); return h != null && h.kind == 2 ? 1 : 0; }
        /// <summary>Public expense of the prefecture (law numbers 80 and above).</summary>
        public int HOKEN_HOUBETSU_IsKenKouhi(int loc) { SBHokenInfo h = HokenOf(loc); return h != null && h.kind == 2 && h.houbetsu >= 80 ? 1 : 0; }
        /// <summary>The row is billed to the elderly insurance (75 and over).</summary>
        public bool ROUJIN_HOKEN_REC(int loc) { SBHokenInfo h = HokenOf(loc); return h != null && h.kind == 5; }
        /// <summary>Public assistance (law 12) for a patient of 70 or over.</summary>
        public bool SEIHO_AGE70OVER_REC(int loc) { return GET_HOBETU(loc) == 12 && NENREI(loc) >= 70; }
        public bool SEIHO_AGE70OVER(int loc) { return SEIHO_AGE70OVER_REC(loc); }
        /// <summary>The insurance (index) the row is billed to.</summary>
        public int GetMainHohandle(int loc) { return hoken[loc].hoken; }

        /// <summary>0 when the row is billed to the main insurance; 1 to another insurance; 2 to a public expense.</summary>
        public int CheckHokenChigai(int loc)
        {
            SBHokenInfo h = HokenOf(loc);
            if (hoken[loc].hoken == 0 || h == null) return 0;
            return h.kind == 2 ? 2 : 1;
        }

        /// <summary>Moves the row to the self-pay insurance.</summary>
        public void CHANGE_JIHI(int loc)
        {
            if (!hoFlag || loc < 0) return;
            HC04.MI_CHANGE_JIHI2(phAlgo, rec, 1, loc);
        }

        /// <summary>
        /// Visits of the month up to rec (sho), of the whole month (dai), and the month's limit amount (gaku, 0: none);
        /// rousai: the work-injury visits of the month.
        /// </summary>
        public void GET_ROUSAI_JUSYIN_KAISUU(out int rousai, out int sho, out int dai, out int gaku, bool countRousai, bool countGaku)
        {
            int shuki;
            GET_JYUSHIN_KAISUU(out sho, out dai, out shuki);
            rousai = 0;
            gaku = 0;
            if (!countRousai) return;
            HashSet<uint> v = new HashSet<uint>();
            foreach (int i in InRange(rec, R_CAL_1M, h => true))
                if (HOKEN_HOUBETSU_isRousai(i)) v.Add(hoken[i].comeh_no);
            rousai = v.Count;
        }

        /// <summary>Visits of the month up to rec (sho) and of the whole month (dai); shuki: 1 when rec is the last visit.</summary>
        public void GET_JYUSHIN_KAISUU(out int sho, out int dai, out int shuki)
        {
            HashSet<uint> upTo = new HashSet<uint>(), all = new HashSet<uint>();
            foreach (int i in InRange(rec, R_CAL_1M, h => true))
            {
                all.Add(hoken[i].comeh_no);
                if (hoken[i].comeh_no <= hoken[rec].comeh_no) upTo.Add(hoken[i].comeh_no);
            }
            sho = upTo.Count;
            dai = all.Count;
            shuki = sho == dai ? 1 : 0;
        }

        /// <summary>Diseases of the patient on the visit: with the flags (0 any), the code (0 any), main ones
        /// only when shubyou is SICK_SHUBYOUMEI.</summary>
        public int COUNT_SICK_KIND(int flags, int code, int shubyou, int comeh)
        {
            int n = 0;
            foreach (SBDisease d in new CPerson().Sicks)
            {
                if (flags != 0 && (d.flags & flags) == 0) continue;
                if (code != 0 && d.code != code) continue;
                if (shubyou == SICK_SHUBYOUMEI && !d.main) continue;
                if ((uint)comeh < d.fromComeh || (uint)comeh > d.toComeh) continue;
                n++;
            }
            return n;
        }

        /// <summary>Whether the patient had a visit in the three months before rec's visit.</summary>
        public bool Taimen3Month(int loc)
        {
            DateTime now = hoken[loc].Date;
            for (int i = 0; i < Range; i++)
                if (hoken[i].comeh_no < hoken[loc].comeh_no && hoken[i].Date >= now.AddMonths(-3)) return true;
            return false;
        }
        #endregion

        #region operator questions and messages
        /// <summary>Asks the operator; the answer (0 no). Asked only while HO_FLAG.</summary>
        public int CHECK_USER(string msg) { return hoFlag ? HC07.MI_CHECK_USER(phAlgo, msg) : 0; }
        public int CHECK_USER2(string msg) { return CHECK_USER(msg); }

        /// <summary>A yes / no / switch question: IDYES, IDRETRY (switch) or 0 (no).</summary>
        public int CHECK_USER_KIRIKAE2(string msg)
        {
            int a = CHECK_USER(msg);
            return a == 1 ? IDYES : a == 2 ? IDRETRY : 0;
        }

        /// <summary>Offers the items (id3s, ncodes) to choose from; the index chosen, -1 for none.</summary>
        public int CheckUserListBox(int[] id3s, int[] ncodes, int[] seqs, string title, string msg, int def = -1)
        {
            string list = msg;
            for (int i = 0; i < id3s.Length && i < ncodes.Length; i++)
                list += "\n" + (i + 1) + ": " + GetKUName(id3s[i], ncodes[i]);
            int a = CHECK_USER(title + ": " + list);
            return a >= 1 && a <= Math.Min(id3s.Length, ncodes.Length) ? a - 1 : -1;
        }

        /// <summary>Asks whether to bill the work-injury electronic bonus on the row's visit.</summary>
        public bool PopupRousaiDenshikaKasan(int loc)
        {
            return CHECK_USER("労災電子化加算を算定しますか") != 0;
        }

        public void OUT_WARNINGMSG(string msg) { if (hoFlag) HC07.MI_OUT_MESSAGE(phAlgo, 0, msg); }
        public void OUT_ERRMSG(string msg) { if (hoFlag) HC07.MI_OUT_MESSAGE(phAlgo, 1, msg); }

        public string GetKUName(int id3, int ncode) { return HC07.GetKUName((short)id3, ncode); }
        #endregion

        #region comments (number modifiers and selectable comments)
        /// <summary>Makes loc a number modifier of the unit (TANNI_JIKOKU: a date) with the label.</summary>
        public void SET_SUUJI_SHUSHOKU(int loc, int tanni, string label)
        {
            if (!hoFlag || loc < 0) return;
            hoken[loc].id_10_seikyu = (byte)tanni;
            if (hoken[loc].id_6_c_str.Length == 0 || !Regex.IsMatch(hoken[loc].id_6_c_str, @"\d")) hoken[loc].id_6_c_str = label;
        }

        /// <summary>The date a comment row holds: the date set on it, else a date in its text
        /// (yyyymmdd, yyyy/mm/dd or yyyy-mm-dd).</summary>
        public bool GetDateTimeFromSentakuComment(int loc, ref DateTime date)
        {
            if (loc < 0) return false;
            object v;
            int ymd = 0;
            if (hoken[loc].fields.TryGetValue(0x100, out v)) ymd = Convert.ToInt32(v);
            else
            {
                Match m = Regex.Match(hoken[loc].id_6_c_str, @"(\d{4})[/\-年]?(\d{1,2})[/\-月]?(\d{1,2})");
                if (!m.Success) return false;
                ymd = int.Parse(m.Groups[1].Value) * 10000 + int.Parse(m.Groups[2].Value) * 100 + int.Parse(m.Groups[3].Value);
            }
            try
            {
                date = new DateTime(ymd / 10000, ymd / 100 % 100, ymd % 100);
                return true;
            }
            catch (ArgumentOutOfRangeException)
            {
                return false;
            }
        }

        /// <summary>The comment row (id3, ncode) in loc's order or among the rows of its visit; NOT_EXIST when none.</summary>
        public int SearchSentakuCommentInShohou(int loc, int id3, int ncode)
        {
            if (loc < 0) return NOT_EXIST;
            int oya = hoken[loc].OYA_REC();
            int found = NOT_EXIST;
            for (int i = 0; i < Range; i++)
            {
                if (hoken[i].id3 != id3 || hoken[i].ncode != ncode || hoken[i].comeh_no != hoken[loc].comeh_no) continue;
                if (hoken[i].OYA_REC() == oya) return i;
                if (found < 0) found = i;
            }
            return found;
        }

        /// <summary>Whether a start-date comment (a date modifier) sits under loc; its code and place.</summary>
        public bool HasKaishibiSentakuComment(int loc, out int ncode, out int at)
        {
            ncode = 0;
            at = NOT_EXIST;
            if (loc < 0) return false;
            for (int i = loc + 1; i < Range && hoken[i].oya == hoken[loc].OYA_REC(); i++)
                if (hoken[i].id3 == ID_SUUJI_SHUSHOKU && hoken[i].id_10_seikyu == TANNI_JIKOKU)
                {
                    ncode = hoken[i].ncode;
                    at = i;
                    return true;
                }
            return false;
        }

        /// <summary>Whether a start-date comment sits anywhere in loc's order.</summary>
        public bool HasKaishibiSentakuCommentInShohou(int loc, out int ncode, out int at)
        {
            ncode = 0;
            at = NOT_EXIST;
            if (loc < 0) return false;
            int oya = hoken[loc].OYA_REC();
            for (int i = 0; i < Range; i++)
                if (hoken[i].oya == oya && hoken[i].id3 == ID_SUUJI_SHUSHOKU && hoken[i].id_10_seikyu == TANNI_JIKOKU)
                {
                    ncode = hoken[i].ncode;
                    at = i;
                    return true;
                }
            return false;
        }

        /// <summary>Replaces the start-date comment at loc by the selectable comment of code ncode (group
        /// ID_SUUJI_SHUSHOKU) with the same date, under the logic lc.</summary>
        public void ReplaceKaishibiToSentakuComment(int loc, uint lc, int ncode, int at)
        {
            if (!hoFlag || at < 0) return;
            DateTime d = DateTime.MinValue;
            bool hasDate = GetDateTimeFromSentakuComment(at, ref d);
            HC07.ReplaceItem2(phAlgo, ref at, lc, 1, ID_SUUJI_SHUSHOKU, ncode, 0);
            hoken[at].id_10_seikyu = (byte)TANNI_JIKOKU;
            if (hasDate) HC07.SetDate(phAlgo, at, d.Year, d.Month, d.Day, 1);
        }
        #endregion

        #region drugs
        private int DrugFlags(CHoken h) { int kind; return HC07.GetKuKusuri(h.id3, h.ncode, out kind); }

        /// <summary>Whether the visit's drug orders are all for external use.</summary>
        public bool UGAI_ONLY(int loc)
        {
            bool any = false;
            foreach (int i in InRange(loc, R_1RAIIN, h => h.oya < 0 && h.OYA_ID3() >= NAIHUKUMIN && h.OYA_ID3() <= GAIYOUMAX))
            {
                if (hoken[i].OYA_ID3() != GAIYOU) return false;
                any = true;
            }
            return any;
        }

        /// <summary>Whether the long-term prescription bonus can apply: rec's drugs are for 28 days or more.</summary>
        public bool G_CHOUKIKASAN() { return TOUYAKU_DAYS(rec) >= 28; }
        public int KIJUN_CHOUKI() { return G_CHOUKIKASAN() ? 1 : 0; }

        /// <summary>Whether another order of the visit holds the same drugs as rec's order and carries the logic.</summary>
        public bool ExistSameShohouNaiyou(int loc, uint lc, bool withDays)
        {
            int oya = hoken[loc].OYA_REC();
            List<long> mine = new List<long>();
            for (int i = 0; i < Range; i++)
                if (hoken[i].oya == oya) mine.Add(SBClaim.Key(hoken[i].id3, hoken[i].ncode));
            for (int o = 0; o < Range; o++)
            {
                if (o == oya || hoken[o].oya >= 0 || hoken[o].comeh_no != hoken[loc].comeh_no || !HasLogic(hoken[o], lc)) continue;
                if (withDays && hoken[o].days != hoken[oya].days) continue;
                List<long> other = new List<long>();
                for (int i = 0; i < Range; i++)
                    if (hoken[i].oya == o) other.Add(SBClaim.Key(hoken[i].id3, hoken[i].ncode));
                mine.Sort();
                other.Sort();
                if (string.Join(",", mine) == string.Join(",", other)) return true;
            }
            return false;
        }

        /// <summary>
        /// Poultices over 70 sheets in rec's order (the 2016 rule): true when the order holds more, with the drug
        /// amount of the sheets over 70 in over.
        /// </summary>
        public bool IsShippu70Over_CalcOverTen(int loc, out decimal over)
        {
            over = 0;
            int oya = hoken[loc].OYA_REC();
            double sheets = 0, amount = 0;
            for (int i = 0; i < Range; i++)
            {
                CHoken h = hoken[i];
                if (h.oya != oya || h.OYA_ID3() != GAIYOU || (DrugFlags(h) & SHIPPU) == 0) continue;
                double n = Math.Max(h.id_13, 1);
                sheets += n;
                amount += h.MASTER_TEN_D() * n;
            }
            if (sheets <= 70) return false;
            over = (decimal)(amount * (sheets - 70) / sheets);
            return true;
        }

        /// <summary>Drug flag of poultices.</summary>
        public const int SHIPPU = 0x20;

        /// <summary>
        /// Multiple psychotropic prescription (向精神薬多剤投与) in the period around loc: three or more
        /// anxiolytics (logic 16712), hypnotics (16713), antidepressants (16714) or antipsychotics (16715), or four or
        /// more anxiolytics and hypnotics together. amount is the drug amount of those drugs.
        /// </summary>
        public bool KouseishinyakuTazaiTouyo(int loc, SearchPeriod period, uint lc, KouseishinOption option, out bool tazai, out decimal amount)
        {
            tazai = false;
            amount = 0;
            if (loc < 0) return false;
            int pt = (int)period;
            Dictionary<uint, HashSet<long>> kinds = new Dictionary<uint, HashSet<long>>();
            foreach (uint k in new uint[] { 16712, 16713, 16714, 16715 }) kinds[k] = new HashSet<long>();
            foreach (int i in Find(loc, h => true, pt, 0, 0, 0, 0, 0, 0, 0))
                foreach (uint k in kinds.Keys)
                    if (HasLogic(hoken[i], k) && kinds[k].Add(SBClaim.Key(hoken[i].id3, hoken[i].ncode)))
                        amount += (decimal)(hoken[i].MASTER_TEN_D() * Math.Max(hoken[i].id_13, 1));
            tazai = kinds[16712].Count >= 3 || kinds[16713].Count >= 3 || kinds[16714].Count >= 3 || kinds[16715].Count >= 3
                || kinds[16712].Count + kinds[16713].Count >= 4;
            return tazai;
        }

        public bool KouseishinyakuTazaiTouyo(int loc, SearchPeriod period, uint lc, KouseishinOption option, out bool tazai)
        {
            decimal amount;
            return KouseishinyakuTazaiTouyo(loc, period, lc, option, out tazai, out amount);
        }

        public bool KouseishinyakuTazaiTouyo(int loc, SearchPeriod period, uint lc, KouseishinOption option)
        {
            bool tazai;
            return KouseishinyakuTazaiTouyo(loc, period, lc, option, out tazai);
        }

        /// <summary>Drugs of a not-billed test: rec's order is a test that is not billed.</summary>
        public bool cm_CheckHisanteiKotsuenKensa(int loc)
        {
            CHoken o = hoken[hoken[loc].OYA_REC()];
            return o.OYA_ID3() >= KENSAMIN && o.OYA_ID3() <= KENSAMAX && (o.state & HO_MUKOU) != 0;
        }

        /// <summary>Rate of consumption tax on the row's date (a fraction) when drsutil's table has none.</summary>
        public float GET_SHOUHIZEI_RITU(int loc)
        {
            int d = hoken[loc].Ymd;
            return d >= 20191001 ? 0.10f : d >= 20140401 ? 0.08f : d >= 19970401 ? 0.05f : d >= 19890401 ? 0.03f : 0f;
        }

        /// <summary>Rounding of the consumption tax (the site setting).</summary>
        public int GET_SHOUHIZEI_HASUU(int loc) { return GS.SHOUHIZEI_HASUU; }
        #endregion
    }
}
