// Stand-in for the SB receipt engine (SailBoatLib): the object the host hands to a logic's Init, implementing the
// engine interfaces over the claims it holds (one handle a claim). It does the host's part too: Calculate runs
// logics over a claim's rows in phase order, as the engine calls CalcHP for each row carrying a logic.
using System;
using System.Collections.Generic;
using System.Reflection;

namespace SailBoatLib
{
    public class SBEngine : ISBLFunction, IMCINF01, IMCINF03, IMCINF04, IMCINF07, IGBINF01
    {
        private static readonly Dictionary<int, SBClaim> claims = new Dictionary<int, SBClaim>();
        private static int nextHandle = 1;

        /// <summary>The claim whose logic runs now (CHokenPtr and CPerson built without a handle read it).</summary>
        public static SBClaim CurrentClaim { get; private set; }

        public static SBClaim Claim(int phAlgo) { return claims[phAlgo]; }

        /// <summary>Registers a claim; the handle the logics get as AlgoHandle.</summary>
        public int Open(SBClaim claim)
        {
            int h = nextHandle++;
            claims[h] = claim;
            CurrentClaim = claim;
            return h;
        }

        /// <summary>
        /// The host's part: creates each logic by its name (its full class name) from the assembly, hands it this
        /// engine in Init, and calls CalcHP for every row carrying one of the logic's numbers (GetLogicsHP), logics
        /// in SBPhase order, then the calls they put off (DeferCall). Rows a logic made are not run again.
        /// </summary>
        public void Calculate(int phAlgo, Assembly logics, params string[] names)
        {
            List<object> made = new List<object>();
            foreach (string n in names)
            {
                object o = logics.CreateInstance(n);
                if (o == null) throw new ArgumentException("no logic " + n);
                made.Add(o);
            }
            Calculate(phAlgo, made.ToArray());
        }

        /// <summary>
        /// The same for logics the host made itself (and handed what they need besides the engine, as 018's
        /// SBAddCmt gets the master database in InitOlemas). A logic of number 0 ("0-0", SBAddCmt) belongs to no
        /// row: it is called once for the claim, on its first row.
        /// </summary>
        public void Calculate(int phAlgo, params object[] logics)
        {
            SBClaim claim = Claim(phAlgo);
            CurrentClaim = claim;
            List<object> made = new List<object>(logics);
            foreach (object o in made)
                Call(o, "Init", new object[] { new object[] { this } });
            made.Sort((a, b) => ((short)Call(a, "SBPhase")).CompareTo((short)Call(b, "SBPhase")));
            foreach (object o in made)
            {
                claim.Phase = (short)Call(o, "SBPhase");
                RunOver(phAlgo, o, (uint[])Call(o, "GetLogicsHP"));
            }
            for (int k = 0; k < claim.Deferred.Count; k++)
            {
                int[] d = claim.Deferred[k];
                inDefer = 1;
                foreach (object o in made)
                    if (Array.IndexOf((uint[])Call(o, "GetLogicsHP"), (uint)d[2]) >= 0)
                        Call(o, "CalcHP", new object[] { phAlgo, d[0], d[2], 1 });
                inDefer = 0;
            }
        }

        private void RunOver(int phAlgo, object logic, uint[] numbers)
        {
            SBClaim claim = Claim(phAlgo);
            List<uint> mine = new List<uint>(numbers);
            if (mine.Contains(0) && claim.Rows.Count > 0)
            {
                claim.AlgoRec = 0;
                Call(logic, "CalcHP", new object[] { phAlgo, 0, 0, 1 });
                return;
            }
            for (int i = 0; i < claim.Rows.Count; i++)
            {
                CHoken h = claim.Rows[i];
                if (h.status.make_de_tukurareta != 0) continue;
                foreach (uint l in h.logics.ToArray())
                {
                    if (!mine.Contains(l & 0xffff) && !mine.Contains(l)) continue;
                    claim.AlgoRec = i;
                    Call(logic, "CalcHP", new object[] { phAlgo, i, (int)l, 1 });
                    i = claim.IndexOf(h);
                }
            }
        }

        private static object Call(object o, string method, object[] args = null)
        {
            try
            {
                return o.GetType().InvokeMember(method, BindingFlags.InvokeMethod | BindingFlags.Public | BindingFlags.Instance, null, o, args);
            }
            catch (TargetInvocationException e)
            {
                System.Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(e.InnerException).Throw();
                throw;
            }
        }

        private int inDefer;

        private SBClaim C(int phAlgo) { SBClaim c = Claim(phAlgo); CurrentClaim = c; return c; }

        // ---- ISBLFunction ----
        public int MI_SBL_GET_RANGE(int phAlgo) { return C(phAlgo).Rows.Count; }

        public int MI_SBL_GET_RONRI_KEKKA(int phAlgo, int loc, uint logic)
        {
            SBClaim c = C(phAlgo);
            int k;
            if (loc < 0 || loc >= c.Rows.Count) return 0;
            return c.Rows[loc].kekka.TryGetValue(logic, out k) ? k : 0;
        }

        public bool MI_SBL_HAS_DISEASE(int phAlgo, uint comeh, int flags)
        {
            foreach (SBDisease d in C(phAlgo).Diseases)
                if ((d.flags & flags) != 0 && d.fromComeh <= comeh && comeh <= d.toComeh) return true;
            return false;
        }

        public bool MI_SBL_HAS_HOKENSHURUI(int phAlgo, int kind)
        {
            foreach (SBHokenInfo h in C(phAlgo).Hokens)
                if (h.kind == kind) return true;
            return false;
        }

        public void MI_SBL_INSERT_NOREDO(int phAlgo, ref int rec, uint logic, ref int newLoc, int oyaId3, int oyaNcode, int id3, int ncode, int seq)
        {
            SBClaim c = C(phAlgo);
            CHoken at = c.Rows[rec];
            int oya = -1;
            for (int i = 0; i < c.Rows.Count; i++)
                if (c.Rows[i].oya < 0 && c.Rows[i].comeh_no == at.comeh_no && c.Rows[i].id3 == oyaId3 && c.Rows[i].ncode == oyaNcode) { oya = i; break; }
            c.AlgoRec = rec;
            if (oya < 0)
            {
                CHoken o = c.NewRow(at, oyaId3, oyaNcode, -1);
                o.status.make_de_tukurareta = 1;
                int p = c.EndOfVisit(at.comeh_no);
                c.Insert(p, o);
                oya = p;
                newLoc = p;
            }
            if (id3 != 0)
            {
                CHoken k = c.NewRow(c.Rows[oya], id3, ncode, oya);
                k.seq = (byte)seq;
                k.status.make_de_tukurareta = 1;
                if (!k.logics.Contains(logic)) k.logics.Add(logic);
                int p = c.EndOfOrder(oya);
                c.Insert(p, k);
                newLoc = p;
            }
            rec = c.AlgoRec;
        }

        public bool MI_SBL_IS_VALID(int phAlgo, int loc)
        {
            CHoken h = C(phAlgo).Rows[loc];
            return (h.state & 2) == 0 && h.status.delete_sareta == 0;
        }

        public int MI_SBL_GET_REC(int phAlgo) { return C(phAlgo).AlgoRec; }
        public void MI_SBL_SET_REC(int phAlgo, int loc) { C(phAlgo).AlgoRec = loc; }

        public int MI_SBL_SEARCH_BY_LC(int phAlgo, int loc, uint logic, int ptKiteKbn, int hosyuKbn, int hks, int kouhiKbn, int sinKbn, int kikan, int sikibetuRange, int listCount, int fukagetu, int nisugetu, ref Array locs)
        {
            List<int> found = new CHokenPtr(C(phAlgo)).Search(loc, h => h.logics.Contains(logic), ptKiteKbn, hosyuKbn, hks, kouhiKbn, sinKbn, kikan, fukagetu, nisugetu);
            locs = found.ToArray();
            return found.Count;
        }

        // ---- IMCINF01 ----
        public long MI_GET_KEISAN_DATE(int phAlgo, int loc) { return C(phAlgo).Rows[loc].Ymd; }

        public int MI_cm_search_abs(int phAlgo, int start, int end, ref int found, int id3, int ncode, uint comeh, int id4, int kind, int idKo)
        {
            SBClaim c = C(phAlgo);
            int first = -1;
            found = 0;
            for (int i = Math.Max(start, 0); i < end && i < c.Rows.Count; i++)
            {
                CHoken h = c.Rows[i];
                if (h.id3 == id3 && h.ncode == ncode && h.comeh_no == comeh && h.id_4 == id4 && h.id_ko == idKo)
                {
                    if (first < 0) first = i;
                    found++;
                }
            }
            return first;
        }

        // ---- IMCINF03 ----
        public double FI_cm_sum_shoteitenwrate(int phAlgo, int loc, double rate, double kasanCount)
        {
            SBClaim c = C(phAlgo);
            double sum = 0;
            for (int i = 0; i < c.Rows.Count; i++)
                if (i == loc || c.Rows[i].oya == loc)
                    sum += Math.Floor(c.Rows[i].MASTER_TEN_D() * rate + 0.5);
            return sum;
        }

        // ---- IMCINF04 ----
        public void MI_CHANGE_JIHI2(int phAlgo, int loc, short hoFlag, int totalLoc)
        {
            if (hoFlag == 0) return;
            SBClaim c = C(phAlgo);
            int jihi = c.Hokens.FindIndex(h => h.kind == 4);
            if (jihi < 0) { c.Hokens.Add(new SBHokenInfo { kind = 4 }); jihi = c.Hokens.Count - 1; }
            c.Rows[totalLoc].hoken = jihi;
        }

        public void MI_CHECKANDMAKE_HOKEN_CHIGAI_MUSHI_2(int phAlgo, int loc, uint logic, short hoFlag, int range, int id3, int ncode, string name, double ten)
        {
            if (hoFlag == 0) return;
            SBClaim c = C(phAlgo);
            CHokenPtr p = new CHokenPtr(c);
            for (int i = 0; i < c.Rows.Count; i++)
                if (c.Rows[i].id3 == id3 && c.Rows[i].ncode == ncode && p.InRange(loc, i, range & ~(SBRange.R_SAME_HOKEN | SBRange.R_SAME_HOKEN2 | SBRange.R_SAME_HOKEN3))) return;
            int newLoc = 0, r = loc;
            InsertOya(phAlgo, ref r, ref newLoc, logic, id3, ncode, 0);
            CHoken h = c.Rows[newLoc];
            h.id_14 = ten; h.id_13 = 1; h.id_sum = (float)ten;
            h.status.tensuu_ga_keisansareta = 1;
        }

        // ---- IMCINF07 ----
        public int CurrentPhase { get { return CurrentClaim.Phase; } }
        public int CurrentPhaseInDeferCall { get { return inDefer; } }

        public void DeferCall(int phAlgo, int logic, int deferredLogic, int phase)
        {
            SBClaim c = C(phAlgo);
            c.Deferred.Add(new int[] { c.AlgoRec, logic, deferredLogic, phase });
        }

        public object FI_GET_NUM_HOKEN(int phAlgo, int loc, int field)
        {
            CHoken h = C(phAlgo).Rows[loc];
            switch (field)
            {
                case (int)hokenLab.id_1: return h.id_1;
                case (int)hokenLab.id_9: return h.id_9;
                case (int)hokenLab.id_12: return h.id_12;
                case (int)hokenLab.COUNT: return h.id_13;
                case (int)hokenLab.id_14: return h.id_14;
                case (int)hokenLab.comment: return h.id_6_c_str;
            }
            object v;
            return h.fields.TryGetValue(field, out v) ? v : 0;
        }

        public uint FI_GET_NUM_HOKEN_STATUS(int phAlgo, int loc, uint field)
        {
            CHoken h = C(phAlgo).Rows[loc];
            if (field == 25) return h.status.delete_sareta;
            if (field == 24) return h.status.query_make;
            uint v;
            return h.statusNo.TryGetValue((int)field, out v) ? v : 0;
        }

        public void FI_GET_NUM_PERSON_HONAME_HOLOGIC(int phAlgo, int hokenIndex, ref Array logics)
        {
            SBClaim c = C(phAlgo);
            uint[] a = new uint[Math.Max(logics == null ? 0 : logics.Length, 10)];
            if (hokenIndex >= 0 && hokenIndex < c.Hokens.Count)
                for (int i = 0; i < a.Length && i < c.Hokens[hokenIndex].logics.Count; i++) a[i] = c.Hokens[hokenIndex].logics[i];
            logics = a;
        }

        public void FI_SET_NUM_HOKEN(int phAlgo, short hoFlag, int loc, int field, object value)
        {
            if (hoFlag == 0) return;
            CHoken h = C(phAlgo).Rows[loc];
            switch (field)
            {
                case (int)hokenLab.id_1: h.id_1 = Convert.ToInt32(value); return;
                case (int)hokenLab.id_9: h.id_9 = Convert.ToInt32(value); return;
                case (int)hokenLab.id_12: h.id_12 = Convert.ToDouble(value); return;
                case (int)hokenLab.COUNT: h.id_13 = Convert.ToDouble(value); return;
                case (int)hokenLab.id_14: h.id_14 = Convert.ToDouble(value); return;
                case (int)hokenLab.comment: h.id_6_c_str = Convert.ToString(value); return;
            }
            h.fields[field] = value;
        }

        public void FI_SET_NUM_HOKEN_STATUS(int phAlgo, short hoFlag, int loc, int field, int value)
        {
            if (hoFlag == 0) return;
            CHoken h = C(phAlgo).Rows[loc];
            if (field == 25) h.status.delete_sareta = (uint)value;
            else if (field == 24) h.status.query_make = (uint)value;
            else h.statusNo[field] = (uint)value;
        }

        public string GetKUName(short id3, int ncode)
        {
            SBMasterItem m = CurrentClaim.Master(id3, ncode);
            return m != null && m.name.Length > 0 ? m.name : id3 + "-" + ncode;
        }

        public string GetKU_NAME(int phAlgo, int loc)
        {
            CHoken h = C(phAlgo).Rows[loc];
            return h.id_6_c_str.Length > 0 && CurrentClaim.Master(h.id3, h.ncode) == null ? h.id_6_c_str : GetKUName(h.id3, h.ncode);
        }

        public string GetKuKcode(short id3, int ncode, int seq)
        {
            SBMasterItem m = CurrentClaim.Master(id3, ncode);
            return m != null ? m.kcode : "";
        }

        public void InsertKo2(int phAlgo, ref int oya, ref int to, uint logic, int id3, int ncode, int seq = 0)
        {
            SBClaim c = C(phAlgo);
            int order = c.Rows[oya].oya < 0 ? oya : c.Rows[oya].oya;
            CHoken k = c.NewRow(c.Rows[order], id3, ncode, order);
            k.seq = (byte)seq;
            k.status.make_de_tukurareta = 1;
            if (!k.logics.Contains(logic)) k.logics.Add(logic);
            int p = to > order && to <= c.EndOfOrder(order) ? to : c.EndOfOrder(order);
            int a = c.AlgoRec;
            c.AlgoRec = oya;
            c.Insert(p, k);
            oya = c.AlgoRec;
            c.AlgoRec = a >= p ? a + 1 : a;
            to = p;
        }

        public void InsertOya(int phAlgo, ref int rec, ref int oyaLoc, uint logic, int id3, int ncode, int seq)
        {
            SBClaim c = C(phAlgo);
            CHoken at = c.Rows[rec];
            CHoken o = c.NewRow(at, id3, ncode, -1);
            o.id_1 = id3;
            o.seq = (byte)seq;
            o.status.make_de_tukurareta = 1;
            if (!o.logics.Contains(logic)) o.logics.Add(logic);
            int p = c.EndOfVisit(at.comeh_no);
            int a = c.AlgoRec;
            c.AlgoRec = rec;
            c.Insert(p, o);
            rec = c.AlgoRec;
            c.AlgoRec = a >= p ? a + 1 : a;
            oyaLoc = p;
        }

        public int MI_GetLogicByLoc(int phAlgo, int loc, int index) { return (int)C(phAlgo).Rows[loc].logics[index]; }
        public int MI_GetLogicCt(int phAlgo, int loc) { return C(phAlgo).Rows[loc].logics.Count; }

        public void MI_KASAN_AND_SETLOC_STR(int phAlgo, ref int rec, uint logic, int hoFlag, int hokenLoc, byte id3, uint ncode, int ten, ref int newLoc, string str)
        {
            if (hoFlag == 0) return;
            SBClaim c = C(phAlgo);
            int to = 0;
            InsertKo2(phAlgo, ref rec, ref to, logic, id3, (int)ncode, 0);
            CHoken k = c.Rows[to];
            if (str != null) k.id_6_c_str = str;
            k.id_14 = ten; k.id_13 = 1; k.id_sum = ten;
            k.status.tensuu_ga_keisansareta = 1;
            newLoc = to;
        }

        public void MI_SETRONRIKEKKA(int phAlgo, int rec, short hoFlag, int loc, int logic, int result)
        {
            if (hoFlag == 0) return;
            CHoken h = C(phAlgo).Rows[loc];
            h.kekka[(uint)logic] = result;
            if ((result & 2) != 0) h.state |= 2;
        }

        public void ReplaceItem2(int phAlgo, ref int loc, uint logic, short hoFlag, int id3, int ncode, int seq)
        {
            if (hoFlag == 0) return;
            SBClaim c = C(phAlgo);
            CHoken old = c.Rows[loc];
            CHoken h = c.NewRow(old, id3, ncode, old.oya);
            h.seq = (byte)seq;
            if (!h.logics.Contains(logic)) h.logics.Add(logic);
            c.Rows[loc] = h;
        }

        public void SetDate(int phAlgo, int loc, int year, int month, int day, int flag)
        {
            CHoken h = C(phAlgo).Rows[loc];
            h.id_6_c_str = string.Format("{0:D4}{1:D2}{2:D2}", year, month, day);
            h.fields[0x100] = year * 10000 + month * 100 + day;
        }

        public short SetTanisuuFromServiceCode(int phAlgo, int loc)
        {
            SBClaim c = C(phAlgo);
            CHoken h = c.Rows[loc];
            int units;
            if (!c.ServiceUnits.TryGetValue((int)h.ku_dencd, out units)) return 0;
            h.id_14 = units;
            h.id_sum = (float)(units * (h.id_13 > 0 ? h.id_13 : 1));
            return 1;
        }

        public double GetKuTen(short id3, int ncode, int loc, double def)
        {
            SBMasterItem m = CurrentClaim.Master(id3, ncode);
            return m != null && m.HasTen(loc) ? m.ten[loc] : def;
        }

        public int GetKuDencd(short id3, int ncode, int loc)
        {
            SBMasterItem m = CurrentClaim.Master(id3, ncode);
            return m != null ? m.Dencd(loc) : 0;
        }

        public int GetKuKusuri(short id3, int ncode, out int kind)
        {
            SBMasterItem m = CurrentClaim.Master(id3, ncode);
            kind = m != null ? m.kusuriKind : 0;
            return m != null ? m.kusuri : 0;
        }

        public void MI_GET_MASTER_BY_LOGIC(uint logic, out short[] id3s, out int[] ncodes)
        {
            List<SBMasterItem> l = new List<SBMasterItem>();
            foreach (SBMasterItem m in CurrentClaim.Masters.Values)
                if (m.logics.Contains(logic)) l.Add(m);
            id3s = l.ConvertAll(m => m.id3).ToArray();
            ncodes = l.ConvertAll(m => m.ncode).ToArray();
        }

        public void MI_OUT_MESSAGE(int phAlgo, int kind, string msg)
        {
            SBClaim c = C(phAlgo);
            (kind == 1 ? c.Errors : c.Warnings).Add(msg);
        }

        public int MI_CHECK_USER(int phAlgo, string msg)
        {
            SBClaim c = C(phAlgo);
            c.Questions.Add(msg);
            return c.Answers.Count > 0 ? c.Answers.Dequeue() : 0;
        }

        // ---- IGBINF01 ----
        public int GB_G_DPCDataMode { get { return CurrentClaim.DpcMode; } }
        public int GB_HOKENDISKOUT_SWITCH { get { return CurrentClaim.DiskOut; } }
        public int GB_JIHI_SHOUHIZEI_UCHI_SOTO { get { return CurrentClaim.JihiShouhizeiUchiSoto; } }
        public int GB_PAPER_CODE { get { return CurrentClaim.PaperCode; } }
        public void MI_set_GB_G_YakujoRoujinKenkou(int value) { CurrentClaim.YakujoRoujinKenkou = value; }

        public int GET_NUM_hoken_mode(int index)
        {
            int v;
            return CurrentClaim.HokenMode.TryGetValue(index, out v) ? v : 0;
        }

        public int GET_NUM_ho_kidou_mode(int index)
        {
            int v;
            return CurrentClaim.KidouMode.TryGetValue(index, out v) ? v : 0;
        }
    }
}
