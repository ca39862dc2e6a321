/*
 * Books the record's master points under logic 0-18721 when a record with logic 1200 is found at
 * search level 6. Otherwise it sets the record to HO_MUKOU for this logic. No past records are
 * requested.
 */
using System;
using System.Windows.Forms;

using SBLBase;
using SailBoatLib;
using System.Collections.Concurrent;

namespace SBLogic
{
	//	'-------------------------------------------------------------------------------
	//	'処理概要　：1.0-MASTER(1200)
    //  'H23.1.1～のレジメン算定
    //  '複数回算定可を想定していない(a=aとして後続処理に渡している)
	//  '2024/06/28 20240401版 2024/6/10リリース10 SBLogic_HKS202404から持ち込み
    //	'-------------------------------------------------------------------------------

    /// <summary>
    /// SBLogic for HP0202404 (ID:18721 レジメン)
    /// Revised:2024/06/28
    /// ・2024/06/28 新規作成
    /// </summary>
    public class SBL18721HP_HKS202406 : SBLBaseHP_HKS202406, ISBLogicHP
    {

        private string[] MyLogic = { "0-18721" };
        private string[] MyReadPast = { };

        private short MySBPhase = HokenDefined.SBPHASE_DEFAULT;


        public SBL18721HP_HKS202406()
        {
        }

        public override short SBPhase()
        {
            return MySBPhase;
        }
        public override UInt32[] GetLogicsHP()
        {
            return ParseMyLogic(MyLogic);
        }
        public override string[] ReadPast()
        {
            return MyReadPast;
        }


        protected override void CalcHP_Core()
        {
            int a = REC();
            UInt32 aLogic = GetChildLogic();

            // Unlike the searches in the other classes, this search passes no R_MUKOU_MUSHI_REC
            // value.
            int c = SBL_SEARCH_1_BY_LC(a, 1200, 6, 0, 0, 0, 0, 0, 0, 0, 0, 0);
            if (HOKEN_EXIST(c))
            {
                SBL_SANTEI(a, a, aLogic, MASTER_TEN(a), 1);
            }
            else
            {
                // Either branch settles the record, so the method always ends with points booked
                // or with the record set to HO_MUKOU.
                SBL_JYOUTAI_KETUSTEI(a, aLogic, HokenDefined.HO_MUKOU);
            }

            return;
        }
    }
}
