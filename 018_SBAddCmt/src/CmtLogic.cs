/*
 * Evaluates one parsed cl condition. The constructor passes the optional ky, rg and r children to
 * Parser, and the private properties read their values through those three parts. CheckLogic
 * chooses a check by target table. For deal or mkensa it searches keyed records for a matching
 * id3/ncode; for yakuzai it compares a count with a threshold; for logic it asks SBAddCmt whether
 * codes are present at a location.
 */
using System;
using System.Xml;
namespace SBAddCmt
{
    public class CmtLogic
    {
        private CmtLogicKy m_LogicKy;
        private CmtLogicRg m_LogicRg;
        private CmtLogicRVal m_LogicRVal;
        /// <summary>
        /// Each forwarder needs its part to exist: it reads through m_LogicKy, m_LogicRg or
        /// m_LogicRVal, and each of these stays null when the node has no ky, rg or r child.
        /// </summary>
        private eTable m_targetable
        {
            get
            {
                return this.m_LogicKy.m_targetable;
            }
        }
        private System.Text.StringBuilder[] m_id3NcodeArray
        {
            get
            {
                return this.m_LogicKy.m_id3NcodeArray;
            }
        }
        private int[] m_LogicArray
        {
            get
            {
                return this.m_LogicKy.m_LogicArray;
            }
        }
        private bool m_e1
        {
            get
            {
                return this.m_LogicRg.m_e1;
            }
        }
        private bool m_e2
        {
            get
            {
                return this.m_LogicRg.m_e2;
            }
        }
        private eTimeUnit m_rUnit
        {
            get
            {
                return this.m_LogicRg.m_rUnit;
            }
        }
        private int m_r1
        {
            get
            {
                return this.m_LogicRg.m_r1;
            }
        }
        private int m_r2
        {
            get
            {
                return this.m_LogicRg.m_r2;
            }
        }
        private System.Text.StringBuilder m_rVal
        {
            get
            {
                return this.m_LogicRVal.m_rVal;
            }
        }
        private double m_rValMin
        {
            get
            {
                return this.m_LogicRVal.m_rValMin;
            }
        }
        private double m_rValMax
        {
            get
            {
                return this.m_LogicRVal.m_rValMax;
            }
        }
        private double m_rValMinEx
        {
            get
            {
                return this.m_LogicRVal.m_rValMinEx;
            }
        }
        private double m_rValMaxEX
        {
            get
            {
                return this.m_LogicRVal.m_rValMaxEX;
            }
        }
        private YakuzaiToSearch yts
        {
            get
            {
                return this.m_LogicKy.yts;
            }
        }
        public CmtLogic(XmlNode node)
        {
            XmlNode kyNode = node.SelectSingleNode("ky");
            if (kyNode != null)
            {
                Parser.ParseELogic(kyNode, out this.m_LogicKy);
            }
            XmlNode rgNode = node.SelectSingleNode("rg");
            if (rgNode != null)
            {
                Parser.ParseRG(rgNode, out this.m_LogicRg);
            }
            XmlNode rNode = node.SelectSingleNode("r");
            if (rNode != null)
            {
                Parser.ParseR(rNode, out this.m_LogicRVal);
            }
        }
        /// <summary>
        /// Only the yakuzai check extends AdditionalStr; a table value not listed here yields
        /// false.
        /// </summary>
        public bool CheckLogic(int pidnum, int cvisit, SBAddCmt sbAddCmt, int loc, ref string AdditionalStr)
        {
            switch (this.m_targetable)
            {
                case eTable.deal:
                case eTable.mkensa:
                    return this.CheckMkensaDeal(pidnum, cvisit);
                case eTable.yakuzai:
                    return this.CheckKouseishinYakuzai(sbAddCmt, loc, ref AdditionalStr);
                case eTable.logic:
                    return this.CheckLogic(sbAddCmt, loc);
                default:
                    return false;
            }
        }
        public bool CheckMkensaDeal(int pidnum, int cvisit)
        {
            // The key is built from the rg fields, so a condition without rg never matches.
            if (this.m_LogicRg == null)
            {
                return false;
            }
            DealObject dealObject = null;
            if (this.m_targetable == eTable.mkensa)
            {
                dealObject = Funcs.DealMkensa;
            }
            else
            {
                if (this.m_targetable == eTable.deal)
                {
                    dealObject = Funcs.DealDeal;
                }
            }
            // The record source is opened here and closed before the method returns, whether or
            // not a record matched.
            dealObject.OpenDbf();
            bool err;
            // err is returned by MakeDealKey but not read here.
            string key = Funcs.MakeDealKey(pidnum, cvisit, this.m_rUnit, this.m_r1, this.m_e1, this.m_r2, this.m_e2, out err);
            dealObject.ReadFromDB(key);
            dealObject.MoveTop();
            bool result = false;
            // The current record is read before moving on, so the first record after MoveTop is
            // tested. The loop goes on while MoveNext returns 1.
            do
            {
                int id = dealObject.GetID();
                int ncode = dealObject.Getncode();
                int dvisit = dealObject.Getdvisit();
                int changeFlag = dealObject.GetChangeFlag();
                // A record counts only when its id and ncode appear in the ky entries and both
                // m_rValMin and m_rValMax are zero; the first such record ends the search.
                if (this.MatchNcode(id, ncode) && this.m_rValMin == 0.0 && this.m_rValMax == 0.0)
                {
                    result = true;
                    break;
                }
            }
            while (dealObject.MoveNext() == 1);
            dealObject.CloseDbf();
            return result;
        }
        private bool MatchNcode(int id3, int ncode)
        {
            // Each entry holds hex digits: two for id3, then four for ncode. For example, "0A001F"
            // gives id3 10 and ncode 31. An entry shorter than six characters makes Substring
            // throw.
            for (int i = 0; i < this.m_id3NcodeArray.Length; i++)
            {
                System.Text.StringBuilder entry = this.m_id3NcodeArray[i];
                int entryId3 = System.Convert.ToInt32(entry.ToString().Substring(0, 2), 16);
                int entryNcode = System.Convert.ToInt32(entry.ToString().Substring(2, 4), 16);
                if (entryId3 == id3 && entryNcode == ncode)
                {
                    return true;
                }
            }
            return false;
        }
        /// <summary>
        /// Only the two kinds below count anything. For any other shurui, count stays 0, so the
        /// result is true only when shuruiSuu is negative.
        /// </summary>
        public bool CheckKouseishinYakuzai(SBAddCmt sbAddCmt, int loc, ref string yakuzai)
        {
            int count = 0;
            if (this.yts.shurui == kYakuzaiShurui.Kouutsu)
            {
                string kouutsuYakuzai = "";
                // The call fills kouutsuYakuzai with text, which is appended to the output only
                // when the count is over the limit.
                count = sbAddCmt.CountYakuzaiByActionLogic(16714u, loc, ref kouutsuYakuzai);
                // The test is strictly greater. With shuruiSuu 2, a count of 3 appends a block
                // (line breaks, a heading with the count, then the collected text), while a count
                // of 2 appends nothing.
                if (count > this.yts.shuruiSuu)
                {
                    yakuzai += string.Concat(new string[]
					{
						"\r\n\r\n抗うつ薬(",
						count.ToString(),
						"種類)\r\n",
						kouutsuYakuzai
					});
                }
            }
            else
            {
                if (this.yts.shurui == kYakuzaiShurui.Kouseishin)
                {
                    string kouseishinYakuzai = "";
                    count = sbAddCmt.CountYakuzaiByActionLogic(16715u, loc, ref kouseishinYakuzai);
                    if (count > this.yts.shuruiSuu)
                    {
                        yakuzai += string.Concat(new string[]
						{
							"\r\n\r\n抗精神病薬(",
							count.ToString(),
							"種類)\r\n",
							kouseishinYakuzai
						});
                    }
                }
            }
            // This uses the same strict test as the appends above, so the return value matches
            // whether text was added.
            return count > this.yts.shuruiSuu;
        }
        public bool CheckLogic(SBAddCmt sbAddCmt, int loc)
        {
            bool contains = false;
            for (int i = 0; i < this.m_LogicArray.Length; i++)
            {
                int logic = this.m_LogicArray[i];
                // The non-short-circuit |= calls ContainLogic for every code, even after a hit; an
                // empty array gives false.
                contains |= sbAddCmt.ContainLogic(logic, loc);
            }
            return contains;
        }
    }
}
