/*
 * Holds one (sID3, sNCODE, DC) entry, which CSBCMC keeps sorted by m_sNCODE.
 */
namespace SBAddCmt
{
    public class CSBCOpt
    {
        public string m_DC;
        public byte m_sID3;
        public int m_sNCODE;
        public CSBCOpt(byte sID3, int sNCODE, string DC)
        {
            this.m_sID3 = sID3;
            this.m_sNCODE = sNCODE;
            this.m_DC = DC;
        }
    }
}
