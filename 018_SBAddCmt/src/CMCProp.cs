/*
 * Holds the settings of one comment item and applies them to a CSBCMC. SetCMC clears the target
 * and calls setProperty once for each (sID3, sNcode) pair, passing the shared oID3, oNcode, DC,
 * kid and both XML builders each time. It then replaces the results the target parsed with
 * valList.
 */
using System.Collections.Generic;
namespace SBAddCmt
{
    public class CMCProp
    {
        public byte oID3;
        public int oNcode;
        private string DC;
        private int kid;
        private System.Text.StringBuilder sbLogicXML;
        private System.Text.StringBuilder sbEXP;
        public int[] selectRet;
        public int[] existComments;
        public CmpExpElem[] arrExp;
        public CmtValue[] valList;
        public int disp;
        public int bp;
        private List<byte> sID3 = new List<byte>();
        private List<int> sNcode = new List<int>();
        public string ExpAdditionalStr = "";
        public int selectVal = -1;
        /// <summary>
        /// sID3 and sNcode are read in parallel by index, so sNcode needs at least as many items as
        /// sID3. Both are copied into lists, while the two StringBuilders are kept by reference, so
        /// SetCMC parses whatever text they hold when it runs.
        /// </summary>
        public CMCProp(byte oID3, int oNcode, string DC, byte[] sID3, int[] sNcode, int kid, System.Text.StringBuilder sbLogicXML, System.Text.StringBuilder sbEXP, int bp)
        {
            this.oID3 = oID3;
            this.oNcode = oNcode;
            this.DC = DC;
            this.sID3.AddRange(sID3);
            this.sNcode.AddRange(sNcode);
            this.kid = kid;
            this.sbLogicXML = sbLogicXML;
            this.sbEXP = sbEXP;
            this.bp = bp;
        }
        public void SetCMC(CSBCMC cmc)
        {
            cmc.clearProperty();
            for (int i = 0; i < this.sID3.Count; i++)
            {
                cmc.setProperty(this.oID3, this.oNcode, this.DC, this.sID3[i], this.sNcode[i], this.kid, this.sbLogicXML, this.sbEXP);
            }
            cmc.SetVal(this.valList);
        }
        public int KID
        {
            get
            {
                return this.kid;
            }
        }
    }
}
