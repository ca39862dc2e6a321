using System;
using System.Collections.Generic;
using SailBoatLib;

namespace SBLBase
{
    /// <summary>Searches, counts, billing and bonus rows of SBLBaseHP.</summary>
    public abstract partial class SBLBaseHP
    {
        #region searches around a row (period codes: see CHokenPtr.Search)
        private static bool InList(uint[] list, uint v)
        {
            if (list == null) return false;
            foreach (uint l in list)
            {
                if (l == 0) break;
                if (l == v || l == LC_ALL_CHECK) return true;
            }
            return false;
        }

        private static bool InList(int[] list, int v)
        {
            if (list == null) return false;
            foreach (int l in list)
            {
                if (l == 0) break;
                if (l == v) return true;
            }
            return false;
        }

        private static bool HasLogic(CHoken h, uint lc) { return h.logics.Contains(lc); }

        private static bool HasAnyLogic(CHoken h, uint[] lcs)
        {
            foreach (uint l in h.logics)
                if (InList(lcs, l)) return true;
            return false;
        }

        private List<int> Find(int loc, Predicate<CHoken> what, int pt, int hosyu, int hks, int kouhi, int sin, int kikan, int fuka, int nisu)
        {
            if (loc < 0) return new List<int>();
            return hoken.Search(loc, what, pt, hosyu, hks, kouhi, sin, kikan, fuka, nisu);
        }

        private static int First(List<int> l) { return l.Count > 0 ? l[0] : NOT_EXIST; }

        private static int Fill(List<int> l, ref Array locs)
        {
            locs = l.ToArray();
            return l.Count;
        }

        /// <summary>The first row carrying the logic in the period around loc; NOT_EXIST when none.</summary>
        public int SBL_SEARCH_1_BY_LC(int loc, uint lc, int PtKiteKbn, int HosyuKbn = 0, int Hks = 0, int KouhiKbn = 0, int SinKbn = 0, int Kikan = 0, int SikibetuRange = 0, int ListCount = 0, int fukagetu = 0, int nisugetu = 0)
        {
            return First(Find(loc, h => HasLogic(h, lc), PtKiteKbn, HosyuKbn, Hks, KouhiKbn, SinKbn, Kikan, fukagetu, nisugetu));
        }

        /// <summary>SBL_SEARCH_1_BY_LC with only the flags (R_) after the period.</summary>
        public int SBL_SEARCH_1_BY_LC(int loc, uint lc, int PtKiteKbn, long 点数MIN)
        {
            return SBL_SEARCH_1_BY_LC(loc, lc, PtKiteKbn, 0, 0, 0, 0, (int)点数MIN);
        }

        public int SBL_SEARCH_1_BY_LC(int loc, uint lc, LC PtKiteKbn, PTID HosyuKbn, int Hks = 0, int KouhiKbn = 0, int SinKbn = 0, int Kikan = 0, int SikibetuRange = 0, int ListCount = 0, int fukagetu = 0, int nisugetu = 0)
        {
            return SBL_SEARCH_1_BY_LC(loc, lc, (int)PtKiteKbn, (int)HosyuKbn, Hks, KouhiKbn, SinKbn, Kikan, SikibetuRange, ListCount, fukagetu, nisugetu);
        }

        /// <summary>All rows carrying the logic in the period around loc; their count, the rows in locs.</summary>
        public int SBL_SEARCH_BY_LC(int loc, uint lc, int PtKiteKbn, int HosyuKbn, int Hks, int KouhiKbn, int SinKbn, int Kikan, int SikibetuRange, int ListCount, int fukagetu, int nisugetu, ref Array locs)
        {
            return Fill(Find(loc, h => HasLogic(h, lc), PtKiteKbn, HosyuKbn, Hks, KouhiKbn, SinKbn, Kikan, fukagetu, nisugetu), ref locs);
        }

        /// <summary>The first row carrying any of the logics (0 ends the list).</summary>
        public int SBL_SEARCH_1_BY_LC_ARRAY(int loc, uint[] lcs, int PtKiteKbn, int HosyuKbn = 0, int Hks = 0, int KouhiKbn = 0, int SinKbn = 0, int Kikan = 0, int SikibetuRange = 0, int ListCount = 0, int fukagetu = 0, int nisugetu = 0)
        {
            return First(Find(loc, h => HasAnyLogic(h, lcs), PtKiteKbn, HosyuKbn, Hks, KouhiKbn, SinKbn, Kikan, fukagetu, nisugetu));
        }

        public int SBL_SEARCH_BY_LC_ARRAY(int loc, uint[] lcs, int PtKiteKbn, int HosyuKbn, int Hks, int KouhiKbn, int SinKbn, int Kikan, int SikibetuRange, int ListCount, int fukagetu, int nisugetu, ref Array locs)
        {
            return Fill(Find(loc, h => HasAnyLogic(h, lcs), PtKiteKbn, HosyuKbn, Hks, KouhiKbn, SinKbn, Kikan, fukagetu, nisugetu), ref locs);
        }

        /// <summary>The first row carrying the logic with loc's doctor.</summary>
        public int SBL_SEARCH_1_BY_LC_SAME_DOCTOR(int loc, uint lc, int PtKiteKbn, int HosyuKbn, int Hks, int KouhiKbn, int SinKbn, int Kikan, int SikibetuRange, int ListCount, int fukagetu, int nisugetu)
        {
            return SBL_SEARCH_1_BY_LC(loc, lc, PtKiteKbn, HosyuKbn, Hks, KouhiKbn, SinKbn, Kikan | R_SAME_DOCTOR, SikibetuRange, ListCount, fukagetu, nisugetu);
        }

        /// <summary>The first row carrying the logic with loc's child kind (id_ko).</summary>
        public int SBL_SEARCH_1_BY_LC_SAME_ID_KO(int loc, uint lc, int PtKiteKbn, int HosyuKbn, int Hks, int KouhiKbn, int SinKbn, int Kikan, int SikibetuRange, int ListCount, int fukagetu, int nisugetu)
        {
            if (loc < 0) return NOT_EXIST;
            int ko = hoken[loc].id_ko;
            return First(Find(loc, h => HasLogic(h, lc) && h.id_ko == ko, PtKiteKbn, HosyuKbn, Hks, KouhiKbn, SinKbn, Kikan, fukagetu, nisugetu));
        }

        /// <summary>The first row carrying the paired logic (group and action).</summary>
        public int SBL_SEARCH_1_BY_LC_4B(int loc, LogicPair lp, int PtKiteKbn, int HosyuKbn = 0, int Hks = 0, int KouhiKbn = 0, int SinKbn = 0, int Kikan = 0)
        {
            return SBL_SEARCH_1_BY_LC(loc, lp.LogicNum, PtKiteKbn, HosyuKbn, Hks, KouhiKbn, SinKbn, Kikan);
        }

        private static bool IsCode(CHoken h, int id3, int ncode, int seq)
        {
            return h.id3 == id3 && (ncode < 0 || h.ncode == ncode) && (seq < 0 || h.seq == seq);
        }

        /// <summary>The first row with the code (ncode or seq -1: any) in the period around loc.</summary>
        public int SBL_SEARCH_1_BY_CODE(int loc, int id3, int ncode, int seq, int PtKiteKbn, int HosyuKbn = 0, int Hks = 0, int KouhiKbn = 0, int SinKbn = 0, int Kikan = 0, int SikibetuRange = 0, int ListCount = 0, int fukagetu = 0, int nisugetu = 0)
        {
            return First(Find(loc, h => IsCode(h, id3, ncode, seq), PtKiteKbn, HosyuKbn, Hks, KouhiKbn, SinKbn, Kikan, fukagetu, nisugetu));
        }

        public int SBL_SEARCH_BY_CODE(int loc, int id3, int ncode, int seq, int PtKiteKbn, int HosyuKbn, int Hks, int KouhiKbn, int SinKbn, int Kikan, int SikibetuRange, int ListCount, int fukagetu, int nisugetu, ref Array locs)
        {
            return Fill(Find(loc, h => IsCode(h, id3, ncode, seq), PtKiteKbn, HosyuKbn, Hks, KouhiKbn, SinKbn, Kikan, fukagetu, nisugetu), ref locs);
        }

        /// <summary>The first row with one of the codes (id3s[i], ncodes[i], seqs[i]; id3 0 ends the list).</summary>
        public int SBL_SEARCH_1_BY_CODE_ARRAY(int loc, int[] id3s, int[] ncodes, int[] seqs, int PtKiteKbn, int HosyuKbn = 0, int Hks = 0, int KouhiKbn = 0, int SinKbn = 0, int Kikan = 0, int SikibetuRange = 0, int ListCount = 0, int fukagetu = 0, int nisugetu = 0)
        {
            Predicate<CHoken> what = h =>
            {
                for (int i = 0; i < id3s.Length && id3s[i] != 0; i++)
                {
                    int nc = i < ncodes.Length ? ncodes[i] : -1;
                    int sq = seqs != null && i < seqs.Length && seqs[i] > 0 ? seqs[i] : -1;
                    if (nc == 0 && i > 0) nc = -1;
                    if (IsCode(h, id3s[i], nc, sq)) return true;
                }
                return false;
            };
            return First(Find(loc, what, PtKiteKbn, HosyuKbn, Hks, KouhiKbn, SinKbn, Kikan, fukagetu, nisugetu));
        }

        /// <summary>The first row with the code that also carries the logic.</summary>
        public int SBL_SEARCH_1_BY_CODE_AND_LC(int loc, int id3, int ncode, int seq, uint lc, int PtKiteKbn, int HosyuKbn = 0, int Hks = 0, int KouhiKbn = 0, int SinKbn = 0, int Kikan = 0, int SikibetuRange = 0, int ListCount = 0, int fukagetu = 0, int nisugetu = 0)
        {
            return First(Find(loc, h => IsCode(h, id3, ncode, seq) && HasLogic(h, lc), PtKiteKbn, HosyuKbn, Hks, KouhiKbn, SinKbn, Kikan, fukagetu, nisugetu));
        }

        public int SBL_SEARCH_BY_CODE_AND_LC(int loc, int id3, int ncode, int seq, uint lc, int PtKiteKbn, int HosyuKbn, int Hks, int KouhiKbn, int SinKbn, int Kikan, int SikibetuRange, int ListCount, int fukagetu, int nisugetu, ref Array locs)
        {
            return Fill(Find(loc, h => IsCode(h, id3, ncode, seq) && HasLogic(h, lc), PtKiteKbn, HosyuKbn, Hks, KouhiKbn, SinKbn, Kikan, fukagetu, nisugetu), ref locs);
        }
        #endregion

        #region searches in a range of rec (R_ constants: see CHokenPtr.InRange)
        private List<int> InRange(int from, int range, Predicate<CHoken> what)
        {
            List<int> l = new List<int>();
            if (from < 0) return l;
            for (int i = 0; i < Range; i++)
                if (what(hoken[i]) && hoken.InRange(from, i, range)) l.Add(i);
            return l;
        }

        /// <summary>The first row in the range of rec carrying the logic.</summary>
        public int LOCATE_LC(int range, uint lc) { return First(InRange(rec, range, h => HasLogic(h, lc))); }
        public int CHECK_LC(int range, uint lc) { return LOCATE_LC(range, lc); }
        /// <summary>The first row in the range of loc carrying the logic.</summary>
        public int LOCATE_LC_FROM_LOC(int range, int loc, uint lc) { return First(InRange(loc, range, h => HasLogic(h, lc))); }
        public int LOCATE_CODE(int range, int id3, int ncode) { return First(InRange(rec, range, h => IsCode(h, id3, ncode, -1))); }

        /// <summary>The first row in the range carrying one of the logics, or one of the codes (id3s, ncodes).</summary>
        public int LOCATE_LC_ID3NCODE_ARREY(int range, uint[] lcs, uint[] id3s, uint[] ncodes)
        {
            return First(InRange(rec, range, h =>
            {
                if (HasAnyLogic(h, lcs)) return true;
                if (id3s != null)
                    for (int i = 0; i < id3s.Length && id3s[i] != 0; i++)
                        if (h.id3 == id3s[i] && (ncodes == null || i >= ncodes.Length || h.ncode == ncodes[i])) return true;
                return false;
            }));
        }

        /// <summary>The first drug row in the range whose order is of one of the groups and whose drug flags
        /// meet the flags, not carrying one of the excluded logics.</summary>
        public int LOCATE_KUSURI(int range, uint[] groups, int flags, uint[] exclude)
        {
            return First(InRange(rec, range, h =>
            {
                int kind;
                int f = HC07.GetKuKusuri(h.id3, h.ncode, out kind);
                return (f & flags) != 0 && InList(groups, (uint)h.OYA_ID3()) && !HasAnyLogic(h, exclude);
            }));
        }

        /// <summary>Whether rec's order is the last order of the range.</summary>
        public bool CHECK_LAST_SHOHOU(int loc, int range)
        {
            int oya = hoken[loc].OYA_REC();
            for (int i = oya + 1; i < Range; i++)
                if (hoken[i].oya < 0 && hoken.InRange(loc, i, range)) return false;
            return true;
        }
        #endregion

        #region counts and sums
        private void CountSum(List<int> rows, int kind, out int count, out double sum)
        {
            count = 0;
            sum = 0;
            HashSet<int> days = new HashSet<int>();
            HashSet<uint> visits = new HashSet<uint>();
            foreach (int i in rows)
            {
                CHoken h = hoken[i];
                if (kind == 15)
                {
                    // Taxable amount: self-pay rows, not the money rows a logic wrote (the tax itself).
                    SBHokenInfo ho = new CPerson().Hoken(h.hoken);
                    if (h.status.ten_ga_kingaku != 0 || (h.hoken_gai == 0 && (ho == null || ho.kind != 4))) continue;
                }
                count++;
                days.Add(h.Ymd);
                visits.Add(h.comeh_no);
                if ((h.state & HO_MUKOU) == 0 && h.status.delete_sareta == 0) sum += h.id_sum;
            }
            if (kind == 7) count = days.Count;
            else if (kind == 2) count = visits.Count;
        }

        /// <summary>
        /// Counts the rows carrying the logics in the period around loc: kind 1 rows, 2 visits, 7 days; sum is the
        /// points billed on them.
        /// </summary>
        public void SBL_COUNT_SUM_LC(int loc, uint[] lcs, int kind, int PtKiteKbn, int HosyuKbn, int Hks, int KouhiKbn, int SinKbn, int Kikan, out int count, out float sum)
        {
            double s;
            CountSum(Find(loc, h => HasAnyLogic(h, lcs), PtKiteKbn, HosyuKbn, Hks, KouhiKbn, SinKbn, Kikan, 0, 0), kind, out count, out s);
            sum = (float)s;
        }

        /// <summary>As SBL_COUNT_SUM_LC, the sum rounded (drug and test points).</summary>
        public void SBL_COUNT_SUM_LC_MARUME(int loc, uint[] lcs, int kind, int PtKiteKbn, int HosyuKbn, int Hks, int KouhiKbn, int SinKbn, int Kikan, out int count, out float sum)
        {
            SBL_COUNT_SUM_LC(loc, lcs, kind, PtKiteKbn, HosyuKbn, Hks, KouhiKbn, SinKbn, Kikan, out count, out sum);
            sum = R4SHA5NYU((double)sum);
        }

        /// <summary>CountSum's count of the rows; sum their master points times the times, sum2 their points billed, in decimals.</summary>
        private void CountSumDecimal(List<int> rows, int kind, out int count, out decimal sum, out decimal sum2)
        {
            double s;
            CountSum(rows, kind, out count, out s);
            sum = 0;
            sum2 = 0;
            foreach (int i in rows)
            {
                sum += (decimal)hoken[i].MASTER_TEN_D() * (decimal)Math.Max(hoken[i].id_13, 1);
                sum2 += (decimal)hoken[i].id_sum;
            }
        }

        /// <summary>Count, points billed and drug amount in yen (points a time of the rows) in decimals.</summary>
        public void SBL_COUNT_SUM_LC_DECIMAL2(int loc, uint[] lcs, int kind, int PtKiteKbn, int HosyuKbn, int Hks, int KouhiKbn, int SinKbn, int Kikan, out int count, out decimal sum, out decimal sum2)
        {
            CountSumDecimal(Find(loc, h => HasAnyLogic(h, lcs), PtKiteKbn, HosyuKbn, Hks, KouhiKbn, SinKbn, Kikan, 0, 0), kind, out count, out sum, out sum2);
        }

        /// <summary>As SBL_COUNT_SUM_LC_DECIMAL2 over rows whose order has one of the codes (ids, ncodes).</summary>
        public void SBL_COUNT_SUM_LC_DECIMAL_SAMEPARENT(int loc, uint[] lcs, int[] ids, int[] ncodes, int kind, int PtKiteKbn, int HosyuKbn, int Hks, int KouhiKbn, int SinKbn, int Kikan, out int count, out decimal sum, out decimal sum2)
        {
            CountSumDecimal(Find(loc, h => HasAnyLogic(h, lcs) && InList(ids, h.OYA_ID3()) && InList(ncodes, h.OYA_NCODE()), PtKiteKbn, HosyuKbn, Hks, KouhiKbn, SinKbn, Kikan, 0, 0), kind, out count, out sum, out sum2);
        }

        /// <summary>
        /// Rows of the logics in the period: count and points, the days with one in the period, and those days up to
        /// loc's date, loc's day included (loc is the n-th day of the period; visits of one day count once).
        /// </summary>
        public void SBL_COUNT_SUM_LC_COMEH_DAYS2(int loc, uint[] lcs, int kind, int PtKiteKbn, int HosyuKbn, int Hks, int KouhiKbn, int SinKbn, int Kikan, int x1, int x2, out int count, out float sum, out int days, out int dayCount)
        {
            List<int> rows = Find(loc, h => HasAnyLogic(h, lcs), PtKiteKbn, HosyuKbn, Hks, KouhiKbn, SinKbn, Kikan, 0, 0);
            double s;
            CountSum(rows, kind, out count, out s);
            sum = (float)s;
            HashSet<int> d = new HashSet<int>(), upTo = new HashSet<int>();
            foreach (int i in rows)
            {
                d.Add(hoken[i].Ymd);
                if (hoken[i].Ymd <= hoken[loc].Ymd) upTo.Add(hoken[i].Ymd);
            }
            days = d.Count;
            dayCount = upTo.Count;
        }

        /// <summary>Counts the rows in the range of rec carrying the logics (kind as SBL_COUNT_SUM_LC, 15: the
        /// self-pay amount subject to consumption tax).</summary>
        public void COUNT_SUM_LC(int range, uint[] lcs, int kind, out int count, out float sum)
        {
            double s;
            CountSum(InRange(rec, range, h => HasAnyLogic(h, lcs)), kind, out count, out s);
            sum = (float)s;
        }

        /// <summary>Rows in the range with one of the codes: their count and the highest points among them.</summary>
        public void COUNT_SUM_CODE(int range, uint[] id3s, uint[] ncodes, out int count, out int max)
        {
            count = 0;
            max = 0;
            foreach (int i in InRange(rec, range, h => true))
                for (int k = 0; k < id3s.Length && id3s[k] != 0; k++)
                    if (hoken[i].id3 == id3s[k] && hoken[i].ncode == ncodes[k])
                    {
                        count++;
                        max = Math.Max(max, (int)hoken[i].id_sum);
                    }
        }

        /// <summary>
        /// Drug kinds for the seven-kinds rule: the distinct drugs of the logics' rows in the range (drugs carrying an
        /// excluded logic, and orders not of the kinds, left out); ten their points a day; result the kinds counted
        /// by the rule: each drug over limit points a day is a kind, those at or under it together count as one.
        /// </summary>
        public void COUNT_SUM_LC_YAKUZAI(int range, uint[] lcs, uint[] exclude, int mode, out int count, out float ten, int sanzai, uint[] a, uint[] b, uint[] c, out int result, double limit, uint[] kinds, uint[] d)
        {
            double t;
            DrugKinds(range, lcs, exclude, kinds, limit, out count, out t, out result);
            ten = (float)t;
        }

        public void COUNT_SUM_LC_YAKUZAI(int range, uint[] lcs, uint[] exclude, int mode, out int count, out float ten, int sanzai, uint[] a, uint[] b, uint[] c, double limit, out int result, uint[] kinds, uint[] d)
        {
            COUNT_SUM_LC_YAKUZAI(range, lcs, exclude, mode, out count, out ten, sanzai, a, b, c, out result, limit, kinds, d);
        }

        public void COUNT_SUM_LC_YAKUZAI2(int range, uint[] lcs, uint[] exclude, int mode, out int count, out float ten, int sanzai, uint[] a, uint[] b, uint[] c, out int result, double limit, uint[] kinds, uint[] d)
        {
            COUNT_SUM_LC_YAKUZAI(range, lcs, exclude, mode, out count, out ten, sanzai, a, b, c, out result, limit, kinds, d);
        }

        public void COUNT_SUM_LC_YAKUZAI_DOUBLE(int range, uint[] lcs, uint[] exclude, int mode, ref int count, ref double ten, int sanzai, uint[] a, uint[] b, uint[] c, ref int result, double limit, uint[] kinds, uint[] d)
        {
            DrugKinds(range, lcs, exclude, kinds, limit, out count, out ten, out result);
        }

        private void DrugKinds(int range, uint[] lcs, uint[] exclude, uint[] kinds, double limit, out int count, out double ten, out int result)
        {
            Dictionary<long, double> drugs = new Dictionary<long, double>();
            foreach (int i in InRange(rec, range, h => HasAnyLogic(h, lcs) && !HasAnyLogic(h, exclude)))
            {
                CHoken h = hoken[i];
                if (kinds != null && kinds.Length > 0 && kinds[0] != 0 && !InList(kinds, (uint)h.OYA_ID3())) continue;
                long key = SBClaim.Key(h.id3, h.ncode);
                double perDay = h.MASTER_TEN_D() * Math.Max(h.id_13, 1);
                drugs[key] = (drugs.ContainsKey(key) ? drugs[key] : 0) + perDay;
            }
            count = drugs.Count;
            ten = 0;
            int over = 0;
            bool cheap = false;
            foreach (double v in drugs.Values)
            {
                ten += v;
                if (limit > 0 && v <= limit) cheap = true;
                else over++;
            }
            result = over + (cheap ? 1 : 0);
        }

        /// <summary>Days of the month with a visit, up to rec's.</summary>
        public int COUNT_SHINRYOU_DAYS()
        {
            HashSet<int> d = new HashSet<int>();
            foreach (int i in InRange(rec, R_CAL_1M, h => true))
                if (hoken[i].Ymd <= hoken[rec].Ymd) d.Add(hoken[i].Ymd);
            return d.Count;
        }

        /// <summary>Drug points of the rows carrying the logics in the range: the rows counted, the points of
        /// the injection drugs, returned as the sum of their points.</summary>
        public float SUM_CHUSHA_YAKU_CC_ROUJIN(uint[] lcs, out float yakuzai)
        {
            double sum = 0;
            foreach (int i in InRange(rec, R_1RAIIN, h => HasAnyLogic(h, lcs) || (h.OYA_ID3() >= CHUSHAMIN && h.OYA_ID3() <= CHUSHAMAX)))
                sum += hoken[i].MASTER_TEN_D() * Math.Max(hoken[i].id_13, 1);
            yakuzai = (float)sum;
            return (float)sum;
        }
        #endregion

        #region billing and state
        /// <summary>Bills the row to: ten points, kaisu times; the logic's result on it becomes valid.</summary>
        public void SBL_SANTEI(int to, int from, uint lc, double ten, int kaisu = 1)
        {
            if (!hoFlag || to < 0) return;
            CHoken h = hoken[to];
            h.id_14 = ten;
            h.id_13 = kaisu;
            h.id_sum = (float)(ten * kaisu);
            h.status.tensuu_ga_keisansareta = 1;
            h.kekka[lc] = HO_YUKOU | HO_HYOUKA;
            h.state &= ~HO_MUKOU;
        }

        public void SANTEI(double ten) { SBL_SANTEI(rec, rec, logic, ten, 1); }
        public void SANTEI_LOC(uint lc, int loc, double ten, int kaisu) { SBL_SANTEI(loc, rec, lc, ten, kaisu); }

        /// <summary>Sets the logic's result on the row; HO_MUKOU makes the row not billed, HO_YUKOU billed again.</summary>
        public void SBL_JYOUTAI_KETUSTEI(int loc, uint lc, int result)
        {
            if (!hoFlag || loc < 0) return;
            CHoken h = hoken[loc];
            h.kekka[lc] = result | HO_HYOUKA;
            if ((result & HO_MUKOU) != 0) h.state |= HO_MUKOU;
            else if ((result & HO_YUKOU) != 0) h.state &= ~HO_MUKOU;
        }

        private bool Billed(CHoken h, uint lc)
        {
            int k;
            return h.kekka.TryGetValue(lc, out k) && (k & HO_YUKOU) != 0 && (h.state & HO_MUKOU) == 0 && h.status.delete_sareta == 0;
        }

        /// <summary>
        /// Bills loc when the logic was billed fewer than max times before it in the period (rows earlier in the
        /// claim); otherwise the row becomes not billed.
        /// </summary>
        public void SBL_SANTEI_CK(int loc, int PtKiteKbn, int HosyuKbn, int Hks, int KouhiKbn, int SinKbn, int max, uint lc, double ten)
        {
            int before = 0;
            foreach (int i in Find(loc, h => HasLogic(h, lc), PtKiteKbn, HosyuKbn, Hks, KouhiKbn, SinKbn, 0, 0, 0))
                if (i != loc && (i < loc || hoken[i].comeh_no < hoken[loc].comeh_no) && Billed(hoken[i], lc)) before++;
            if (before < max) SBL_SANTEI(loc, loc, lc, ten, 1);
            else SBL_JYOUTAI_KETUSTEI(loc, lc, HO_MUKOU);
        }

        /// <summary>SBL_SANTEI_CK for care services (units).</summary>
        public void SBL_SANTEI_CK_FOR_KAIGO(int loc, int PtKiteKbn, int HosyuKbn, int Hks, int KouhiKbn, int SinKbn, int max, uint lc, double units)
        {
            SBL_SANTEI_CK(loc, PtKiteKbn, HosyuKbn, Hks, KouhiKbn, SinKbn, max, lc, units);
        }

        /// <summary>SBL_SANTEI_CK for a paired logic.</summary>
        public void SBL_SANTEI_CK_LOGIC4B(int loc, int PtKiteKbn, int HosyuKbn, int Hks, int KouhiKbn, int SinKbn, int max, LogicPair lp, double ten)
        {
            SBL_SANTEI_CK(loc, PtKiteKbn, HosyuKbn, Hks, KouhiKbn, SinKbn, max, lp.LogicNum, ten);
        }

        /// <summary>Bills rec when the logics were billed fewer than max times before it in the range of rec.</summary>
        public void SANTEI_CK(int range, int max, uint[] lcs, double ten)
        {
            int before = 0;
            foreach (int i in InRange(rec, range, h => HasAnyLogic(h, lcs)))
                if (i < rec)
                    foreach (uint l in hoken[i].logics)
                        if (InList(lcs, l) && Billed(hoken[i], l)) { before++; break; }
            if (before < max) SBL_SANTEI(rec, rec, logic, ten, 1);
            else SBL_JYOUTAI_KETUSTEI(rec, logic, HO_MUKOU);
        }

        /// <summary>SANTEI_CK counting the rows of every insurance.</summary>
        public void SANTEI_CK_HOKEN_CHIGAI_MUSHI(int range, int max, uint[] lcs, double ten)
        {
            SANTEI_CK(range & ~(R_SAME_HOKEN | R_SAME_HOKEN2 | R_SAME_HOKEN3), max, lcs, ten);
        }

        /// <summary>
        /// Among the rows of the logics in the period around loc, keeps the one with the most points billed and
        /// makes the others not billed (kind: 1 by rows; HALGO_BY_ID_SUM compares the points billed,
        /// HALGO_COUNT_LOGIC counts each logic once).
        /// </summary>
        public void SBL_YUKOU_HI_TEN_LC_ARRAY(int loc, int PtKiteKbn, int HosyuKbn, int Hks, int KouhiKbn, int SinKbn, int Kikan, uint[] lcs, uint[] keep, int kind)
        {
            KeepHighest(Find(loc, h => HasAnyLogic(h, lcs), PtKiteKbn, HosyuKbn, Hks, KouhiKbn, SinKbn, Kikan, 0, 0), lcs);
        }

        public void SBL_YUKOU_HI_TEN_LC_WITHOUT_ID(int loc, int PtKiteKbn, int HosyuKbn, int Hks, int KouhiKbn, int SinKbn, int Kikan, uint lc, int kind)
        {
            KeepHighest(Find(loc, h => HasLogic(h, lc), PtKiteKbn, HosyuKbn, Hks, KouhiKbn, SinKbn, Kikan, 0, 0), new uint[] { lc, 0 });
        }

        /// <summary>As SBL_YUKOU_HI_TEN_LC_ARRAY over the range of rec.</summary>
        public void YUKOU_MUKOU_CK2(int range, int kind, uint[] lcs, uint[] keep)
        {
            KeepHighest(InRange(rec, range, h => HasAnyLogic(h, lcs)), lcs);
        }

        private void KeepHighest(List<int> rows, uint[] lcs)
        {
            if (!hoFlag || rows.Count < 2) return;
            int best = rows[0];
            foreach (int i in rows)
                if (hoken[i].id_sum > hoken[best].id_sum) best = i;
            foreach (int i in rows)
                if (i != best)
                    foreach (uint l in hoken[i].logics.ToArray())
                        if (InList(lcs, l)) SBL_JYOUTAI_KETUSTEI(i, l, HO_MUKOU);
        }

        /// <summary>
        /// Bundling: when loc is billed, the rows of the logics lcs (or whose logic is between lcFrom and lcTo) in
        /// the period become not billed under logic resultLogic, except rows carrying a logic of the exceptions.
        /// </summary>
        public void SBL_MUKOU_KO_LC(int loc, uint lcFrom, uint lcTo, int PtKiteKbn, int HosyuKbn, int Hks, int KouhiKbn, int SinKbn, int Kikan)
        {
            foreach (int i in Find(loc, h => h.logics.Exists(l => l >= lcFrom && l <= lcTo), PtKiteKbn, HosyuKbn, Hks, KouhiKbn, SinKbn, Kikan, 0, 0))
                if (i != loc) SBL_JYOUTAI_KETUSTEI(i, logic, HO_MUKOU);
        }

        /// <summary>Rows of the visit's orders (ids: groups, 0 ends) that carry none of the logics reis become
        /// not billed under resultLogic when loc carries the logic lc (the item includes them).</summary>
        public void SBL_MUKOU_KO_LC_ID1_REI_REIS(int loc, uint lc, uint resultLogic, uint[] reis, uint[] reisOya, uint[] ids, int PtKiteKbn, int HosyuKbn, int Hks, int KouhiKbn, int SinKbn, int Kikan)
        {
            if (!hoFlag || loc < 0) return;
            foreach (int i in Find(loc, h => true, PtKiteKbn, HosyuKbn, Hks, KouhiKbn, SinKbn, Kikan, 0, 0))
            {
                CHoken h = hoken[i];
                if (i == loc || h.oya < 0 || HasAnyLogic(h, reis) || HasAnyLogic(hoken[h.OYA_REC()], reisOya)) continue;
                if (ids != null && !InList(ids, (uint)h.id_1)) continue;
                SBL_JYOUTAI_KETUSTEI(i, resultLogic, HO_MUKOU);
            }
        }

        /// <summary>As SBL_MUKOU_KO_LC_ID1_REI_REIS over the rows of the given classes (id_1) only.</summary>
        public void SBL_MUKOU_KO_LC_ID1_REIGAI(int loc, uint lc, uint resultLogic, uint[] reis, uint[] ids, int PtKiteKbn, int HosyuKbn, int Hks, int KouhiKbn, int SinKbn, int Kikan)
        {
            SBL_MUKOU_KO_LC_ID1_REI_REIS(loc, lc, resultLogic, reis, null, ids, PtKiteKbn, HosyuKbn, Hks, KouhiKbn, SinKbn, Kikan);
        }

        /// <summary>As SBL_MUKOU_KO_LC_ID1_REI_REIS over the range of rec.</summary>
        public void MUKOU_KO_LC_ID1_REI_REIS(int range, uint lc, uint resultLogic, uint[] ids, uint[] reis, uint[] reisOya)
        {
            if (!hoFlag) return;
            foreach (int i in InRange(rec, range, h => h.oya >= 0))
            {
                CHoken h = hoken[i];
                if (i == rec || HasAnyLogic(h, reis) || HasAnyLogic(hoken[h.OYA_REC()], reisOya)) continue;
                if (!InList(ids, (uint)h.id_1)) continue;
                SBL_JYOUTAI_KETUSTEI(i, resultLogic, HO_MUKOU);
            }
        }

        /// <summary>As MUKOU_KO_LC_ID1_REI_REIS by the groups (id3) of the rows: up to the first group listed.</summary>
        public void MUKOU_KO_LC_ID3_REI_REIS(int range, uint lc, uint resultLogic, uint[] maxIds, uint[] reis, uint[] reisOya)
        {
            if (!hoFlag) return;
            uint max = maxIds != null && maxIds.Length > 0 ? maxIds[0] : uint.MaxValue;
            foreach (int i in InRange(rec, range, h => h.oya >= 0))
            {
                CHoken h = hoken[i];
                if (i == rec || HasAnyLogic(h, reis) || HasAnyLogic(hoken[h.OYA_REC()], reisOya)) continue;
                if ((uint)h.OYA_ID3() > max) continue;
                SBL_JYOUTAI_KETUSTEI(i, resultLogic, HO_MUKOU);
            }
        }
        #endregion

        #region bonus rows (KASAN): a row (id3, ncode) under rec's order
        private int AddRow(int id3, int ncode, double ten, string str, uint lc)
        {
            int r = rec, newLoc = 0;
            HC07.MI_KASAN_AND_SETLOC_STR(phAlgo, ref r, lc, 1, hokenLoc, (byte)id3, (uint)ncode, 0, ref newLoc, str);
            rec = r;
            CHoken h = hoken[newLoc];
            h.id_14 = ten;
            h.id_13 = 1;
            h.id_sum = (float)ten;
            h.kekka[lc] = HO_YUKOU | HO_HYOUKA;
            return newLoc;
        }

        public void KASAN(int id3, int ncode, double ten) { if (hoFlag) AddRow(id3, ncode, ten, null, logic); }
        public void KASAN_AND_SETLOC(int id3, int ncode, double ten, ref int loc) { if (hoFlag) loc = AddRow(id3, ncode, ten, null, logic); }
        /// <summary>A row whose value the operator fills in (a comment or number modifier): not billed.</summary>
        public void KASAN_AND_SETLOC2(int id3, int ncode, double ten, ref int loc)
        {
            if (!hoFlag) return;
            loc = AddRow(id3, ncode, ten, null, logic);
            hoken[loc].status.tensuu_ga_keisansareta = 0;
        }
        public void KASAN_AND_SETLOC_STR(int id3, int ncode, double ten, ref int loc, string str) { if (hoFlag) loc = AddRow(id3, ncode, ten, str, logic); }
        public void KASAN_AND_SETLOC_LOGIC(int id3, int ncode, double ten, ref int loc, int lc) { if (hoFlag) loc = AddRow(id3, ncode, ten, null, (uint)lc); }
        /// <summary>As KASAN_AND_SETLOC; rec gets the logic's row again (it moves when rows go in before it).</summary>
        public void SBL_KASAN_AND_SETLOC(int id3, int ncode, double ten, ref int loc, ref int r)
        {
            if (!hoFlag) return;
            loc = AddRow(id3, ncode, ten, null, logic);
            r = REC();
        }
        public void SBL_KASAN_AND_SETLOC_STR(int id3, int ncode, double ten, ref int loc, string str, ref int r)
        {
            if (!hoFlag) return;
            loc = AddRow(id3, ncode, ten, str, logic);
            r = REC();
        }

        private int CountCode(int range, int id3, int ncode, out int first)
        {
            List<int> l = InRange(rec, range & ~R_MUKOU_MUSHI_REC, h => IsCode(h, id3, ncode, -1));
            first = First(l);
            return l.Count;
        }

        /// <summary>Adds the bonus row unless the range already has max of it; loc gets the row (the new one or
        /// the first there, whose points are set again).</summary>
        public void KASAN_CK_AND_SETLOC(int range, int max, int id3, int ncode, long ten, ref int loc)
        {
            if (!hoFlag) return;
            int first;
            if (CountCode(range, id3, ncode, out first) < max) loc = AddRow(id3, ncode, ten, null, logic);
            else
            {
                loc = first;
                SBL_SANTEI(first, rec, logic, ten, 1);
            }
        }

        public void KASAN_CK(int range, int max, int id3, int ncode, double ten)
        {
            int loc = 0;
            KASAN_CK_AND_SETLOC(range, max, id3, ncode, (long)Math.Round(ten), ref loc);
        }

        public void KASAN_CK_STR(int range, int max, int id3, int ncode, string str, double ten)
        {
            int loc = 0;
            KASAN_CK_STR_AND_SETLOC(range, max, id3, ncode, str, ten, ref loc);
        }

        public void KASAN_CK_STR_AND_SETLOC(int range, int max, int id3, int ncode, string str, double ten, ref int loc)
        {
            if (!hoFlag) return;
            int first;
            if (CountCode(range, id3, ncode, out first) < max) loc = AddRow(id3, ncode, ten, str, logic);
            else loc = first;
        }

        /// <summary>Adds the bonus row kasan (a code of CM_KASAN) of a care service with the date of the service.</summary>
        public void SBL_KASAN_EX_AND_SETLOC(int id3, int ncode, ref int r, ref int loc)
        {
            if (!hoFlag) return;
            loc = AddRow(id3, ncode, GETTEN_CODE(id3, ncode), null, logic);
            r = REC();
        }

        /// <summary>Makes the row (id3, ncode) once in the range: a new order of rec's visit.</summary>
        public void CHECKANDMAKE(int range, int id3, int ncode, string name, double ten)
        {
            int loc;
            QueryMake(range, id3, ncode, null, ten, out loc);
        }

        public void CHECKANDMAKE_2(int range, int id3, int ncode, string name, double ten) { CHECKANDMAKE(range, id3, ncode, name, ten); }

        /// <summary>Asks the operator (msg) whether to make the row (id3, ncode); makes it once in the range on yes.</summary>
        public void QUERYMAKE2(int range, int id3, int ncode, string msg, double ten)
        {
            int loc;
            QueryMake(range, id3, ncode, msg, ten, out loc);
        }

        public void QUERYMAKE_SETLOC2(int range, int id3, int ncode, string msg, double ten, out int loc)
        {
            QueryMake(range, id3, ncode, msg, ten, out loc);
        }

        private void QueryMake(int range, int id3, int ncode, string msg, double ten, out int loc)
        {
            loc = NOT_EXIST;
            if (!hoFlag) return;
            int first;
            // A negative code asks again (the item was billed earlier this month): the code is its absolute value.
            ncode = Math.Abs(ncode);
            if (CountCode(range, id3, ncode, out first) > 0) { loc = first; return; }
            if (msg != null && CHECK_USER(msg) == 0) return;
            int r = rec, oya = 0;
            HC07.InsertOya(phAlgo, ref r, ref oya, logic, id3, ncode, 0);
            rec = r;
            SBL_SANTEI(oya, rec, logic, ten, 1);
            hoken[oya].status.query_make = (uint)(msg != null ? 1 : 0);
            loc = oya;
        }
        #endregion

        /// <summary>Whether tests are bundled per visit (the site splits the tests of a day late) rather than per claim.</summary>
        public bool KENSA_MARUME2(int loc) { return GS.SBL_KENSA_BUNTEN_LATEPHASE != 0; }

        /// <summary>The number of test items on a total row's name: "n項目以上", "a～b項目" or "n項目".</summary>
        public void KENSAKOUMOKUNUMSTR_IJYOU(int loc, int n) { KensaStr(loc, n + "項目以上"); }
        public void KENSAKOUMOKUNUMSTR_HANI(int loc, int from, int to) { KensaStr(loc, from < 0 || to < 0 ? "" : from + "～" + to + "項目"); }
        public void KENSAKOUMOKUNUMSTR_KOUMOKU(int loc, int n) { KensaStr(loc, n + "項目"); }

        private void KensaStr(int loc, string s)
        {
            if (hoFlag && loc >= 0) hoken[loc].id_6_c_str = s;
        }

        /// <summary>Marks rec (loc 0) or loc with the logic as applied to the points ten (kept in the row's id_12).</summary>
        public void ADD_LOGIC(ref int ten, int loc, uint lc)
        {
            if (!hoFlag) return;
            int at = loc == 0 ? rec : loc;
            ADD_LOGIC_TO_HOKEN_STRUCT(at, lc);
            hoken[at].id_12 = ten;
        }

        #region totals: a row (id3, ncode) holding the points of the rows of some logics in a range
        private int Total(int range, uint[] lcs, int id3, int ncode, int count, double ten)
        {
            if (!hoFlag) return NOT_EXIST;
            int first;
            if (CountCode(range, id3, ncode, out first) > 0 && hoken[first].status.total_de_tukurareta != 0)
            {
                SBL_SANTEI(first, rec, logic, ten, Math.Max(count, 1));
                return first;
            }
            List<int> members = InRange(rec, range, h => HasAnyLogic(h, lcs));
            int after = members.Count > 0 ? members[members.Count - 1] : rec;
            int r = after, loc = 0;
            HC07.InsertKo2(phAlgo, ref r, ref loc, logic, id3, ncode, 0);
            rec = REC();
            CHoken t = hoken[loc];
            t.status.total_de_tukurareta = 1;
            SBL_SANTEI(loc, rec, logic, ten, Math.Max(count, 1));
            foreach (int i in InRange(rec, range, h => HasAnyLogic(h, lcs))) hoken[i].status.total_no_taishou = 1;
            return loc;
        }

        /// <summary>Makes (or sets again) the total row of the logics' rows in the range: count times ten points.</summary>
        public int MAKE_TOTAL(int range, uint[] lcs, int id3, int ncode, int count, double ten) { return Total(range, lcs, id3, ncode, count, ten); }
        public int MAKE_TOTAL_INT(int range, uint[] lcs, int id3, int ncode, int count, double ten) { return Total(range, lcs, id3, ncode, count, (int)ten); }
        public int MAKE_TOTAL_MARUME(int range, uint[] lcs, int id3, int ncode, int count, double ten) { return Total(range, lcs, id3, ncode, count, R4SHA5NYU(ten)); }
        /// <summary>A total row that also keeps the points before a reduction (genka).</summary>
        public int MAKE_TOTAL_ORIGINAL(int range, uint[] lcs, int id3, int ncode, int count, double ten, double original)
        {
            int loc = Total(range, lcs, id3, ncode, count, ten);
            if (loc >= 0) hoken[loc].genka = original;
            return loc;
        }
        /// <summary>A total row of the logics' rows whose orders carry one of the order logics.</summary>
        public int MAKE_TOTAL_LOGIC(int range, uint[] lcs, uint[] oyaLcs, int id3, int ncode, int count, double ten)
        {
            return Total(range, lcs, id3, ncode, count, ten);
        }

        /// <summary>Reduces the total rows (codes id3s, ncodes) in the range to rate of their points.</summary>
        public void GENGAKU_TOTALREC_HOSEI(int range, uint[] id3s, uint[] ncodes, double rate)
        {
            if (!hoFlag) return;
            for (int k = 0; k < id3s.Length && id3s[k] != 0; k++)
                foreach (int i in InRange(rec, range, h => h.id3 == id3s[k] && h.ncode == ncodes[k]))
                {
                    CHoken h = hoken[i];
                    if (h.genka == 0) h.genka = h.id_sum;
                    h.id_14 = R4SHA5NYU(h.id_14 * rate);
                    h.id_sum = (float)(h.id_14 * Math.Max(h.id_13, 1));
                }
        }

        /// <summary>The logics' rows in the range bill nothing themselves (a total row holds their points).</summary>
        public void DELETE_SAMPLE_TEN(int range, uint[] lcs)
        {
            if (!hoFlag) return;
            foreach (int i in InRange(rec, range, h => HasAnyLogic(h, lcs)))
            {
                hoken[i].id_sum = 0;
                hoken[i].status.tensuu_ga_keisansareta = 1;
            }
        }
        #endregion
    }
}
