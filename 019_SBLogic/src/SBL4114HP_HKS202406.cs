/*
 * Evaluates logics 4114 and 18684. In DPC data mode 2, logic 4114 hands over to 18684 and stops.
 * Otherwise the code looks for a 16845 record and applies two invalidation calls under code 992,
 * whose exception lists depend on that result. When 16845 is present, the first call exempts more
 * codes but only the SHIDOU category. When it is absent, the first call exempts fewer codes but
 * adds KENSA and CHUSHA, and the monthly call no longer exempts 1941, 1942 and 16845.
 */
using SailBoatLib;
using SBLBase;

namespace SBLogic
{
    /// <summary>
    /// 麻薬施用
    /// 【機造試験後】
    /// </summary>
    [System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None), System.Runtime.InteropServices.AutomationProxy(false)]
    public class SBL4114HP_HKS202406 : SBLBaseHP_HKS202406, ISBLogicHP
    {
        /// <summary>
        /// このメソッドで判定するレセプト電算コードを配列に保存
        /// </summary>
        string[] MyLogic = new string[] { "0-4114", "0-18684" };
        /// <summary>
        /// このロジックで処理される遡及情報の、遡及元の電算コードを保存
        /// </summary>
        string[] MyReadPast = new string[] { };
        /// <summary>
        /// SBPhaseメソッドの戻り値を保存
        /// </summary>
        short MySBPhase = SBLBase.HokenDefined.SBPHASE_DEFAULT;

        /// <summary>
        /// 引数で与えられたロジックのリストを返却する
        /// </summary>
        /// <returns>ロジック番号のリスト</returns>
        public override uint[] GetLogicsHP()
        {
            return ParseMyLogic(MyLogic);
        }

        public override string[] ReadPast()
        {
            return MyReadPast;
        }

        /// <summary>
        /// この判定が組み込まれエンジンが使用される前に、評価に使用するパラメータを初期化する。
        /// </summary>
        public override void Init(object[] oVT)
        {
            base.Init(oVT);
        }

        public override long ENDDATE()
        {
            return base.ENDDATE();
        }

        public override short SBPhase()
        {
            return MySBPhase;
        }

        public override void CalcHP(int AlgoHandle, int AlgoRec, int Algologic, int Algo_Hoken_if_buf)
        {
            base.CalcHP(AlgoHandle, AlgoRec, Algologic, Algo_Hoken_if_buf);
        }

        protected override void CalcHP_Core()
        {
            int erflg = 0;

            if (logic == 4114 && GB01.GB_G_DPCDataMode == 2)
            {
                // 18684 is queued through DeferCall; logic 18684 itself never takes this exit.
                HC07.DeferCall(PHALGO_STRUCT(), (int)logic, 18684, 1);
                return;
            }
            // Sets the working insurance location from rec's insurance record before any search
            // runs.
            SET_ALGO_HOKEN_LOC(GET_HOKEN_REC(rec));

            // erflg holds a record index from a search made with R_MUKOU_MUSHI_REC, not a flag,
            // and it is only tested through HOKEN_EXIST.
            erflg = SBL_SEARCH_1_BY_LC(rec, 16845, 8, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0);

            //「外来管理加算」が存在している場合
            HOKEN_IF(HOKEN_EXIST(erflg));
            {
                // Every code and category list ends with 0; keep that 0 last when adding entries.
                SBL_MUKOU_KO_LC_ID1_REIGAI(rec, logic, 992,
                             new uint[] { 1941, 1942, 4114, 4101, 4108, 14909, 14904, 14908,
                                          16319, 14087, 16387, 16388, 18973, 16845, 0
                             },
                             new uint[] { (uint)HokenDefined.SHIDOU, 0
                             }, 2, 0, 80, 0, 96, HokenDefined.R_GAIRAI_REC);
                // If the location no longer matches rec's insurance record after the call, the
                // algorithm record is reset from SRCH_HOKEN_LOC(rec) and rec is reloaded from
                // REC(), so the monthly call below works on that record.
                if (HOKEN_LOC() != GET_HOKEN_REC(rec))
                {
                    SET_ALGO_REC(SRCH_HOKEN_LOC(rec));
                    rec = REC();
                }
                // In this branch the monthly check (R_CAL_1M with outpatient records) exempts
                // 1555, this logic, 1941, 1942 and 16845.
                MUKOU_KO_LC_ID3_REI_REIS(HokenDefined.R_CAL_1M | HokenDefined.R_GAIRAI_REC, logic, 992,
                             new uint[] { (uint)HokenDefined.SONOTAMAX, 0 },
                             new uint[] { 1555, logic, 1941, 1942, 16845, 0 },
                             new uint[] { 5895, 0 });
            }
            //「外来管理加算」が存在していない場合
            HOKEN_ELSE();
            {
                SBL_MUKOU_KO_LC_ID1_REIGAI(rec, logic, 992,
                             new uint[] { 4114, 14909, 14904, 14908, 16319, 14087, 16387, 16388, 18973, 0
                             },
                             new uint[] { (uint)HokenDefined.SHIDOU,
                                          (uint)HokenDefined.KENSA,
                                          (uint)HokenDefined.CHUSHA,
                                          0
                             }, 2, 0, 80, 0, 96, HokenDefined.R_GAIRAI_REC);
                if (HOKEN_LOC() != GET_HOKEN_REC(rec))
                {
                    SET_ALGO_REC(SRCH_HOKEN_LOC(rec));
                    rec = REC();
                }
                // Only 1555 and this logic are exempt in this branch.
                MUKOU_KO_LC_ID3_REI_REIS(HokenDefined.R_CAL_1M | HokenDefined.R_GAIRAI_REC, logic, 992,
                             new uint[] { (uint)HokenDefined.SONOTAMAX, 0 },
                             new uint[] { 1555, logic, 0 },
                             new uint[] { 5895, 0 });

            }
            HOKEN_END_IF();
        }
    }//end of class SBL4114
}
