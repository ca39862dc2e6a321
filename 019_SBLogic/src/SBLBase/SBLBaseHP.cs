using System;
using System.Collections.Generic;
using System.Globalization;
using System.Text.RegularExpressions;
using SailBoatLib;

namespace SBLBase
{
    /// <summary>
    /// Base of every calculation logic. The engine calls CalcHP for a row carrying one of the logic's numbers;
    /// CalcHP sets rec (the row), logic and pair (the number) and runs CalcHP_Core.
    /// The logics are written as condition blocks: HOKEN_IF / HOKEN_ELSE_IF / HOKEN_ELSE / HOKEN_END_IF keep a
    /// stack of flags, and every helper that changes the claim (SET_NUM, SBL_SANTEI, KASAN..., ADD, ...) acts only
    /// while the current flag (HO_FLAG) is on, so a block whose condition failed runs through without effect.
    /// Searches answer whatever the flag.
    /// </summary>
    public abstract partial class SBLBaseHP : global::SBLBase.HokenDefined, ISBLogicHP
    {
        /// <summary>The row the logic works on, the logic number (action part) and the full number.</summary>
        protected int rec;
        protected uint logic;
        public LogicPair pair = new LogicPair(0);
        /// <summary>The rows of the claim.</summary>
        protected CHokenPtr hoken;

        private int phAlgo;
        private int hokenLoc;

        private struct IfFrame
        {
            public bool parent;
            public bool taken;
        }
        private readonly Stack<IfFrame> ifStack = new Stack<IfFrame>();
        private bool hoFlag = true;

        protected SBLBaseHP()
        {
        }

        /// <summary>The engine's definitions under the name the logics use, also where a logic file imports only SailBoatLib.</summary>
        public abstract class HokenDefined : global::SBLBase.HokenDefined { }

        /// <summary>The rows of the claim being calculated, also where a logic file does not import SailBoatLib.</summary>
        public class CHokenPtr : global::SailBoatLib.CHokenPtr
        {
            public CHokenPtr() { }
            public CHokenPtr(int phAlgo) : base(phAlgo) { }
        }

        #region ISBLogicHP
        public virtual uint[] GetLogicsHP() { return new uint[0]; }
        public virtual string[] ReadPast() { return new string[0]; }

        /// <summary>Takes the engine objects handed over (each is set from the first object implementing it).</summary>
        public virtual void Init(object[] oVT)
        {
            if (oVT == null) return;
            foreach (object o in oVT)
            {
                if (o is ISBLFunction) SBLF = (ISBLFunction)o;
                if (o is IMCINF01) HC01 = (IMCINF01)o;
                if (o is IMCINF03) HC03 = (IMCINF03)o;
                if (o is IMCINF04) HC04 = (IMCINF04)o;
                if (o is IMCINF07) HC07 = (IMCINF07)o;
                if (o is IGBINF01) GB01 = (IGBINF01)o;
            }
        }

        public virtual long STARTDATE() { return 0; }
        public virtual long ENDDATE() { return KEISAN_END_DATE; }
        public virtual short SBPhase() { return SBPHASE_DEFAULT; }

        /// <summary>
        /// Runs the logic on the row AlgoRec. Algologic is the number the row carries (group in the high 16 bits);
        /// Algo_Hoken_if_buf is the flag of the engine's enclosing condition (0: the logic runs without effect).
        /// </summary>
        public virtual void CalcHP(int AlgoHandle, int AlgoRec, int Algologic, int Algo_Hoken_if_buf)
        {
            phAlgo = AlgoHandle;
            rec = AlgoRec;
            hokenLoc = AlgoRec;
            pair = new LogicPair((uint)Algologic);
            logic = pair.ActionLC;
            hoken = new CHokenPtr(AlgoHandle);
            SBEngineRec = AlgoRec;
            ifStack.Clear();
            hoFlag = Algo_Hoken_if_buf != 0;
            CalcHP_Core();
        }
        #endregion

        protected abstract void CalcHP_Core();

        /// <summary>The row the engine follows for this logic (moves when rows are inserted before it).</summary>
        private int SBEngineRec
        {
            get { return SBLF.MI_SBL_GET_REC(phAlgo); }
            set { SBLF.MI_SBL_SET_REC(phAlgo, value); }
        }

        #region conditions
        public bool HO_FLAG() { return hoFlag; }
        public short RET_HO_FLAG() { return (short)(hoFlag ? 1 : 0); }

        public void HOKEN_IF(bool cond)
        {
            ifStack.Push(new IfFrame { parent = hoFlag, taken = hoFlag && cond });
            hoFlag = hoFlag && cond;
        }

        public void HOKEN_IF(int cond) { HOKEN_IF(cond != 0); }

        public void HOKEN_ELSE_IF(bool cond)
        {
            IfFrame f = ifStack.Pop();
            hoFlag = f.parent && !f.taken && cond;
            f.taken |= hoFlag;
            ifStack.Push(f);
        }

        public void HOKEN_ELSE()
        {
            IfFrame f = ifStack.Pop();
            hoFlag = f.parent && !f.taken;
            f.taken = true;
            ifStack.Push(f);
        }

        public void HOKEN_END_IF()
        {
            if (ifStack.Count == 0) return;
            hoFlag = ifStack.Pop().parent;
        }

        public bool HOKEN_EXIST(int loc) { return loc >= 0; }
        public bool HOKEN_NOT_EXIST(int loc) { return loc < 0; }
        #endregion

        #region assignments (only while HO_FLAG)
        public void SET_NUM(ref int v, double x) { if (hoFlag) v = (int)x; }
        public void SET_NUM(ref uint v, double x) { if (hoFlag) v = (uint)x; }
        public void SET_NUM(ref short v, double x) { if (hoFlag) v = (short)x; }
        public void SET_NUM(ref byte v, double x) { if (hoFlag) v = (byte)x; }
        public void SET_NUM(ref long v, double x) { if (hoFlag) v = (long)x; }
        public void SET_NUM(ref float v, double x) { if (hoFlag) v = (float)x; }
        public void SET_NUM(ref double v, double x) { if (hoFlag) v = x; }
        public void SET_NUM(ref decimal v, decimal x) { if (hoFlag) v = x; }
        public void SET_NUM(ref bool v, bool x) { if (hoFlag) v = x; }
        public void SET_NUM(ref string v, string x) { if (hoFlag) v = x; }

        public void ADD(ref int v, double x) { if (hoFlag) v = (int)(v + x); }
        public void ADD(ref double v, double x) { if (hoFlag) v += x; }
        public void ADD(ref float v, double x) { if (hoFlag) v = (float)(v + x); }
        public void ADD(ref decimal v, decimal x) { if (hoFlag) v += x; }
        public void SUB(ref int v, double x) { if (hoFlag) v = (int)(v - x); }
        public void SUB(ref double v, double x) { if (hoFlag) v -= x; }
        public void SUB(ref decimal v, decimal x) { if (hoFlag) v -= x; }
        #endregion

        #region engine state
        public int PHALGO_STRUCT() { return phAlgo; }
        /// <summary>The row the engine follows for this logic (rec after rows were inserted before it).</summary>
        public int REC() { return SBEngineRec; }
        public void SET_ALGO_REC(int loc) { if (hoFlag) { SBEngineRec = loc; rec = loc; } }
        public uint LOGIC() { return logic; }
        /// <summary>The action logic the engine called (the part without the group).</summary>
        public uint GetChildLogic() { return pair.ActionLC; }
        /// <summary>The group logic of the number called (1: none).</summary>
        protected uint oya_logic { get { return pair.GroupLC; } }
        public int HOKEN_LOC() { return hokenLoc; }
        public void SET_ALGO_HOKEN_LOC(int loc) { if (hoFlag) hokenLoc = loc; }
        /// <summary>The row's place in the insurance structure (rows are not copied per insurance: the row).</summary>
        public int GET_HOKEN_REC(int loc) { return loc; }
        public int SRCH_HOKEN_LOC(int loc) { return loc; }
        public int GET_NUM_hoken_mode(int i) { return GB01 != null ? GB01.GET_NUM_hoken_mode(i) : 0; }
        public int GET_NUM_ho_kidou_mode(int i) { return GB01 != null ? GB01.GET_NUM_ho_kidou_mode(i) : 0; }

        /// <summary>Parses "group-action" logic strings ("0-1060") into logic numbers.</summary>
        public uint[] ParseMyLogic(string[] logics)
        {
            List<uint> l = new List<uint>();
            foreach (string s in logics)
            {
                if (string.IsNullOrEmpty(s)) continue;
                string[] p = s.Split('-');
                if (p.Length == 2) l.Add(LogicPair.GetLogic(uint.Parse(p[0].Trim()), uint.Parse(p[1].Trim())));
                else l.Add(uint.Parse(s.Trim()));
            }
            return l.ToArray();
        }
        #endregion

        #region rows
        private int Range { get { return hoken.Count; } }

        public short SHOCHI_ID3(int loc) { return hoken[loc].id3; }
        public int SHOCHI_NCODE(int loc) { return hoken[loc].ncode; }
        public byte SHOCHI_SEQ(int loc) { return hoken[loc].seq; }
        public int OYA_ID3(int loc) { return hoken[loc].OYA_ID3(); }
        public int OYA_NCODE(int loc) { return hoken[loc].OYA_NCODE(); }
        public int OYA_REC(int loc) { return hoken[loc].OYA_REC(); }
        public uint HOK_COMEH_NO(int loc) { return hoken[loc].comeh_no; }
        public int MASTER_TEN(int loc) { return hoken[loc].MASTER_TEN(); }
        /// <summary>Care units of the row (its master points).</summary>
        public int MASTER_TEN_KAIGO(int loc) { return hoken[loc].MASTER_TEN(); }
        public int NENREI(int loc) { return hoken[loc].NENREI(); }
        public bool IS_GAIRAI(int loc) { return hoken[loc].IS_GAIRAI(); }
        public bool IS_NYUIN(int loc) { return hoken[loc].IS_NYUIN(); }
        public bool IS_JIKANGAI(int loc) { return hoken[loc].IS_JIKANGAI(); }
        public bool IS_KYUJITU(int loc) { return hoken[loc].IS_KYUJITU(); }
        public bool IS_SHINYA(int loc) { return hoken[loc].IS_SHINYA(); }
        public int TOUYAKU_DAYS(int loc) { return hoken[loc].TOUYAKU_DAYS(); }
        /// <summary>Whether the row is on the day of admission.</summary>
        public bool IS_NYUIN_KAISHI(int loc) { CHoken h = hoken[loc]; return h.nyuin && h.nyuin_date == h.Ymd; }
        /// <summary>Care level of the patient.</summary>
        public int GET_YOUKAIGO_KUBUN(int loc) { return new CPerson().youkaigo_kubun; }

        /// <summary>The logic number of the row at an index (0: the first; 0 when it has none).</summary>
        public uint HOK_LOGIC(int loc, int index) { List<uint> l = hoken[loc].logics; return index < l.Count ? l[index] : 0; }

        /// <summary>The result the logic left on the row; -1 when the row does not carry the logic.</summary>
        public int GETRONRIKEKKA(int loc, uint lc)
        {
            if (loc < 0) return -1;
            CHoken h = hoken[loc];
            int k;
            if (h.kekka.TryGetValue(lc, out k)) return k;
            return h.logics.Contains(lc) ? 0 : -1;
        }

        /// <summary>State flags of the row (HO_MUKOU when a logic made it invalid, else HO_YUKOU).</summary>
        public int CK_HOKEN_REC_STATUS(int loc)
        {
            CHoken h = hoken[loc];
            return (h.state & HO_MUKOU) != 0 || h.status.delete_sareta != 0 ? HO_MUKOU : HO_YUKOU;
        }

        /// <summary>State of the row left by the logics other than lc.</summary>
        public int CK_HOKEN_REC_STATUS_WOLOGIC(int loc, uint lc)
        {
            foreach (KeyValuePair<uint, int> k in hoken[loc].kekka)
                if (k.Key != lc && (k.Value & HO_MUKOU) != 0) return HO_MUKOU;
            return HO_YUKOU;
        }

        /// <summary>Attaches a logic to the row (a marker later logics and the engine see).</summary>
        public void ADD_LOGIC_TO_HOKEN_STRUCT(int loc, uint lc)
        {
            if (!hoFlag || loc < 0) return;
            if (!hoken[loc].logics.Contains(lc)) hoken[loc].logics.Add(lc);
        }

        public void SET_NUM_HOKEN(int loc, int field, object value) { if (hoFlag && loc >= 0) HC07.FI_SET_NUM_HOKEN(phAlgo, 1, loc, field, value); }
        public void SET_NUM_HOKEN(int loc, hokenLab field, object value) { SET_NUM_HOKEN(loc, (int)field, value); }

        /// <summary>Sets the billing code (dencd) of the row.</summary>
        public void SET_HOKEN_KU_DENCD(int loc, int code) { if (hoFlag && loc >= 0) hoken[loc].ku_dencd = (uint)code; }
        /// <summary>Price position of the row (its points and code come from there).</summary>
        public void SET_HOKEN_SEQ(int loc, int seq) { if (hoFlag && loc >= 0) hoken[loc].seq = (byte)seq; }
        /// <summary>Second and third sequence fields (the name variant and the code variant of the row).</summary>
        public void SET_HOKEN_SEQ2(int loc, int seq) { if (hoFlag && loc >= 0) hoken[loc].fields[2002] = seq; }
        public void SET_HOKEN_SEQ3(int loc, int seq) { if (hoFlag && loc >= 0) hoken[loc].fields[2003] = seq; }
        public void SET_HOKEN_SEQ3_STR(int loc, int seq, string str)
        {
            if (!hoFlag || loc < 0) return;
            hoken[loc].fields[2003] = seq;
            hoken[loc].id_6_c_str = str;
        }
        /// <summary>Third sequence and the billing code of that price position.</summary>
        public void SET_HOKEN_SEQ3_GETDENCD(int loc, int seq)
        {
            if (!hoFlag || loc < 0) return;
            hoken[loc].fields[2003] = seq;
            hoken[loc].ku_dencd = (uint)GETDENCD_LOC(loc, seq);
        }
        /// <summary>Billing code of the row from its master at a price position.</summary>
        public void SETDENCD_LOC(int loc, int pos)
        {
            if (!hoFlag || loc < 0) return;
            int d = GETDENCD_LOC(loc, pos);
            if (d != 0) hoken[loc].ku_dencd = (uint)d;
        }
        /// <summary>Billing code from a price position counted from the end of the row's price list (days tiers).</summary>
        public void SETDENCD_LOC2(int loc, int pos) { SETDENCD_LOC(loc, pos); }
        public void SETDENCD_CODE(int loc, int id3, int ncode, int pos)
        {
            if (!hoFlag || loc < 0) return;
            int d = GETDENCD_CODE(id3, ncode, pos);
            if (d != 0) hoken[loc].ku_dencd = (uint)d;
        }
        public int GETDENCD_LOC(int loc, int pos) { return HC07.GetKuDencd(hoken[loc].id3, hoken[loc].ncode, pos); }
        public int GETDENCD_CODE(int id3, int ncode, int pos) { return HC07.GetKuDencd((short)id3, ncode, pos); }
        public int getIntDencd(string code)
        {
            int v;
            if (int.TryParse(code, out v)) return v;
            // A care service code with letters ("C201"): the letters by their position in the alphabet.
            long n = 0;
            foreach (char c in code.ToUpperInvariant())
                n = n * 100 + (char.IsDigit(c) ? c - '0' : c - 'A' + 10);
            return (int)n;
        }
        public string getStrDencd(int code) { return code.ToString(CultureInfo.InvariantCulture); }

        /// <summary>Priority of logics on a row (the order the engine shows and bills them).</summary>
        public void SET_PRITY(uint[] lcs, int prity, int loc)
        {
            if (!hoFlag || loc < 0) return;
            foreach (uint l in lcs)
            {
                if (l == 0) break;
                hoken[loc].fields[(int)(0x10000 + (l & 0xffff))] = prity;
            }
        }

        /// <summary>Hands the row from one logic to another (the engine runs the other one on it).</summary>
        public void RedirectLogicHP(int struc, int loc, int from, int to)
        {
            if (!hoFlag) return;
            RedirectLogicHPWHOFLAG(loc, (uint)to, (uint)from);
        }

        public void RedirectLogicHPWHOFLAG(int loc, uint to) { RedirectLogicHPWHOFLAG(loc, to, logic); }

        private void RedirectLogicHPWHOFLAG(int loc, uint to, uint from)
        {
            if (loc < 0) return;
            List<uint> l = hoken[loc].logics;
            int i = l.IndexOf(from);
            if (i >= 0) l[i] = to;
            else if (!l.Contains(to)) l.Add(to);
        }
        #endregion

        /// <summary>A line of the hoken.txt trace (Windows line end).</summary>
        protected void WriteLine(string s, System.IO.StreamWriter sw) { sw.Write(s + "\r\n"); }

        #region points
        /// <summary>Master points of a code at a price position; def when the master has none there.</summary>
        public float GETTEN_CODE(int id3, int ncode, int pos = 0, double def = 0)
        {
            return (float)HC07.GetKuTen((short)id3, ncode, pos, def);
        }

        /// <summary>Master points of the row's code at a price position; def when none.</summary>
        public float GETTEN_LOC(int loc, int pos, float def = 0) { return GETTEN_CODE(hoken[loc].id3, hoken[loc].ncode, pos, def); }

        /// <summary>Points of the code (id3, ncode) for the logic lc at a price position.</summary>
        public float GETTEN(int loc, uint lc, int id3, int ncode, int pos, double def) { return GETTEN_CODE(id3, ncode, pos, def); }

        /// <summary>Points added on top (a bonus in percent of them is rounded by the caller).</summary>
        public double GETTEN_UWANOSE(double ten) { return ten; }

        /// <summary>Rounds half up (四捨五入) to an integer.</summary>
        public int R4SHA5NYU(double v) { return (int)Math.Floor(v + 0.5 + 1e-9); }
        public int R4SHA5NYU(decimal v) { return (int)Math.Floor(v + 0.5m); }
        public int r45(double v) { return R4SHA5NYU(v); }
        /// <summary>Rounds with .5 down and .6 up (五捨六入), as drug points are.</summary>
        public int R5SHA6NYU(decimal v) { return (int)Math.Floor(v + 0.4999999m); }
        public int R5SHA6NYU(double v) { return R5SHA6NYU((decimal)v); }
        public decimal KIRISUTE(decimal v) { return Math.Floor(v); }
        public decimal KIRIAGE(decimal v) { return Math.Ceiling(v); }
        public decimal CovDecimal(double v) { return (decimal)v; }

        /// <summary>Drug points of a price in yen: 15 yen or less is 1 point, each further 10 yen (or part) one more.</summary>
        public double TOUCH_TOUYAKU_RYOU(decimal yen) { return (double)TOUCH_TOUYAKU_RYOU_DECIMAL(yen); }
        public double TOUCH_TOUYAKU_RYOU(double yen)
        {
            // Computed in double: an amount divided by a zero sum (a branch not taken) stays infinite or NaN.
            if (!(yen > 15)) return yen > 0 ? 1 : 0;
            return Math.Ceiling((yen - 15) / 10) + 1;
        }
        public decimal TOUCH_TOUYAKU_RYOU_DECIMAL(decimal yen)
        {
            if (yen <= 0) return 0;
            if (yen <= 15) return 1;
            return Math.Ceiling((yen - 15) / 10) + 1;
        }
        #endregion
    }
}
