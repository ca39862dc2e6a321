/*
 * Handles logic 18532 and requests yearly past data for it and for 4721, 4079 and 14806.
 * CalcHP_Core starts from rec's MASTER_TEN date and passes it through the discharge and reduction
 * helpers. It then counts inpatient days over those logics and adds id_14 from any 19174 record.
 * Above 180 days the logic is marked invalid; otherwise SBL_SANTEI_CK runs with the adjusted date.
 * The method then redirects to 18533 when a 1308, 1309 or 4656 record exists, may move rec to the
 * copied record, and applies the addition helpers unless cm_Gaihaku returns true.
 */
using SailBoatLib;
using SBLBase;

namespace SBLogic
{
    /// <summary>現状届出チェック（尿失禁等リハ）追加</summary>
    public class SBL18532HP_HKS202406 : SBLBaseHP_HKS202406, ISBLogicHP
    {
        private string[] MyLogic = new string[]
        {
            "0-18532"
        };

        /// <summary>
        /// These are the same logic numbers that FindARRAY counts later, plus the running logic.
        /// </summary>
        private string[] MyReadPast = new string[]
        {
            "18532,年,1,0,18532,0,0,0,1",
            "18532,年,1,0,4721,0,0,0,1",
            "18532,年,1,0,4079,0,0,0,1",
            "18532,年,1,0,14806,0,0,0,1",
        };

        private short MySBPhase = HokenDefined.SBPHASE_DEFAULT;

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

        public override long STARTDATE()
        {
            return base.STARTDATE();
        }

        public override long ENDDATE()
        {
            return base.ENDDATE();
        }

        public override short SBPhase()
        {
            return this.MySBPhase;
        }

        public override void CalcHP(int AlgoHandle, int AlgoRec, int Algologic, int Algo_Hoken_if_buf)
        {
            base.CalcHP(AlgoHandle, AlgoRec, Algologic, Algo_Hoken_if_buf);
        }

        protected override void CalcHP_Core()
        {
            int nyuuin = 0;
            int staffDate = 0;
            int rec_lastday = 0;

            int nen = 0;
            float dummy = 0;
            int stay_ck_rec;

            //自データ
            rec_lastday = hoken[rec].MASTER_TEN();
            // staffDate keeps the unadjusted date, while rec_lastday is changed by reference in
            // the calls that follow.
            staffDate = rec_lastday;

            //退院日探索（現状届出用）
            SBL_NYUIN_GENGAKU(rec, ref rec_lastday, HokenDefined.TRUE, HokenDefined.TRUE, HokenDefined.FALSE, HokenDefined.FALSE);
            // SET_NUM is bracketed by a condition: GS.SBL_NYUIN_GAIHAKU must be 1 and the search
            // must have moved rec_lastday away from staffDate.
            HOKEN_IF(HokenDefined.GS.SBL_NYUIN_GAIHAKU == 1 && staffDate != rec_lastday);
            SET_NUM(ref staffDate, rec_lastday);
            HOKEN_END_IF();

            //特定入院基本料の場合、期間起算日で算定開始となった場合の退院日を当起算日とする
            cm_H14TokuteiNyuinGensan(rec, ref rec_lastday);

            // Each helper receives the rec_lastday left by the one before it, so changing their
            // order changes the final date.
            cm_H14TokuteiNyuinRyouTouGensan(rec, HO_FLAG(), ref rec_lastday, hoken[rec].MASTER_TEN());
            //病床機能報告対応・入院料減算減点対応
            H30_NYUUIN_GENSAN(rec, HO_FLAG(), ref rec_lastday, hoken[rec].MASTER_TEN());

            //入院日数算定
            nyuuin = HokenDefined.R_NYUINBI;
            // Slot 3 is filled with the running logic so that its own days are counted too.
            uint[] FindARRAY = { 4721, 4079, 14806, 0, 0 };
            FindARRAY[3] = logic;
            // nen receives the day count, and dummy is not read afterwards.
            COUNT_SUM_LC(nyuuin, FindARRAY, 1, out nen, out dummy);
            stay_ck_rec = SBL_SEARCH_1_BY_LC(rec, 19174, 5, 0, 0, 0, 0, 0, 0, 0, 0, 0);
            if (HOKEN_EXIST(stay_ck_rec))
            {
                // For example, a count of 170 plus an id_14 of 15 gives 185, which exceeds 180 and
                // marks the logic invalid.
                nen += (int)hoken[stay_ck_rec].id_14;
            }

            // Exactly 180 days still takes the else branch.
            if (nen > 180)
            {
                SBL_JYOUTAI_KETUSTEI(rec, logic, HokenDefined.HO_MUKOU);
            }
            else
            {
                //経過措置サイン
                SBL_SANTEI_CK(
                    rec,
                    (int)SearchPeriod.同一施設同一保険中,
                    (int)HokenTekiyou.しない,
                    (int)CrossOption.検索しない,
                    (int)CrossOption.検索しない,
                    0,
                    (int)HOKEN_KIND.算定罫線,
                    logic,
                    rec_lastday);
            }
           
            //λ逆参照
            SET_ALGO_HOKEN_LOC(GET_HOKEN_REC(rec));

            HOKEN_IF(HOKEN_EXIST(base.SBL_SEARCH_1_BY_LC_ARRAY(rec, new uint[] { 1308, 1309, 4656, 0}, (int)SearchPeriod.今回データのみ, 0,0,0,0,0,0,0,0,0)));
            if (HO_FLAG() == true)
            {
                // The redirect to 18533 uses rec as both of its record arguments.
                RedirectLogicHP(PHALGO_STRUCT(), rec, rec, 18533);
            }
            HOKEN_END_IF();

            // If the hoken location differs from rec's own, rec is replaced by the record found
            // there, so the helpers below work on that record.
            if (HOKEN_LOC() != GET_HOKEN_REC(rec))
            {
                SET_ALGO_REC(SRCH_HOKEN_LOC(rec));
                rec = REC();
            }

            //外泊サインが無ければ
            HOKEN_IF(!cm_Gaihaku(rec, logic, HO_FLAG(), staffDate));
            cm_RinShouKenshuu_Kasan(rec, logic, HO_FLAG());
            cm_Ritou_Kasan(rec, logic, HO_FLAG());
            cm_SeiShinKaSoChi_Kasan(rec, logic, HO_FLAG());
            cm_SeiShinKaOukyu_Kasan(rec, logic, HO_FLAG());
            //2016年3月改定
            cm_NiruiKansenshouKanjaRyouyou_Kasan(rec, logic, HO_FLAG());
            cm_KyoudoKoudouShougai_Kasan(rec, logic, HO_FLAG());
            cm_JyuudoAlcholIzonshou_Kasan(rec, logic, HO_FLAG());
            cm_SesshokuShougai_Kasan(rec, logic, HO_FLAG());
            cm_IryouAnzzenTaisakuJisshi_kasan(rec, logic, HO_FLAG());
            cm_JyokusouHiRiskKanjaCare_kasan(rec, logic, HO_FLAG());
            cm_IshiJimuSagyouHojoTaisei_Kasan(rec, logic, HO_FLAG());
            //2023年6月改定
            cm_NiruiKansenshouKanjaRyouyou_Kasan_new(rec, logic, HO_FLAG());
            HOKEN_END_IF();
        }
    }
}
