/*
 * Charges logics 14281 and 14282 at the master points only when the LC searches find no earlier
 * record of either code; otherwise it marks the current logic invalid. The other overrides only
 * return the configured arrays or forward to the base class.
 */
using System;
using System.Windows.Forms;
using SBLBase;

namespace SBLogic
{
    internal class SBL14281HP_HKS202406 :SBLBaseHP_HKS202406, ISBLogicHP
    {

        #region SB_Lのロジック番号配列MyLogic
        String[] MyLogic = new string[]{"0-14281", "0-14282"};
        #endregion
        #region 解析過去レコード
        String[] MyReadPast = new string[] { "14281,日,14,1,14282,0,0,0,1",
                                             "14282,日,14,1,14282,0,0,0,1",
                                             "14281,日,7,1,14281,0,0,0,1",
                                             "14282,日,7,1,14281,0,0,0,1",
                                             "14281,月,3,1,18572,0,0,0,1",
                                             "14281,月,3,1,18572,0,0,0,1" };
        #endregion

        #region SBフェーズ
        short MySBPhase = HokenDefined.SBPHASE_DEFAULT;
        #endregion
        public override uint[] GetLogicsHP() { return ParseMyLogic(MyLogic); }

        public override string[] ReadPast() { return MyReadPast; }

        public override void Init(object[] oVT) { base.Init(oVT); }

        public override long ENDDATE() { return base.ENDDATE(); }

        public override short SBPhase() { return MySBPhase; }

        public override void CalcHP(int AlgoHandle, int AlgoRec, int Algologic, int Algo_Hoken_if_buf) { base.CalcHP(AlgoHandle, AlgoRec, Algologic, Algo_Hoken_if_buf); }

        protected override void CalcHP_Core()
        {
            /* 本文 */

            int _SRECMO;
            int _SREC;

            // The two searches differ only in the code and in the offset argument (-6 versus -13);
            // both pass 208 in the same position.
            _SRECMO = this.SBL_SEARCH_1_BY_LC(rec, 14281, 4, -6, 0, 0, 208, 0, 0, 0, 0, 0);
            _SREC = this.SBL_SEARCH_1_BY_LC(rec, 14282, 4, -13, 0, 0, 208, 0, 0, 0, 0, 0);
            // Both results must be absent; a hit on either one sends control to the invalid
            // branch.
            HOKEN_IF(HOKEN_NOT_EXIST(_SRECMO) && HOKEN_NOT_EXIST(_SREC));
            SBL_SANTEI(rec, rec, logic, hoken[rec].MASTER_TEN(), 1);
            HOKEN_ELSE();
            SBL_JYOUTAI_KETUSTEI(rec, logic, HokenDefined.HO_MUKOU);
            HOKEN_END_IF();

            /* END 本文 */
        }
    }
}
