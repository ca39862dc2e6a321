/*
 * Holds a condition's r part; CheckMkensaDeal reads only m_rValMin and m_rValMax.
 */
namespace SBAddCmt
{
    public class CmtLogicRVal
    {
        internal System.Text.StringBuilder m_rVal;
        internal double m_rValMin;
        internal double m_rValMax;
        internal double m_rValMinEx;
        internal double m_rValMaxEX;
    }
}
