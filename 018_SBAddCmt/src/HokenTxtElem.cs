/*
 * Stores one record's values, namely the item codes, the (ID3, NCODE) list, the expression and
 * logic texts, kid and bp, together with public flags that this class never sets itself.
 * OutTxtLine renders all of them as text.
 */
using System.Collections.Generic;
namespace SBAddCmt
{
    public class HokenTxtElem
    {
        private int rec;
        private short oid3;
        private int oncode;
        private string expStr;
        private string logicStr;
        private int kid;
        private int bp;
        public bool CheckCmtLogic;
        public uint disp_comment;
        public bool ReadResDic;
        public bool ForceUserSelect;
        public int CheckComment;
        private List<DRSID3NCODESEQ> slist = new List<DRSID3NCODESEQ>();
        public HokenTxtElem(int rec, short oid3, int oncode, DRSID3NCODESEQ[] slist, string expStr, string logicStr, int kid, int bp)
        {
            this.rec = rec;
            this.oid3 = oid3;
            this.oncode = oncode;
            // The items are copied into this list, so replacing items in the caller's array
            // afterwards does not change it.
            this.slist.AddRange(slist);
            this.expStr = expStr;
            this.logicStr = logicStr;
            this.kid = kid;
            this.bp = bp;
        }
        public string OutTxtLine()
        {
            // The pairs are joined by single spaces, so entries (1,5) and (2,7) give "(1,5)
            // (2,7)", and an empty list gives an empty string.
            string text = "";
            foreach (DRSID3NCODESEQ sid in this.slist)
            {
                if (text != "")
                {
                    text += " ";
                }
                text += string.Format("({0},{1})", sid.ID3, sid.NCODE);
            }
            // The result has four lines separated by a bare \n rather than \r\n.
            return string.Format("rec {0}\noid3 {1} oncode {2} slist {3} kid {4} bp {5}\nexpStr {6}\nlogicStr {7}\nCheckCmtLogic {8} disp_comment {9} ReadResDic {10} ForceUserSelect {11} CheckComment {12}", new object[]
			{
				this.rec,
				this.oid3,
				this.oncode,
				text,
				this.kid,
				this.bp,
				this.expStr,
				this.logicStr,
				this.CheckCmtLogic,
				this.disp_comment,
				this.ReadResDic,
				this.ForceUserSelect,
				this.CheckComment
			});
        }
    }
}
