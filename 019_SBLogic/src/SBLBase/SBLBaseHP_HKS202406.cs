using System;
using System.Collections.Generic;
using System.Windows.Forms;
using SailBoatLib;

namespace SBLBase
{
    /// <summary>
    /// 20240601 適用: settings of the June 2024 revision, the code conversion table of the 998 checks and the
    /// selected care (選定療養) of long-listed drugs from October 2024.
    /// </summary>
    public abstract class SBLBaseHP_HKS202406 : SBLBaseHP_HKS202404
    {
        protected const long STARTDATE_202410 = 20241001;
        protected const long STARTDATE_202412 = 20241202;
        protected const long STARTDATE_202504 = 20250401;
        protected const long STARTDATE_202508 = 20250801;

        public override long STARTDATE() { return STARTDATE_202406; }

        /// <summary>Settings added in the June 2024 revision.</summary>
        public class Settings202406
        {
            public int NOMSG_SEIKATSUSHUKAN;
            public int SBL_JIDOU_GAIRAI_BASEUP;
            public int SBL_JIDOU_HATSUNETSU;
            public int SBL_JIDOU_IRYO_DX;
            public int SBL_JIDOU_IRYO_DX_SEISHIN;
            public int SBL_JIDOU_IRYO_DX_ZAITAKU;
            public int SBL_JIDOU_KOUKIN;
            /// <summary>Show the selected-care total as a row of its own.</summary>
            public int SBL_SHOW_SENTEI_TOTAL;
            /// <summary>Warn when a long-listed drug has no reason comment.</summary>
            public int SBL_SHOW_SENTEI_WARNING;
        }

        public static Settings202406 GS202406 = new Settings202406();

        /// <summary>Automatic bonuses of infectious disease care (1: on).</summary>
        public static int SBL_JIDOU_GAIRAIKANSEN, SBL_JIDOU_RENKEIKYOUKA, SBL_JIDOU_SURVEYRANCE;
        /// <summary>No question about the specific disease management fee.</summary>
        public static bool NoMsg_TokuteiSikkan;
        /// <summary>Add the pediatric counselling bonus automatically.</summary>
        public static bool G_ShouniCounselAutoInsert;

        /// <summary>Code (under CM_KASAN) of the self-pay total of the selected care.</summary>
        public const int TOTAL_JIHI_SENTEIRYOUYOU = 59;
        /// <summary>Logic of long-listed drugs under selected care, and of the comments giving the reason for one.</summary>
        public const uint SENTEI_LOGIC = 18553, SENTEI_COMMENT_LOGIC = 16466;

        /// <summary>A group and code and the group and code that replace them.</summary>
        public class Id3NcodeConvElem
        {
            public int Id3, Ncode, ReplId3, ReplNcode;

            public Id3NcodeConvElem(int id3, int ncode, int replId3, int replNcode)
            {
                Id3 = id3;
                Ncode = ncode;
                ReplId3 = replId3;
                ReplNcode = replNcode;
            }
        }

        public class Id3NcodeConvTable
        {
            private readonly List<Id3NcodeConvElem> elems = new List<Id3NcodeConvElem>();

            public void Add(Id3NcodeConvElem e) { elems.Add(e); }

            /// <summary>Whether (id3, ncode) has a replacement, and the replacement.</summary>
            public bool Match(int id3, int ncode, out int replId3, out int replNcode)
            {
                foreach (Id3NcodeConvElem e in elems)
                    if (e.Id3 == id3 && e.Ncode == ncode)
                    {
                        replId3 = e.ReplId3;
                        replNcode = e.ReplNcode;
                        return true;
                    }
                replId3 = id3;
                replNcode = ncode;
                return false;
            }
        }

        /// <summary>
        /// Units of a care service row from its service code (kaigosc.dbf); orgten when the code is not there, reported
        /// as SetTanisuuFromServiceCode(rec, orgten) does only when errOut.
        /// </summary>
        public int SetTanisuuFromServiceCode(int rec, int orgten, bool errOut)
        {
            if (errOut) return SetTanisuuFromServiceCode(rec, orgten);
            if (!HO_FLAG() || HokenDefined.HC07.SetTanisuuFromServiceCode(PHALGO_STRUCT(), rec) == 0) return orgten;
            int sum = (int)hoken[rec].id_sum;
            if (sum > 0) hoken[rec].status.tensuu_ga_keisansareta = 1;
            return sum;
        }

        /// <summary>Whether the drug row is a long-listed drug under selected care.</summary>
        public bool IsSenteiRyouyouTaisho(int loc) { return loc >= 0 && hoken[loc].logics.Contains(SENTEI_LOGIC); }

        /// <summary>Whether the row's order holds a comment giving the reason for the long-listed drug.</summary>
        public bool HasSenteiSentakuComment(int loc)
        {
            int oya = hoken[loc].OYA_REC();
            for (int i = 0; i < hoken.Count; i++)
                if ((hoken[i].oya == oya || i == oya) && hoken[i].logics.Contains(SENTEI_COMMENT_LOGIC)) return true;
            return false;
        }

        /// <summary>
        /// Selected care amount of a long-listed drug row, tax included: a quarter of the difference between its
        /// price (price position 0) and the highest generic price (position 1), times its quantity, plus 10 %.
        /// </summary>
        public decimal CalcSenteiRyouyouSagaku(int loc)
        {
            if (loc < 0) return 0;
            CHoken h = hoken[loc];
            decimal price = (decimal)GETTEN_CODE(h.id3, h.ncode, 0), generic = (decimal)GETTEN_CODE(h.id3, h.ncode, 1, (double)price);
            decimal diff = Math.Max(price - generic, 0) * (decimal)Math.Max(h.id_13, 1) / 4;
            return diff * 1.1m;
        }

        /// <summary>
        /// For each long-listed drug of the claim without a reason comment: offers the reason comments of the master
        /// (items carrying SENTEI_COMMENT_LOGIC) in FormSenteiSentakuComment, when showDialog in Hoken7 mode, and puts the
        /// one chosen under the drug's order.
        /// </summary>
        public void ProcessSenteiRyoyou_AddComment(bool showDialog)
        {
            if (!HO_FLAG() || !showDialog || !Hoken7Mode) return;
            short[] id3s;
            int[] ncodes;
            HC07.MI_GET_MASTER_BY_LOGIC(SENTEI_COMMENT_LOGIC, out id3s, out ncodes);
            if (ncodes.Length == 0) return;
            string[] names = new string[ncodes.Length];
            for (int k = 0; k < ncodes.Length; k++) names[k] = GetKUName(id3s[k], ncodes[k]);
            for (int i = 0; i < hoken.Count; i++)
            {
                if (!IsSenteiRyouyouTaisho(i) || HasSenteiSentakuComment(i)) continue;
                int chosen;
                using (SBLogic.FormSenteiSentakuComment f = new SBLogic.FormSenteiSentakuComment(GetKUName(hoken[i].id3, hoken[i].ncode), ncodes, names))
                {
                    f.ShowDialog();
                    chosen = f.CommentNcode;
                }
                if (chosen == 0) continue;
                int oya = hoken[i].OYA_REC(), to = 0;
                HC07.InsertKo2(PHALGO_STRUCT(), ref oya, ref to, SENTEI_COMMENT_LOGIC, id3s[Array.IndexOf(ncodes, chosen)], chosen, 0);
            }
        }
    }
}
