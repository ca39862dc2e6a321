/*
 * Marks logic 18542 invalid for the current record when an earlier 16370 record is found, and
 * otherwise leaves its state untouched. It overrides only the logic list, past-record list, phase
 * and CalcHP_Core, so Init, ENDDATE and CalcHP come from the base class.
 */
using System;
using System.Windows.Forms;
using SBLBase;

namespace SBLogic
{
    public class SBL18542HP_HKS202406 : SBLBaseHP_HKS202406, ISBLogicHP
    {

        #region SB_Lのロジック番号配列MyLogic
        String[] MyLogic = new string[] { "0-18542" };
        #endregion
        #region 解析過去レコード
        String[] MyReadPast = new string[] { "18542,月,3,1,16370,0,0,0,1" };
        #endregion

        #region SBフェーズ
        short MySBPhase = HokenDefined.SBPHASE_DEFAULT;
        #endregion

        public override short SBPhase() { return MySBPhase; }

        public override uint[] GetLogicsHP() { return ParseMyLogic(MyLogic); }

        /// <summary>
        /// 解析に必要な過去レコードを配列で返すためのメソッド
        /// </summary>
        public override string[] ReadPast() { return MyReadPast; }

        protected override void CalcHP_Core()
        {
            int _REC = REC();
            uint _LOGIC = GetChildLogic();

            int tmprec = SBL_SEARCH_1_BY_LC(_REC, 16370, 2, -2, 80, 0, 208, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0);


            // There is no else branch, so nothing is charged or changed when no record is found.
            if (HOKEN_EXIST(tmprec))
            {
                SBL_JYOUTAI_KETUSTEI(_REC, _LOGIC, HokenDefined.HO_MUKOU);
            }
        }
    }
}
