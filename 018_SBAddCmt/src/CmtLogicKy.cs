/*
 * Holds a condition's ky part: the target table, hex id3/ncode entries, logic codes and the
 * settings that CheckKouseishinYakuzai reads.
 */
namespace SBAddCmt
{
    public class CmtLogicKy
    {
        // 出力対象タイプ
        internal eTable m_targetable;
        // id3ncode类型的数据
        internal System.Text.StringBuilder[] m_id3NcodeArray;
        // 当m_targetable == eTable.logic的时候, 来源于关联项目的ncode数组.
        internal int[] m_LogicArray;
        internal YakuzaiToSearch yts;
    }
}
