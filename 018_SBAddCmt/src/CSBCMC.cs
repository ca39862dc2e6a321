/*
 * Parses a comment item's logic XML into conditions and results, and its expression XML into a
 * CmtExp. It also keeps the (sID3, sNCODE, DC) entries that belong to the current kid. Callers run
 * clearProperty, then setProperty once per entry; each call re-reads both XML texts, appends its
 * entry, re-sorts by sNCODE and passes every entry to the CmtExp. CheckCmtLogic then tests the
 * parsed conditions, and the properties expose the entries as copies or as parallel arrays.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Xml;
namespace SBAddCmt
{
    public class CSBCMC
    {
        private List<CSBCOpt> m_SBCoptArray = new List<CSBCOpt>();
        private System.Text.StringBuilder m_EXP;
        private CmtExp exp;
        public byte m_oID3;
        public int m_oNCODE;
        private int m_kid;
        private CmtLogic[] m_SBCCLArray;
        private CmtValue[] m_SBCRET;
        private bool m_bAfterLoc;
        public ResDicYoushiki resDicYoushiki;
        /// <summary>
        /// A parse error in either XML text is shown in a message box and not rethrown, so the
        /// method carries on and always returns 0.
        /// </summary>
        public int setProperty(byte oID3, int oNcode, string DC, byte sID3, int sNcode, int kid, System.Text.StringBuilder sbLogicXML, System.Text.StringBuilder sbEXP)
        {
            XmlDocument xmlDocument = new XmlDocument();
            try
            {
                xmlDocument.LoadXml(sbLogicXML.ToString());
            }
            catch (System.Exception ex)
            {
                string text = string.Format("Error for item {0}-{1}, kid={2}, lgcstr=\"{3}\". \r\n{4}", new object[]
				{
					oID3,
					oNcode,
					kid,
					sbLogicXML.ToString(),
					ex.Message
				});
                System.Windows.Forms.MessageBox.Show(text, "SBAddCmt.dll");
            }
            // Expected logic shape: an sbc root with an optional cd holding cl children, any
            // number of rt children, an optional dc and an optional s attribute.
            XmlNode sbcNode = xmlDocument.SelectSingleNode("sbc");
            if (sbcNode != null)
            {
                // -- 条件式
                XmlNode cdNode = sbcNode.SelectSingleNode("cd");
                if (cdNode != null)
                {
                    XmlNodeList clNodes = cdNode.SelectNodes("cl");
                    // Without a cd node the previous condition array is kept; after clearProperty
                    // that is null, and CheckCmtLogic then returns true.
                    this.m_SBCCLArray = new CmtLogic[clNodes.Count];
                    for (int i = 0; i < clNodes.Count; i++)
                    {
                        this.m_SBCCLArray[i] = new CmtLogic(clNodes[i]);
                    }
                }
                // -- 結果
                XmlNodeList rtNodes = sbcNode.SelectNodes("rt");
                // Rebuilt on every call, as an empty array when there are no rt nodes; SetVal may
                // replace it later.
                this.m_SBCRET = new CmtValue[rtNodes.Count];
                for (int j = 0; j < rtNodes.Count; j++)
                {
                    this.m_SBCRET[j] = new CmtValue(rtNodes[j]);
                }
                XmlNode dcNode = sbcNode.SelectSingleNode("dc");
                if (dcNode != null)
                {
                    XmlAttribute tAttr = dcNode.Attributes["t"];
                    if (tAttr != null)
                    {
                        string value;
                        // The t attribute only has to exist, because the choice comes from the
                        // node's inner text; any text other than "w" or "s" leaves resDicYoushiki
                        // as it was.
                        if ((value = dcNode.InnerText) != null)
                        {
                            if (value == "w")
                            {
                                this.resDicYoushiki = ResDicYoushiki.SentakuKekka;
                            }
                            else if (value == "s")
                            {
                                this.resDicYoushiki = ResDicYoushiki.Chokkin;
                            }
                        }
                    }
                }
                this.m_bAfterLoc = false;
                XmlNode sAttr = sbcNode.Attributes["s"];
                if (sAttr != null)
                {
                    // Only the exact value "i" sets the flag; any other value, or a missing
                    // attribute, leaves it false.
                    this.m_bAfterLoc = (sAttr.Value == "i");
                }
            }
            try
            {
                xmlDocument.LoadXml(sbEXP.ToString());
            }
            catch (System.Exception ex)
            {
                System.Windows.Forms.MessageBox.Show(sbEXP.ToString() + "\r\n" + ex.Message);
            }
            this.m_EXP = sbEXP;
            sbcNode = xmlDocument.SelectSingleNode("sbc");
            if (sbcNode != null)
            {
                XmlNode expNode = sbcNode.SelectSingleNode("exp");
                if (expNode != null)
                {
                    // A missing "exp" node keeps the previous exp, and with none at all the loop
                    // below is skipped.
                    this.exp = new CmtExp(expNode, sID3, sNcode);
                }
            }
            this.m_oID3 = oID3;
            this.m_oNCODE = oNcode;
            // A new kid drops the old kid's entries. clearProperty does not reset m_kid, so a
            // repeated kid keeps adding to the list.
            if (this.m_kid != kid)
            {
                this.m_SBCoptArray.Clear();
                this.m_kid = kid;
            }
            this.m_SBCoptArray.Add(new CSBCOpt(sID3, sNcode, DC));
            // Sorted by m_sNCODE ascending, so entries with ncodes 30, 10 and 20 end up as 10, 20,
            // 30; List.Sort is not stable, so entries with equal ncodes may come out in any order.
            this.m_SBCoptArray.Sort((CSBCOpt l, CSBCOpt r) => l.m_sNCODE - r.m_sNCODE);
            // Every collected entry is passed to the CmtExp, not just the one added in this call.
            if (this.exp != null)
            foreach (CSBCOpt opt in this.m_SBCoptArray)
            {
                this.exp.AddId3Ncode(opt.m_sID3, opt.m_sNCODE);
            }
            return 0;
        }
        public int[] CommentId3s
        {
            get
            {
                // The bytes are widened to int and kept in the same order as CommentNcodes, so
                // index i in both arrays refers to the same entry.
                int[] array = new int[this.m_SBCoptArray.Count];
                for (int i = 0; i < this.m_SBCoptArray.Count; i++)
                {
                    array[i] = this.m_SBCoptArray[i].m_sID3;
                }
                return array;
            }
        }
        public int[] CommentNcodes
        {
            get
            {
                int[] array = new int[this.m_SBCoptArray.Count];
                for (int i = 0; i < this.m_SBCoptArray.Count; i++)
                {
                    array[i] = this.m_SBCoptArray[i].m_sNCODE;
                }
                return array;
            }
        }
        public CmtExp Exp
        {
            get
            {
                return this.exp;
            }
        }
        public CSBCOpt[] Opt
        {
            get
            {
                // A new array is returned each time, so changing it leaves the list alone; the
                // CSBCOpt objects themselves are shared.
                return this.m_SBCoptArray.ToArray();
            }
        }
        public CmtValue[] Val
        {
            get
            {
                return this.m_SBCRET;
            }
        }
        public void SetVal(CmtValue[] val)
        {
            // Replaces the results parsed from the rt nodes; a null argument makes Val null.
            this.m_SBCRET = val;
        }
        public bool bAfterLoc
        {
            get
            {
                return this.m_bAfterLoc;
            }
        }
        public int KID
        {
            get
            {
                return this.m_kid;
            }
        }
        /// <summary>
        /// An item with no conditions always passes; otherwise it passes when at least one CmtLogic
        /// matches.
        /// </summary>
        public bool CheckCmtLogic(int pidnum, int cvisit, SBAddCmt sbAddCmt, int loc, out string AdditionalStr)
        {
            AdditionalStr = "";
            if (this.m_SBCCLArray == null || this.m_SBCCLArray.Length == 0)
            {
                return true;
            }
            bool matched = false;
            // Every condition is checked, with no early exit, so AdditionalStr collects the extra
            // text of all matching conditions in array order and drops the text of failing ones.
            for (int i = 0; i < this.m_SBCCLArray.Length; i++)
            {
                CmtLogic cmtLogic = this.m_SBCCLArray[i];
                string additional = "";
                if (cmtLogic.CheckLogic(pidnum, cvisit, sbAddCmt, loc, ref additional))
                {
                    AdditionalStr += additional;
                    matched = true;
                }
            }
            return matched;
        }
        public int clearProperty()
        {
            // m_kid and resDicYoushiki are left untouched, and the CmtExp object is kept with only
            // its elements emptied.
            this.m_EXP = null;
            this.m_SBCoptArray.Clear();
            this.m_SBCCLArray = null;
            this.m_SBCRET = null;
            this.m_bAfterLoc = false;
            if (this.exp != null)
            {
                this.exp.ClearElements();
            }
            return 0;
        }
    }
}
