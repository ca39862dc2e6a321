/*
 * Prices code 4212 from the count that SBL_COUNT_SUM_LC_COMEH_DAYS2 returns for the codes 4212,
 * 4213, 16604 and 16323, then adds an age-based add-on for patients under six. MyReadPast lists
 * the same four codes as the count. Init, ENDDATE and CalcHP only forward to the base class.
 */
using System;
using System.Runtime.InteropServices;

using SailBoatLib;
using SBLBase;

namespace SBLogic
{
    /// <summary>
    /// [4212]医科外来管理加算（月１回に限り）
    /// </summary>
    [ClassInterface(ClassInterfaceType.None)]
    [AutomationProxy(false)]
    public class SBL4212HP_HKS202406 : SBLBaseHP_HKS202406, ISBLogicHP
    {
        #region メンバ定義
        private string[] MyLogic = { "0-4212" };
        private string[] MyReadPast = {  "4212,週,0,1,4212,0,0,0,1",
                                         "4212,週,0,1,4213,0,0,0,1",
                                         "4212,週,0,1,16604,0,0,0,1",
                                         "4212,週,0,1,16323,0,0,0,1"
            };
        private short MySBPhase = HokenDefined.SBPHASE_DEFAULT;
        #endregion

        #region プロパティ実装
        public override UInt32[] GetLogicsHP()
        {
            return ParseMyLogic(MyLogic);
        }
        public override string[] ReadPast()
        {
            return MyReadPast;
        }
        #endregion

        #region コンストラクタ
        public SBL4212HP_HKS202406()
        {
        }
        #endregion

        /// <summary>
        /// 初期化関数
        /// </summary>
        /// <param name="oVT">SBLからの引数</param>
        public override void Init(object[] oVT)
        {
            base.Init(oVT);
        }

        /// <summary>
        /// 適用終了年月日を返す
        /// </summary>
        /// <returns>適用終了年月日 (0:指定なし)</returns>
        public override Int64 ENDDATE()
        {
            return base.ENDDATE();
        }

        /// <summary>
        /// フェイズ情報を返す
        /// </summary>
        /// <returns>判定パターン識別フラグ</returns>
        public override short SBPhase()
        {
            return MySBPhase;
        }

        public override void CalcHP(Int32 AlgoHandle, Int32 AlgoRec, Int32 Algologic, Int32 Algo_Hoken_if_buf)
        {
            base.CalcHP(AlgoHandle, AlgoRec, Algologic, Algo_Hoken_if_buf);
        }

        protected override void CalcHP_Core()
        {
            int e;
            float d_ten;
            int d_jun, s_sum_jun;
            int s_base_jun = 0;

            // Only s_sum_jun is used later. e, d_ten and d_jun are out arguments the call
            // requires.
            SBL_COUNT_SUM_LC_COMEH_DAYS2(rec, new uint[] { logic,
                                 4213,
                                 16604,
                                 16323,
                                 0
            }, 1, 3, 0, 112, 0, 0, 0, 0, 0, out e, out d_ten, out d_jun, out s_sum_jun);

            // A count under 4, such as 3, prices with GETTEN_LOC index 0 and
            // TEN_ZAITA_MAKKIKANGO11. A count of 4 or more uses index 1 with
            // TEN_ZAITA_MAKKIKANGO12 and also calls SETDENCD_LOC with 1.
            HOKEN_IF(s_sum_jun < 4);
            SBL_SANTEI(rec, rec, logic, (int)GETTEN_LOC(rec, 0, (float)TEN_ZAITA_MAKKIKANGO11()), 1);
            HOKEN_ELSE();
            SBL_SANTEI(rec, rec, logic, (int)GETTEN_LOC(rec, 1, (float)TEN_ZAITA_MAKKIKANGO12()), 1);
            SETDENCD_LOC(rec, 1);
            HOKEN_END_IF();
            HOKEN_IF(hoken[rec].NENREI() < 6);//６才満未満
            // This test is nested inside the age test. When a 5907 item exists, add-on 256 uses
            // GETTEN_CODE index 2 with last argument 180 and then calls SET_HOKEN_SEQ2. Otherwise
            // it uses index 0 with 130.
            HOKEN_IF(HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 5907, 6, 0, 0, 0, 0, R_MUKOU_MUSHI_REC, 0, 0, 98, 98)));
            SBL_KASAN_AND_SETLOC(CM_KASAN, 256, GETTEN_CODE(CM_KASAN, 256, 2, 180), ref s_base_jun, ref rec);
            SET_HOKEN_SEQ2(s_base_jun, 2);
            HOKEN_ELSE();
            SBL_KASAN_AND_SETLOC(CM_KASAN, 256, GETTEN_CODE(CM_KASAN, 256, 0, 130), ref s_base_jun, ref rec);
            HOKEN_END_IF();
            HOKEN_END_IF();
        }
    }
}
