/*
 * Sets the record's second sequence value to 2 when item 1877 is found on it, and to 1 otherwise;
 * the search uses the R_MUKOU_MUSHI_REC option. The other overrides only return this class's
 * fields or pass straight to the base, so CalcHP_Core holds all of the logic.
 */
using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using SBLBase;
using static SBLBase.SBLCommon;
using static SBLBase.HokenDefined;
using SailBoatLib;

namespace SBLogic
{
    /// <summary>
    /// 療養病床療養環境加算情報区分ごとの該当期間
    /// </summary>
    [ClassInterface(ClassInterfaceType.None)]
    [AutomationProxy(false)]
    public class SBL18550HP_HKS202406 : SBLBaseHP_HKS202406, ISBLogicHP
    {
        private string[] MyLogic = { "0-18550" };
        private string[] MyReadPast = { };
        private short MySBPhase = SBPHASE_DEFAULT;

        public override uint[] GetLogicsHP()
        {
            return ParseMyLogic(MyLogic);
        }

        public override string[] ReadPast()
        {
            return MyReadPast;
        }

        public override void Init(object[] oVT)
        {
            base.Init(oVT);
        }

        /// <summary>
        /// STARTDATE and ENDDATE only call the base versions, so the date range is the base
        /// class's.
        /// </summary>
        public override Int64 STARTDATE()
        {
            return base.STARTDATE();
        }

        public override Int64 ENDDATE()
        {
            return base.ENDDATE();
        }

        public override Int16 SBPhase()
        {
            return MySBPhase;
        }

        //----------------------------------------------------------------------
        // 算定計算のメインはここから
        //----------------------------------------------------------------------
        public override void CalcHP(Int32 AlgoHandle, Int32 AlgoRec, Int32 Algologic, Int32 Algo_Hoken_if_buf)
        {
            base.CalcHP(AlgoHandle, AlgoRec, Algologic, Algo_Hoken_if_buf);
        }

        protected override void CalcHP_Core()
        {
            int fuzokukoumei = SBL_SEARCH_1_BY_LC(rec, 1877, 6, 0, 0, 0, 0, R_MUKOU_MUSHI_REC);
            // The choice rests on the search result alone; no date or stay length enters it, so
            // the value set is always exactly 1 or 2.
            if (HOKEN_EXIST(fuzokukoumei))
            {
                SET_HOKEN_SEQ2(rec, 2);
            }
            else
            {
                SET_HOKEN_SEQ2(rec, 1);
            }
        }
    }
}
