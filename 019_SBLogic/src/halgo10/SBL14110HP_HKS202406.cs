/*
 * Applies follow-on logics to every record found under this logic for rec. Whether a record with
 * logic 5927 exists selects one of two nearly identical passes. The passes differ in the flag
 * given to SBL_YUKOU_HI_TEN_LC_WITHOUT_ID (9 or 6) and in a few conditions. For each found record
 * MURLC, a section where HOKEN_HOUBETSU_isRousai(rec) holds handles 5451 and 14950, and the
 * opposite section handles 14950, 16401 and 16630. Each check requires its own record, a time
 * window on the ID_SUUJI_SHUSHOKU record and a masked logic result other than HO_MUKOU; otherwise
 * it passes HO_MUKOU to SBL_JYOUTAI_KETUSTEI.
 */
using SailBoatLib;
using SBLBase;

namespace SBLogic.halgo10
{
    using System;
    using System.Runtime.InteropServices;

    [ClassInterface(ClassInterfaceType.None), AutomationProxy(false)]
    public class SBL14110HP_HKS202406 : SBLBaseHP_HKS202406, ISBLogicHP
    {
        // Lamda式はパフォーマンスが非常に悪く、また、C++や C++CLI　等の他言語サーバービルドでowner rogic list(13,914　などの特定用途値)　を初期化できないバグもあるため、廃止
        private string[] MyLogic = new string[] { "0-14110" };
        /// <summary>
        /// This is a single comma-separated entry that starts and ends with this logic's number.
        /// ReadPast returns it as stored.
        /// </summary>
        private string[] MyReadPast = new string[] { "14110,日,0,1,14110,0,0,0,1" };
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

        public override Int64 ENDDATE()
        {
            return base.ENDDATE();
        }


        public override short SBPhase()
        {
            return MySBPhase;
        }

        public override void CalcHP(int AlgoHandle, int AlgoRec, int Algologic, int Algo_Hoken_if_buf)
        {

            // 宣言なし
            base.CalcHP(AlgoHandle, AlgoRec, Algologic, Algo_Hoken_if_buf);
        }

        protected override void CalcHP_Core()
        {
            // 宣言
            var MURLC = 0;
            int kusetrec = 0;
            int i;
            // This three-slot buffer is passed by ref to every CHECK_KIKANNAI_GETKIKAN call, and
            // each call reuses the same array.
            int[] huyukikan = new int[3];
            int jyu_rousai_rec;
            int shushoku_rec = -1;
            bool jyu_mon_flag;
            Array recbuf;

            // プログラム始
            recbuf = new int[50];
            // recbuf has 50 int slots. SBL_SEARCH_BY_LC returns a count, and both loops read only
            // that many leading entries as record indices.
            var sbl_search_by_lc_instant_results = SBL_SEARCH_BY_LC(rec, logic, 4, 0, 0, 0, 0, 0, 0, 0, 0, 0, ref recbuf);

            // The existence of a 5927 record picks the first pass (flag 9) or, after HOKEN_ELSE,
            // the second pass (flag 6).
            jyu_rousai_rec = SBL_SEARCH_1_BY_LC(rec, 5927, 4, 0, 0, 0, 0, 0, 0, 0, 0, 0);
            HOKEN_IF(HOKEN_EXIST(jyu_rousai_rec));
            if (HO_FLAG())
            {
                // This is called once before the loop, with 9 combined with HALGO_BY_ID_SUM by
                // bitwise OR; the second pass uses 6 in the same place.
                SBL_YUKOU_HI_TEN_LC_WITHOUT_ID(rec, 4, 0, 0, 0, 0, 0, logic, 9 | HokenDefined.HALGO_BY_ID_SUM);
                // The loop bound is the count returned by the search; a count of 0 means the body
                // never runs.
                for (i = 0; i < sbl_search_by_lc_instant_results; i++)
                {
                    // Array.GetValue returns the entry boxed as object, so it is cast back to int
                    // to give the found record MURLC.
                    MURLC = (int)recbuf.GetValue(i);
                    // This opens the section for HOKEN_HOUBETSU_isRousai(rec). It closes at the
                    // HOKEN_END_IF after the 14950 check, and the negated section follows.
                    HOKEN_IF(HOKEN_HOUBETSU_isRousai(rec));
                    // jyu_mon_flag restarts as false for every MURLC and becomes true for id_3_5
                    // of 1136, 1138, 1143, 1145 or 1160. For example, 1160 sets it, but 1499 does
                    // not in this pass.
                    jyu_mon_flag = false;
                    HOKEN_IF(hoken[MURLC].id_3_5 == 1136 || hoken[MURLC].id_3_5 == 1138 || hoken[MURLC].id_3_5 == 1143 || hoken[MURLC].id_3_5 == 1145);
                    if (HO_FLAG())
                    {
                        jyu_mon_flag = true;
                    }
                    HOKEN_END_IF();

                    HOKEN_IF(hoken[MURLC].id_3_5 == 1160);
                    if (HO_FLAG())
                    {
                        jyu_mon_flag = true;
                    }
                    HOKEN_END_IF();

                    // 難病疾患(5451)
                    kusetrec = SBL_SEARCH_1_BY_LC(MURLC, 5451, 6, 0, 0, 0, 0, 0, 0, 0, 0, 0);
                    // For 5451, rec must be an inpatient record, a 5451 record must be found under
                    // MURLC, and jyu_mon_flag must be set.
                    HOKEN_IF(hoken[rec].IS_NYUIN() && HOKEN_EXIST(kusetrec) && jyu_mon_flag);
                    // 有効フラグ
                    HOKEN_IF(!((HokenDefined.SBLF.MI_SBL_GET_RONRI_KEKKA(PHALGO_STRUCT(), MURLC, logic) & HokenDefined.HO_YUMU_MA) == HokenDefined.HO_MUKOU));
                    {
                        // This is reached under the test that masks this logic's result on MURLC
                        // with HO_YUMU_MA and rejects HO_MUKOU. SBL_SANTEI gets
                        // MASTER_TEN(kusetrec) and count 1, and SETDENCD_LOC is then applied with
                        // 30.
                        SBL_SANTEI(kusetrec, MURLC, 5451, MASTER_TEN(kusetrec), 1);
                        // コード保持
                        SETDENCD_LOC(kusetrec, 30);
                    }
                    HOKEN_ELSE();
                    {
                        // A failure of either the inner result test or the outer condition passes
                        // HO_MUKOU for 5451 on kusetrec.
                        SBL_JYOUTAI_KETUSTEI(kusetrec, 5451, HokenDefined.HO_MUKOU);
                    }
                    HOKEN_END_IF();
                    HOKEN_ELSE();
                    {
                        SBL_JYOUTAI_KETUSTEI(kusetrec, 5451, HokenDefined.HO_MUKOU);
                    }
                    HOKEN_END_IF();

                    // kusetrec and shushoku_rec are searched afresh before every check, so each
                    // check sees its own logic's record and the ID_SUUJI_SHUSHOKU record found
                    // with R_MUKOU_MUSHI_REC.
                    kusetrec = SBL_SEARCH_1_BY_LC(MURLC, 14950, 6, 0, 0, 0, 0, 0, 0, 0, 0, 0);
                    shushoku_rec = SBL_SEARCH_1_BY_CODE(MURLC, HokenDefined.ID_SUUJI_SHUSHOKU, 0, -1, 6, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0);
                    // In this section 14950 has no inpatient test. It needs only both records and
                    // a return of 1 from CHECK_KIKANNAI_GETKIKAN for the R_30DAYS window.
                    HOKEN_IF(HOKEN_EXIST(kusetrec) &&
                             HOKEN_EXIST(shushoku_rec) && CHECK_KIKANNAI_GETKIKAN(HokenDefined.R_30DAYS, shushoku_rec, ref huyukikan) == 1);
                    // This applies the same HO_YUMU_MA result test used for 5451, now to 14950. A
                    // failure at either level passes HO_MUKOU for 14950.
                    HOKEN_IF(!((HokenDefined.SBLF.MI_SBL_GET_RONRI_KEKKA(PHALGO_STRUCT(), MURLC, logic) & HokenDefined.HO_YUMU_MA) == HokenDefined.HO_MUKOU));
                    {
                        SBL_SANTEI(kusetrec, MURLC, 14950, MASTER_TEN(kusetrec), 1);
                    }
                    HOKEN_ELSE();
                    {
                        SBL_JYOUTAI_KETUSTEI(kusetrec, 14950, HokenDefined.HO_MUKOU);
                    }
                    HOKEN_END_IF();
                    HOKEN_ELSE();
                    {
                        SBL_JYOUTAI_KETUSTEI(kusetrec, 14950, HokenDefined.HO_MUKOU);
                    }
                    HOKEN_END_IF();
                    HOKEN_END_IF();

                    // This opens the section where HOKEN_HOUBETSU_isRousai(rec) is false. It holds
                    // 14950, 16401 and 16630 and closes at the HOKEN_END_IF that ends the loop
                    // body.
                    HOKEN_IF(!HOKEN_HOUBETSU_isRousai(rec));
                    kusetrec = SBL_SEARCH_1_BY_LC(MURLC, 14950, 6, 0, 0, 0, 0, 0, 0, 0, 0, 0);
                    shushoku_rec = SBL_SEARCH_1_BY_CODE(MURLC, HokenDefined.ID_SUUJI_SHUSHOKU, 0, -1, 6, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0);
                    // Here 14950 also requires an inpatient record, along with the same R_30DAYS
                    // window test.
                    HOKEN_IF(hoken[rec].IS_NYUIN() && HOKEN_EXIST(kusetrec) &&
                             HOKEN_EXIST(shushoku_rec) && CHECK_KIKANNAI_GETKIKAN(HokenDefined.R_30DAYS, shushoku_rec, ref huyukikan) == 1);
                    HOKEN_IF(!((HokenDefined.SBLF.MI_SBL_GET_RONRI_KEKKA(PHALGO_STRUCT(), MURLC, logic) & HokenDefined.HO_YUMU_MA) == HokenDefined.HO_MUKOU));
                    {
                        SBL_SANTEI(kusetrec, MURLC, 14950, MASTER_TEN(kusetrec), 1);
                    }
                    HOKEN_ELSE();
                    {
                        SBL_JYOUTAI_KETUSTEI(kusetrec, 14950, HokenDefined.HO_MUKOU);
                    }
                    HOKEN_END_IF();
                    HOKEN_ELSE();
                    {
                        SBL_JYOUTAI_KETUSTEI(kusetrec, 14950, HokenDefined.HO_MUKOU);
                    }
                    HOKEN_END_IF();

                    kusetrec = SBL_SEARCH_1_BY_LC(MURLC, 16401, 6, 0, 0, 0, 0, 0, 0, 0, 0, 0);
                    shushoku_rec = SBL_SEARCH_1_BY_CODE(MURLC, HokenDefined.ID_SUUJI_SHUSHOKU, 0, -1, 6, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0);
                    // 16401 uses the R_2WEEK window instead of R_30DAYS and, in this pass,
                    // requires an inpatient record.
                    HOKEN_IF(hoken[rec].IS_NYUIN() && HOKEN_EXIST(kusetrec) &&
                             HOKEN_EXIST(shushoku_rec) && CHECK_KIKANNAI_GETKIKAN(HokenDefined.R_2WEEK, shushoku_rec, ref huyukikan) == 1);
                    HOKEN_IF(!((HokenDefined.SBLF.MI_SBL_GET_RONRI_KEKKA(PHALGO_STRUCT(), MURLC, logic) & HokenDefined.HO_YUMU_MA) == HokenDefined.HO_MUKOU));
                    {
                        SBL_SANTEI(kusetrec, MURLC, 16401, MASTER_TEN(kusetrec), 1);
                    }
                    HOKEN_ELSE();
                    {
                        SBL_JYOUTAI_KETUSTEI(kusetrec, 16401, HokenDefined.HO_MUKOU);
                    }
                    HOKEN_END_IF();
                    HOKEN_ELSE();
                    {
                        SBL_JYOUTAI_KETUSTEI(kusetrec, 16401, HokenDefined.HO_MUKOU);
                    }
                    HOKEN_END_IF();

                    kusetrec = SBL_SEARCH_1_BY_LC(MURLC, 16630, 6, 0, 0, 0, 0, 0, 0, 0, 0, 0);
                    shushoku_rec = SBL_SEARCH_1_BY_CODE(MURLC, HokenDefined.ID_SUUJI_SHUSHOKU, 0, -1, 6, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0);
                    // 16630 uses R_2WEEK and requires an inpatient record, in both passes.
                    HOKEN_IF(hoken[rec].IS_NYUIN() && HOKEN_EXIST(kusetrec) &&
                             HOKEN_EXIST(shushoku_rec) && CHECK_KIKANNAI_GETKIKAN(HokenDefined.R_2WEEK, shushoku_rec, ref huyukikan) == 1);
                    HOKEN_IF(!((HokenDefined.SBLF.MI_SBL_GET_RONRI_KEKKA(PHALGO_STRUCT(), MURLC, logic) & HokenDefined.HO_YUMU_MA) == HokenDefined.HO_MUKOU));
                    {
                        SBL_SANTEI(kusetrec, MURLC, 16630, MASTER_TEN(kusetrec), 1);
                    }
                    HOKEN_ELSE();
                    {
                        SBL_JYOUTAI_KETUSTEI(kusetrec, 16630, HokenDefined.HO_MUKOU);
                    }
                    HOKEN_END_IF();
                    HOKEN_ELSE();
                    {
                        SBL_JYOUTAI_KETUSTEI(kusetrec, 16630, HokenDefined.HO_MUKOU);
                    }
                    HOKEN_END_IF();
                    HOKEN_END_IF();
                }
            }
            // This is the second pass, used when no 5927 record was found. It repeats the same
            // steps with flag 6, with the differences noted below.
            HOKEN_ELSE();
            if (HO_FLAG())
            {
                SBL_YUKOU_HI_TEN_LC_WITHOUT_ID(rec, 4, 0, 0, 0, 0, 0, logic, 6 | HokenDefined.HALGO_BY_ID_SUM);
                for (i = 0; i < sbl_search_by_lc_instant_results; i++)
                {
                    MURLC = (int)recbuf.GetValue(i);
                    HOKEN_IF(HOKEN_HOUBETSU_isRousai(rec));
                    jyu_mon_flag = false;
                    HOKEN_IF(hoken[MURLC].id_3_5 == 1136 || hoken[MURLC].id_3_5 == 1138 || hoken[MURLC].id_3_5 == 1143 || hoken[MURLC].id_3_5 == 1145);
                    if (HO_FLAG())
                    {
                        jyu_mon_flag = true;
                    }
                    HOKEN_END_IF();

                    HOKEN_IF(hoken[MURLC].id_3_5 == 1160);
                    if (HO_FLAG())
                    {
                        jyu_mon_flag = true;
                    }
                    HOKEN_END_IF();

                    // Only this pass also accepts id_3_5 1499 for jyu_mon_flag, so a MURLC with
                    // 1499 can meet the 5451 condition here but not in the first pass.
                    HOKEN_IF(hoken[MURLC].id_3_5 == 1499);
                    if (HO_FLAG())
                    {
                        jyu_mon_flag = true;
                    }
                    HOKEN_END_IF();

                    // 難病疾患(5451)
                    kusetrec = SBL_SEARCH_1_BY_LC(MURLC, 5451, 6, 0, 0, 0, 0, 0, 0, 0, 0, 0);
                    HOKEN_IF(hoken[rec].IS_NYUIN() && HOKEN_EXIST(kusetrec) && jyu_mon_flag);
                    // 有効フラグ
                    HOKEN_IF(!((HokenDefined.SBLF.MI_SBL_GET_RONRI_KEKKA(PHALGO_STRUCT(), MURLC, logic) & HokenDefined.HO_YUMU_MA) == HokenDefined.HO_MUKOU));
                    {
                        SBL_SANTEI(kusetrec, MURLC, 5451, MASTER_TEN(kusetrec), 1);
                        // コード保持
                        SETDENCD_LOC(kusetrec, 30);
                    }
                    HOKEN_ELSE();
                    {
                        SBL_JYOUTAI_KETUSTEI(kusetrec, 5451, HokenDefined.HO_MUKOU);
                    }
                    HOKEN_END_IF();
                    HOKEN_ELSE();
                    {
                        SBL_JYOUTAI_KETUSTEI(kusetrec, 5451, HokenDefined.HO_MUKOU);
                    }
                    HOKEN_END_IF();

                    kusetrec = SBL_SEARCH_1_BY_LC(MURLC, 14950, 6, 0, 0, 0, 0, 0, 0, 0, 0, 0);
                    shushoku_rec = SBL_SEARCH_1_BY_CODE(MURLC, HokenDefined.ID_SUUJI_SHUSHOKU, 0, -1, 6, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0);
                    HOKEN_IF(HOKEN_EXIST(kusetrec) &&
                             HOKEN_EXIST(shushoku_rec) && CHECK_KIKANNAI_GETKIKAN(HokenDefined.R_30DAYS, shushoku_rec, ref huyukikan) == 1);
                    HOKEN_IF(!((HokenDefined.SBLF.MI_SBL_GET_RONRI_KEKKA(PHALGO_STRUCT(), MURLC, logic) & HokenDefined.HO_YUMU_MA) == HokenDefined.HO_MUKOU));
                    {
                        SBL_SANTEI(kusetrec, MURLC, 14950, MASTER_TEN(kusetrec), 1);
                    }
                    HOKEN_ELSE();
                    {
                        SBL_JYOUTAI_KETUSTEI(kusetrec, 14950, HokenDefined.HO_MUKOU);
                    }
                    HOKEN_END_IF();
                    HOKEN_ELSE();
                    {
                        SBL_JYOUTAI_KETUSTEI(kusetrec, 14950, HokenDefined.HO_MUKOU);
                    }
                    HOKEN_END_IF();
                    HOKEN_END_IF();

                    HOKEN_IF(!HOKEN_HOUBETSU_isRousai(rec));
                    kusetrec = SBL_SEARCH_1_BY_LC(MURLC, 14950, 6, 0, 0, 0, 0, 0, 0, 0, 0, 0);
                    shushoku_rec = SBL_SEARCH_1_BY_CODE(MURLC, HokenDefined.ID_SUUJI_SHUSHOKU, 0, -1, 6, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0);
                    // Unlike the first pass, 14950 qualifies here either for an inpatient record
                    // or when CHECK_KEISAN_HANNI finds GET_KEISAN_DATE() between H2604_START_DATE
                    // and KEISAN_END_DATE. It still needs both records and the R_30DAYS window.
                    HOKEN_IF((hoken[rec].IS_NYUIN() || CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), HokenDefined.H2604_START_DATE, HokenDefined.KEISAN_END_DATE)) && HOKEN_EXIST(kusetrec) &&
                             HOKEN_EXIST(shushoku_rec) && CHECK_KIKANNAI_GETKIKAN(HokenDefined.R_30DAYS, shushoku_rec, ref huyukikan) == 1);
                    HOKEN_IF(!((HokenDefined.SBLF.MI_SBL_GET_RONRI_KEKKA(PHALGO_STRUCT(), MURLC, logic) & HokenDefined.HO_YUMU_MA) == HokenDefined.HO_MUKOU));
                    {
                        SBL_SANTEI(kusetrec, MURLC, 14950, MASTER_TEN(kusetrec), 1);
                    }
                    HOKEN_ELSE();
                    {
                        SBL_JYOUTAI_KETUSTEI(kusetrec, 14950, HokenDefined.HO_MUKOU);
                    }
                    HOKEN_END_IF();
                    HOKEN_ELSE();
                    {
                        SBL_JYOUTAI_KETUSTEI(kusetrec, 14950, HokenDefined.HO_MUKOU);
                    }
                    HOKEN_END_IF();

                    kusetrec = SBL_SEARCH_1_BY_LC(MURLC, 16401, 6, 0, 0, 0, 0, 0, 0, 0, 0, 0);
                    shushoku_rec = SBL_SEARCH_1_BY_CODE(MURLC, HokenDefined.ID_SUUJI_SHUSHOKU, 0, -1, 6, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0);
                    // Unlike the first pass, 16401 here has no inpatient test; it needs only both
                    // records and the R_2WEEK window.
                    HOKEN_IF(HOKEN_EXIST(kusetrec) &&
                             HOKEN_EXIST(shushoku_rec) && CHECK_KIKANNAI_GETKIKAN(HokenDefined.R_2WEEK, shushoku_rec, ref huyukikan) == 1);
                    HOKEN_IF(!((HokenDefined.SBLF.MI_SBL_GET_RONRI_KEKKA(PHALGO_STRUCT(), MURLC, logic) & HokenDefined.HO_YUMU_MA) == HokenDefined.HO_MUKOU));
                    {
                        SBL_SANTEI(kusetrec, MURLC, 16401, MASTER_TEN(kusetrec), 1);
                    }
                    HOKEN_ELSE();
                    {
                        SBL_JYOUTAI_KETUSTEI(kusetrec, 16401, HokenDefined.HO_MUKOU);
                    }
                    HOKEN_END_IF();
                    HOKEN_ELSE();
                    {
                        SBL_JYOUTAI_KETUSTEI(kusetrec, 16401, HokenDefined.HO_MUKOU);
                    }
                    HOKEN_END_IF();

                    kusetrec = SBL_SEARCH_1_BY_LC(MURLC, 16630, 6, 0, 0, 0, 0, 0, 0, 0, 0, 0);
                    shushoku_rec = SBL_SEARCH_1_BY_CODE(MURLC, HokenDefined.ID_SUUJI_SHUSHOKU, 0, -1, 6, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0);
                    // 16630 keeps the inpatient test, as in the first pass.
                    HOKEN_IF(hoken[rec].IS_NYUIN() && HOKEN_EXIST(kusetrec) &&
                             HOKEN_EXIST(shushoku_rec) && CHECK_KIKANNAI_GETKIKAN(HokenDefined.R_2WEEK, shushoku_rec, ref huyukikan) == 1);
                    HOKEN_IF(!((HokenDefined.SBLF.MI_SBL_GET_RONRI_KEKKA(PHALGO_STRUCT(), MURLC, logic) & HokenDefined.HO_YUMU_MA) == HokenDefined.HO_MUKOU));
                    {
                        SBL_SANTEI(kusetrec, MURLC, 16630, MASTER_TEN(kusetrec), 1);
                    }
                    HOKEN_ELSE();
                    {
                        SBL_JYOUTAI_KETUSTEI(kusetrec, 16630, HokenDefined.HO_MUKOU);
                    }
                    HOKEN_END_IF();
                    HOKEN_ELSE();
                    {
                        SBL_JYOUTAI_KETUSTEI(kusetrec, 16630, HokenDefined.HO_MUKOU);
                    }
                    HOKEN_END_IF();
                    HOKEN_END_IF();
                }
            }
            HOKEN_END_IF();
            // This drops the buffer reference once the chosen pass has finished.
            recbuf = null;
        }
    }
}
