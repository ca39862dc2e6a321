/*
 * Collects, for one KID, its LID, bp and becl values, its expression and logic strings, and an
 * ordered list of (ID3, NCODE) entries. The list is exposed as two parallel arrays and through its
 * last entry.
 */
using System;
using System.Collections.Generic;
namespace SBAddCmt
{
    internal class SBCMTKID
    {
        public int KID;
        public int LID;
        public int bp;
        public short becl;
        /// <summary>
        /// This and LastSncode need a non-empty sidlist, because an empty one makes the index -1
        /// throw.
        /// </summary>
        public byte LastSid
        {
            get
            {
                return this.sidlist[this.sidlist.Count - 1].ID3;
            }
        }
        public int LastSncode
        {
            get
            {
                return this.sidlist[this.sidlist.Count - 1].NCODE;
            }
        }
        public byte[] SidList
        {
            get
            {
                // This and SncodeList build a new array on each call, in list order, so index i in
                // both arrays refers to the same entry.
                List<byte> list = new List<byte>();
                foreach (DRSID3NCODESEQ sid in this.sidlist)
                {
                    list.Add(sid.ID3);
                }
                return list.ToArray();
            }
        }
        public int[] SncodeList
        {
            get
            {
                List<int> list = new List<int>();
                foreach (DRSID3NCODESEQ sid in this.sidlist)
                {
                    list.Add(sid.NCODE);
                }
                return list.ToArray();
            }
        }
        public string ReplaceNewLine(string inStr)
        {
            // Only the four exact spellings are replaced, so "a<br>b" becomes "a\r\nb", while
            // "<Br>" or "<br />" stay unchanged.
            string result = inStr.Replace("<br>", "\r\n").Replace("<BR>", "\r\n").Replace("<br/>", "\r\n").Replace("<BR/>", "\r\n");
            return result;
        }
        public string ExpStr = "";
        public string LgcStr = "";
        public List<DRSID3NCODESEQ> sidlist = new List<DRSID3NCODESEQ>();
    }
}
