/*
 * Runs a chain of exit checks for logic 2658 or 2659 on the current record. Which checks apply
 * depends on GET_KEISAN_DATE: before H14_START_DATE only SBL_MUKOU_KO_LC runs. Later date ranges
 * test pairs of codes whose joint presence either ends the call with no change or marks the record
 * HO_MUKOU, and most of these tests apply only to 2658. A call that survives the chain hands a
 * found 1153/14941 record to RedirectLogicHP, then runs a validity check over 2658, 2659 and 4338.
 * The ct field guards the depth of calls in progress.
 */
using System;
using System.Runtime.InteropServices;
using SBLBase;
using SailBoatLib;

namespace SBLogic
{
	[ClassInterface(ClassInterfaceType.None)]
	[System.Runtime.InteropServices.AutomationProxy(false)]
    public class SBL2658HP_HKS202406 : SBLBaseHP_HKS202406, ISBLogicHP
    {
        /// <summary>
        /// ct is raised once a call passes the exit checks and lowered on every later exit, so it
        /// stays above zero only while a call is running. A value over 10 can only come from calls
        /// on this instance that are nested in one another or running at the same time.
        /// </summary>
        Int32 ct;

        private String[] MyLogic = new String[]
        {
            "0-2658",
            "0-2659",
        };

        /// <summary>
        /// Both logic codes list each other, themselves and 4338, which is the same code set passed
        /// to the checks at the end.
        /// </summary>
        private String[] MyReadPast = new String[] 
        {
            "2658,月,0,1,2659,0,0,0,1",
            "2658,月,0,1,2658,0,0,0,1",
            "2658,月,0,1,4338,0,0,0,1",
            "2659,月,0,1,2658,0,0,0,1",
            "2659,月,0,1,2659,0,0,0,1",
            "2659,月,0,1,4338,0,0,0,1",
        };

        private short MySBPhase = HokenDefined.SBPHASE_DEFAULT;

        public SBL2658HP_HKS202406()
            : base()
        {

        }

        public override UInt32[] GetLogicsHP()
        {
            return base.ParseMyLogic(MyLogic);
        }

        public override String[] ReadPast()
        {
            return MyReadPast;
        }

        public override void Init(Object[] oVT)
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

        public override void CalcHP(Int32 AlgoHandle, Int32 AlgoRec, Int32 Algologic, Int32 Algo_Hoken_if_buf)
        {
            base.CalcHP(AlgoHandle, AlgoRec, Algologic, Algo_Hoken_if_buf);
        }

        protected override void CalcHP_Core()
        {
            Int32 wRec = 0;

            //平成１４年度改定
            if (CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), 0, HokenDefined.H14_START_DATE))
            {
                //その月の医学管理料 or 在総診料を算定しているとき
                SBL_MUKOU_KO_LC(rec, oya_logic, oya_logic + 1, 2, 0, 80, 0, 96, 0);
                // Before H14_START_DATE, SBL_MUKOU_KO_LC with oya_logic and the next code is the
                // whole decision, and no later step runs.
                return;
            }

            if (CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), HokenDefined.H14_START_DATE, HokenDefined.H1410_START_DATE))
            {
                if (logic == 2658)
                {
                    Int32 wRec1 = SBL_SEARCH_1_BY_LC(rec, 2807, 5, 0, 0, 0, 0, 0, 0, 0, 0, 0);
                    Int32 wRec2 = SBL_SEARCH_1_BY_LC(rec, 2806, 5, 0, 0, 0, 0, 0, 0, 0, 0, 0);
                    // Between H14_START_DATE and H1410_START_DATE, 2658 stops with no change when
                    // both 2807 and 2806 are found, while 2659 goes on.
                    if (HOKEN_EXIST(wRec1) && HOKEN_EXIST(wRec2))
                    {
                        return;
                    }
                }
            }

            if (logic == 2658)
            {
                Int32 wRec1 = SBL_SEARCH_1_BY_LC(rec, 2003, 8, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0);
                Int32 wRec2 = SBL_SEARCH_1_BY_LC(rec, 2002, 5, 0, 0, 0, 0, 0, 0, 0, 0, 0);
                // This check applies on every date: 2658 with both a 2003 and a 2002 record
                // returns without any marking.
                if (HOKEN_EXIST(wRec1) && HOKEN_EXIST(wRec2))
                {
                    return;
                }
            }

            if (logic == 2658)
            {
                Int32 wRec3762 = SBL_SEARCH_1_BY_LC(rec, 1011, 8, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0);
                if (HOKEN_EXIST(wRec3762))
                {
                    Array arrRec = new Int32[5];
                    // Any 1011 record returned here other than rec itself ends the call. A list
                    // holding only rec lets processing continue.
                    Int32 num = SBL_SEARCH_BY_LC(rec, 1011, 2, 0, 80, 0, 96, 0, 0, 0, 0, 0, ref arrRec);
                    Int32 i;
                    for (i = 0; i < num; i++)
                    {
                        wRec = (int)arrRec.GetValue(i);
                        if (wRec != rec)
                        {
                            return;
                        }
                    }
                }
            }

            //================= 算定不可条件の記述ここから //=========================
            if (CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), HokenDefined.H2804_START_DATE, HokenDefined.KEISAN_END_DATE))
            {
                if (logic == 2658)
                {
                    //保険病名1635を検索する
                    Int32 wRec1635 = SBL_SEARCH_1_BY_LC(rec, 1635, 2, 0, 80, 0, 96, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0);
                    //特別病名16811を検索する
                    Int32 wRec16811 = SBL_SEARCH_1_BY_LC(rec, 16811, 2, 0, 80, 0, 96, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0);

                    // There are three exclusive cases. A 1635 record from the argument-8 search
                    // plus any 16811 record ends the call, and so does a 16811 record from that
                    // search plus any 1635 record. Only when neither argument-8 search finds
                    // anything but both argument-2 searches do are the id_14 values compared.
                    if (HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 1635, 8, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0)))
                    {
                        //保険病名がありますした
                        if (HOKEN_EXIST(wRec16811))
                        {
                            //特別病名がある
                            return;
                        }
                    }
                    else if (HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 16811, 8, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0)))
                    {
                        //特別病名はありました
                        if (HOKEN_EXIST(wRec1635))
                        {
                            //保険病名がある
                            return;
                        }
                    }
                    else if (HOKEN_EXIST(wRec1635))
                    {
                        //保険病名もありました
                        if (HOKEN_EXIST(wRec16811))
                        {
                            //特別病名もありました
                            //保険病名と特別病名の被保険者枝番の比較を行う
                            int id_14_1 = (int)hoken[rec].id_14;
                            int id_14_2 = (int)hoken[wRec1635].id_14 + (int)hoken[wRec16811].id_14;
                            // Example: rec with id_14 of 3, against 2 + 2 from the two found
                            // records, gives 3 < 4, so rec is marked HO_MUKOU. A value of 4 or
                            // more goes on.
                            if (id_14_1 < id_14_2)
                            {
                                //当該レコードを不適応様式にする
                                SBL_JYOUTAI_KETUSTEI(rec, logic, HokenDefined.HO_MUKOU);
                                return;
                            }
                        }
                    }

                    //以下の条件は、同日の他行為と併算定不可
                    //保険病名1624,特別病名16749
                    Int32 wRec1624 = SBL_SEARCH_1_BY_LC(rec, 1624, 2, 0, 80, 0, 96, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0);
                    //特別病名16749を検索する
                    Int32 wRec16749 = SBL_SEARCH_1_BY_LC(rec, 16749, 2, 0, 80, 0, 96, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0);
                    // The 1624/16749 pair repeats only the first two cases above and has no id_14
                    // comparison.
                    if (HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 1624, 8, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0)))
                    {
                        //保険病名はあります
                        if (HOKEN_EXIST(wRec16749))
                        {
                            //特別病名がある
                            return;
                        }
                    }
                    else if (HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 16749, 8, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0)))
                    {
                        //特別病名はあります
                        if (HOKEN_EXIST(wRec1624))
                        {
                            return;
                        }
                    }
                }
            }

            //20180401 ～20200331 
            //プレシジョン版に合わせてこちらでは2658番にのみ対応させる
            if (CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), 20180401, 20200331))
            {
                // Inside the fixed date window the same three-case test runs with 16618 and 16617,
                // again only for 2658.
                if (logic == 2658)
                {
                    //保険病名16618を検索する
                    Int32 wRec16618 = SBL_SEARCH_1_BY_LC(rec, 16618, 2, 0, 80, 0, 96, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0);
                    //特別病名16617を検索する
                    Int32 wRec16617 = SBL_SEARCH_1_BY_LC(rec, 16617, 2, 0, 80, 0, 96, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0);

                    if (HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 16618, 8, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0)))
                    {
                        //保険病名がありました
                        if (HOKEN_EXIST(wRec16617))
                        {
                            //特別病名がある
                            return;
                        }
                    }
                    else if (HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 16617, 8, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0)))
                    {
                        //特別病名がありました
                        if (HOKEN_EXIST(wRec16618))
                        {
                            //保険病名がある
                            return;
                        }
                    }
                    else if (HOKEN_EXIST(wRec16618))
                    {
                        //保険病名もありました
                        if (HOKEN_EXIST(wRec16617))
                        {
                            //特別病名もありました
                            //保険病名と特別病名の被保険者枝番の比較を行う
                            int id_14_1 = (int)hoken[rec].id_14;
                            int id_14_2 = (int)hoken[wRec16618].id_14 + (int)hoken[wRec16617].id_14;
                            if (id_14_1 < id_14_2)
                            {
                                //当該レコードを不適応様式にする
                                SBL_JYOUTAI_KETUSTEI(rec, logic, HokenDefined.HO_MUKOU);
                                return;
                            }
                        }
                    }
                }
            }

            //================= 算定不可条件の記述ここまで //=========================

            ct++;
            // Past depth 10 the record is marked HO_MUKOU, and ct is lowered before returning so
            // the count stays balanced.
            if (ct > 10)
            {
                SBL_JYOUTAI_KETUSTEI(rec, logic, HokenDefined.HO_MUKOU);
                ct--;
                return;
            }
            
            //================= 他病名付加の記述ここから //=========================
            wRec = SBL_SEARCH_1_BY_LC(rec, LogicPair.GetLogic(1153, 14941), 4, 0, 0, 0, 0, 0, 0, 0, 0, 0);
            if (HOKEN_EXIST(wRec))
            {
                // The found record is passed to RedirectLogicHP with the code GetLogic picks from
                // 1153 and 14941, given as both logic arguments.
                RedirectLogicHP(PHALGO_STRUCT(), wRec, (int)LogicPair.GetLogic(1153, 14941), (int)LogicPair.GetLogic(1153, 14941));
            }
            //================= 他病名付加の記述ここまで //=========================

            if (HokenDefined.GS.SBL_TOKKEISHINRYO_MAXTEN == 1)
            {
                //当月に特定疾患療養管理料が存在した場合は当該レコードを算定する
                SBL_YUKOU_HI_TEN_LC_ARRAY(rec, 2, 0, 80, 0, 96, 0, new UInt32[] { 2658, 2659, 4338, 0 }, new UInt32[] { 2658, 0 }, 1 | HokenDefined.HALGO_NO_ID_CHECK | HokenDefined.HALGO_COUNT_LOGIC);
                // SET_PRITY is applied with 1 only if, after SBL_YUKOU_HI_TEN_LC_ARRAY runs over
                // the 2658, 2659 and 4338 records, the result for rec lacks the HO_MUKOU bit.
                if ((int)(GETRONRIKEKKA(rec, logic) & HokenDefined.HO_MUKOU) == 0)
                {
                    SET_PRITY(new UInt32[] { logic, 0 }, 1, rec);
                }
            }
            else
            {
                // When SBL_TOKKEISHINRYO_MAXTEN is not 1, YUKOU_MUKOU_CK2 handles the same two
                // code sets under R_CAL_1M.
                YUKOU_MUKOU_CK2(HokenDefined.R_CAL_1M, 1 | HokenDefined.HALGO_COUNT_LOGIC, new UInt32[] { 2658, 2659, 4338, 0 }, new UInt32[] { 2658, 0 });
            }

            ct--;
        }
    }
}
