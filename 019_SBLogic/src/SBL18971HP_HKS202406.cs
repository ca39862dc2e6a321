/*
 * Prices code 18971 as a monthly fee whose points depend on how many items with this logic were
 * counted. CalcHP_Core may exit early in a deferred DPC phase, then counts the items three times
 * with different scope codes. Under the late-phase setting, differing counts hand work to logic
 * 18972 through HC07.DeferCall, and on the main-insurance receipt the method stops there.
 * Otherwise it picks one of four tiers by count and builds the total with MAKE_TOTAL_MARUME. Init,
 * STARTDATE, ENDDATE and CalcHP only forward to the base class.
 */
using System;
using System.Runtime.InteropServices;

using SailBoatLib;
using SBLBase;

namespace SBLogic
{
    /// <summary>
    /// [18971]自己検査判断料（遺伝学的検査を含む）（1月につき）
    /// </summary>
    [ClassInterface(ClassInterfaceType.None)]
    [AutomationProxy(false)]
    public class SBL18971HP_HKS202406 : SBLBaseHP_HKS202406, ISBLogicHP
    {
        #region メンバ定義
        private string[] MyLogic = { "0-18971" };
        /// <summary>
        /// Empty, so ReadPast returns no past-read entries.
        /// </summary>
        private string[] MyReadPast = { };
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
        public SBL18971HP_HKS202406()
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
        /// 適用開始年月日を返す
        /// </summary>
        /// <returns>適用開始年月日</returns>
        public override Int64 STARTDATE()
        {
            return base.STARTDATE();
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
            //レセプト情報取得用
            int ref_ent;

            // In DPC data mode 2 during a deferred call, a prior result for logic 992 with
            // HO_MUKOU set ends the calculation.
            if (GB01.GB_G_DPCDataMode == 2 &&
                HC07.CurrentPhaseInDeferCall == 1)
            {
                ref_ent = GETRONRIKEKKA(rec, 992);
                if ((ref_ent & HokenDefined.HO_MUKOU) != 0)
                {
                    return;
                }
            }

            int base_cd;

            int e;

            //検査項目数取得用
            int s_num_amari, m_count_amari, m_count_all;
            float s_amari, m_amari, m_marume;

            // base_cd scopes the first count. It drops to 0 only under the late-phase setting,
            // when KENSA_MARUME2 is false and CheckHokenChigai returns neither 1 nor 2.
            base_cd = HokenDefined.R_SAME_HOKEN;
            if (HokenDefined.GS.SBL_KENSA_BUNTEN_LATEPHASE == 1)
            {
                if (KENSA_MARUME2(rec) == false)
                {
                    if (CheckHokenChigai(rec) != 1 &&
                        CheckHokenChigai(rec) != 2)
                        base_cd = 0;
                }
            }

            // UseMenjyo switches the count argument from 5 to 6 and the total's scope from
            // R_1RAIIN to R_1SHOHOU. It is true when KENSA_MARUME2 is true or a 19132 item exists.
            bool UseMenjyo = KENSA_MARUME2(rec) || HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 19132, 6, 0, 0, 0, 0, R_MUKOU_MUSHI_REC, 0, 0, 0, 0));

            //その月の件数（マル未満、もしくはマル回数＋項目数＆合計点数の取得
            SBL_COUNT_SUM_LC_MARUME(rec, new uint[] { logic, 0 }, 2, (UseMenjyo) ? 6 : 5, 0, 0, 0, 0, base_cd, out s_num_amari, out s_amari);
            // The three counts share every argument except the scope code: base_cd, R_SAME_HOKEN2
            // and R_SAME_HOKEN3. The later tests compare s_num_amari with the other two.
            SBL_COUNT_SUM_LC_MARUME(rec, new uint[] { logic, 0 }, 2, (UseMenjyo) ? 6 : 5, 0, 0, 0, 0, HokenDefined.R_SAME_HOKEN2, out m_count_amari, out m_amari);
            SBL_COUNT_SUM_LC_MARUME(rec, new uint[] { logic, 0 }, 2, (UseMenjyo) ? 6 : 5, 0, 0, 0, 0, HokenDefined.R_SAME_HOKEN3, out m_count_all, out m_marume);

            if (HokenDefined.GS.SBL_KENSA_BUNTEN_LATEPHASE == 1)
            {
                // For example, CheckHokenChigai 0 with s_num_amari equal to m_count_all defers. A
                // value of 1 never defers, and a value of 2 defers only when those two counts are
                // equal.
                if (KENSA_MARUME2(rec) == false && s_num_amari != m_count_amari)
                {
                    if ((CheckHokenChigai(rec) != 0 &&
                         CheckHokenChigai(rec) != 2)
                        || s_num_amari == m_count_all)
                    {
                        if (CheckHokenChigai(rec) != 1)
                        {
                            HC07.DeferCall(PHALGO_STRUCT(), (int)logic, 18972, 1);
                            // Returns right after the deferral on the main-insurance receipt.
                            // Other receipts still price below.
                            if (HOKEN_HOUBETSU_IsShuhoken(rec) == 1 /*TRUE*/) //主保険のレセプトならば
                            {
                                return;
                            }
                        }
                    }
                }
            }

            // The tier depends on s_num_amari. Any count of 4 or more, such as 7, takes GETTEN
            // index 3. Counts of 3 and 2 take indices 2 and 1. Anything else, including 0 or 1,
            // uses the summed s_amari directly.
            HOKEN_IF(s_num_amari >= 4);
            //4項目以上
            e = MAKE_TOTAL_MARUME(((UseMenjyo) ? R_1SHOHOU : R_1RAIIN) | base_cd, new uint[] { logic, 0 }, CM_KASAN, TOTAL_KENSA1_BASE, s_num_amari, GETTEN(rec, 18971, 71, 11010, 3, 8000));
            KENSAKOUMOKUNUMSTR_IJYOU(e, 3);
            HOKEN_ELSE_IF(s_num_amari == 3);
            //3項目
            e = MAKE_TOTAL_MARUME(((UseMenjyo) ? R_1SHOHOU : R_1RAIIN) | base_cd, new uint[] { logic, 0 }, CM_KASAN, TOTAL_KENSA1_BASE, s_num_amari, GETTEN(rec, 18971, 71, 11010, 2, 6000));
            KENSAKOUMOKUNUMSTR_IJYOU(e, 2);
            HOKEN_ELSE_IF(s_num_amari == 2);
            //2項目
            e = MAKE_TOTAL_MARUME(((UseMenjyo) ? R_1SHOHOU : R_1RAIIN) | base_cd, new uint[] { logic, 0 }, CM_KASAN, TOTAL_KENSA1_BASE, s_num_amari, GETTEN(rec, 18971, 71, 11010, 1, 4000));
            KENSAKOUMOKUNUMSTR_KOUMOKU(e, 1);
            HOKEN_ELSE();
            //1項目
            e = MAKE_TOTAL_MARUME(((UseMenjyo) ? R_1SHOHOU : R_1RAIIN) | base_cd, new uint[] { logic, 0 }, CM_KASAN, TOTAL_KENSA1_BASE, s_num_amari, s_amari);
            KENSAKOUMOKUNUMSTR_HANI(e, -1, -1);
            HOKEN_END_IF();
        }
    }
}
