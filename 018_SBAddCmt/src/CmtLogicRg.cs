/*
 * Holds a condition's rg part; all five fields feed Funcs.MakeDealKey.
 */
namespace SBAddCmt
{
    public class CmtLogicRg
    {
        internal bool m_e1;
        internal bool m_e2;
        internal eTimeUnit m_rUnit;
        internal int m_r1;
        internal int m_r2;
    }
}
