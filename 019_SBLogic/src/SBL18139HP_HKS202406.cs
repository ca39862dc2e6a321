/*
 * Computes count-based add-on points for nine specimen-test logics. CalcHP_Core maps the logic to
 * a test code, counts that code's records in the same insurance, receipt and facility, and looks
 * for an add-on record carrying that code. If such a record exists but none of the found ones
 * comes from rec's facility (id_ko), CalcTenJihoken turns the count into points. Those points are
 * taken off the found record and placed on a new record inserted after rec's run of records, and
 * every record of this logic then gets an evaluation result. KENSA_MARUME2(rec) chooses a 6-or-5
 * argument, and the same choice is repeated in every count and search so they all use one scope.
 */
using System;
using SailBoatLib;
using SBLBase;

namespace SBLogic
{
    /// <summary>
    /// 検体検査の実施回数に応じた加算
    /// 【機造試験後】
    /// </summary>
    [System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None), System.Runtime.InteropServices.AutomationProxy(false)]
    public class SBL18139HP_HKS202406 : SBLBaseHP_HKS202406, ISBLogicHP
    {
        /// <summary>
        /// このメソッドで判定するレセプト電算コードを配列に保存
        /// </summary>
        string[] MyLogic = new string[] { "0-18139", "0-18140", "0-18141", "0-18142", "0-18143", "0-18144", "0-14594",
                                            "0-16364", "0-18972" };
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
            int algo_rec1 = 0;
            int rcount = 0;
            float sum1 = 0, sum2 = 0;
            uint usekenCode = 0;

            // Each listed logic selects one test code; if logic matches none of these nine,
            // usekenCode stays 0.
            if (logic == 18139){
                usekenCode = H30_Logic.Hoken_1062;
            } else if (logic == 18140){
                usekenCode = H30_Logic.Hoken_1066;
            } else if (logic == 18141){
                usekenCode = H30_Logic.Hoken_1061;
            } else if (logic == 18142){
                usekenCode = H30_Logic.Hoken_1075;
            } else if (logic == 18143){
                usekenCode = H30_Logic.Hoken_1078;
            } else if (logic == 18144){
                usekenCode = H30_Logic.Hoken_1660;
            } else if (logic == 14594){
                usekenCode = H28_Hoken_n1.Hoken_14593;
            } else if (logic == 16364){
                usekenCode = H28_Sobyo1.Hoken_16347;
            } else if (logic == 18972){
                usekenCode = H30_Sobyo1b.Hoken_18971;
            }
            //同一保健、同一レセ、同一医療機関
            SBL_COUNT_SUM_LC_MARUME(rec, new uint[] { usekenCode, 0 }, 2, (KENSA_MARUME2(rec) ? 6 : 5), 0, 0, 0, 0, HokenDefined.R_SAME_HOKEN2, out rcount, out sum1);

            //同一保健、同一レセ、同一月
            SBL_COUNT_SUM_LC_MARUME(rec, new uint[] { usekenCode, 0 }, 2, (KENSA_MARUME2(rec) ? 6 : 5), 0, 0, 0, 0, 0, out algo_rec1, out sum2);

            // -1 marks not found; ret464p keeps it unless the loop below finds an add-on record
            // from rec's facility.
            int ret464 = -1;//加算
            int ret464p = -1;//先行入力加算

            //仮加算　ret464p
            System.Array arryAlgoRecs = new int[HokenDefined.AL.RECMAX];
            // Collects every add-on (CM_KASAN) record for usekenCode into arryAlgoRecs, with the
            // number found in cntResult; the same array is reused by the logic search further
            // down.
            int cntResult = SBL_SEARCH_BY_CODE_AND_LC(rec, HokenDefined.CM_KASAN, -1, -1, usekenCode,
                (KENSA_MARUME2(rec) ? 6 : 5),
                0, 0, 0, 0, 0, 0, 0, 0, 0, ref arryAlgoRecs);
            // Stops at the first result whose id_ko equals rec's, so ret464p ends as that record
            // or stays -1.
            for (int i = 0; i < cntResult; i++)
            {
                int algoRec = (int)arryAlgoRecs.GetValue(i);
                //同医療機関の併設加算
                if (hoken[rec].id_ko == (hoken[algoRec].id_ko))
                {
                    ret464p = algoRec;
                    break;
                }
            }


            // Uses the same criteria as the list search above but returns one record; that record
            // is the one whose points are reduced.
            ret464 = SBL_SEARCH_1_BY_CODE_AND_LC(rec, HokenDefined.CM_KASAN, -1, -1, usekenCode,
                (KENSA_MARUME2(rec) ? 6 : 5),
                0, 0, 0, 0, 0, 0, 0, 0, 0);
            // The points are split only when an add-on record exists and none of the found ones
            // shares rec's id_ko; otherwise nothing below runs, not even the evaluation marking.
            if (HOKEN_EXIST(ret464) && HOKEN_NOT_EXIST(ret464p))
            {//加算判定（同じ保険組合せ）

                // The found record's procedure ncode and sequence are handed to the insert call,
                // so the new record carries them.
                int shochiNcode = hoken[ret464].SHOCHI_NCODE();
                int shochiSeq = hoken[ret464].SHOCHI_SEQ();

                // Uses rcount and sum1 from the same-facility count (R_SAME_HOKEN2); the
                // same-month results are not passed here.
                int ten1 = CalcTenJihoken(usekenCode, rcount, sum1);
                // A zero or negative result inserts nothing and leaves the found record unchanged.
                if (ten1 > 0)
                {
                    // Moves the points rather than adding them: a found record with id_sum 300 and
                    // a ten1 of 100 keeps 200, the inserted record gets 100, and the total stays
                    // 300.
                    hoken[ret464].id_sum -= ten1;
                    // Read before the insert because rec is passed to it by ref and may refer to a
                    // different index afterwards.
                    uint comehNo = hoken[rec].comeh_no;
                    byte kohi4 = hoken[rec].id_4;
                    // 加算レコードを挿入するため、同じ医療機関のレコードを検索
                    int insert_pos = rec + 1;
                    // Walks forward from rec+1 while comeh_no and id_4 match rec's. For example,
                    // if rec is 10, records 11 and 12 match and 13 does not, insert_pos ends at
                    // 13; if all remaining records match, it ends at the range end.
                    for (; insert_pos < SBLF.MI_SBL_GET_RANGE(PHALGO_STRUCT()); insert_pos++)
                    {
                        if (hoken[insert_pos].comeh_no != comehNo || hoken[insert_pos].id_4 != kohi4)
                        {
                            break;
                        }
                    }

                    // Captured before the insert for the same reason as comehNo.
                    byte subNo = hoken[rec].id_sub_shohou_no;
                    // Inserts at insert_pos using rec's id_3 and id_3_5; insert_pos is passed by
                    // ref, and the assignments that follow use it as the new record's index.
                    SBLF.MI_SBL_INSERT_NOREDO(PHALGO_STRUCT(), ref rec, logic, ref insert_pos, hoken[rec].id_3,
                        hoken[rec].id_3_5,
                        255, shochiNcode, shochiSeq);

                    hoken[insert_pos].id_sum = ten1;
                    // Marks the new record's points as already computed and as made by the total
                    // step rather than the make step.
                    hoken[insert_pos].status.tensuu_ga_keisansareta = 1;
                    hoken[insert_pos].status.total_de_tukurareta = 1;
                    hoken[insert_pos].status.make_de_tukurareta = 0;
                    hoken[insert_pos].id_sub_shohou_no = subNo;
                    // Links the new record to its test code.
                    hoken[insert_pos].logic_code2 = usekenCode;
                }

                //対象レコードを同一レセ内のレコードに加算
                int mycnt = SBL_SEARCH_BY_LC(rec, logic, 5,
                    0, 0, 0, 0, 0, 0, 0, 0, 0, ref arryAlgoRecs);
                // Each record of this logic returned by the search gets an HO_HYOUKA evaluation
                // result recorded against rec.
                for (int i = 0; i < mycnt; i++)
                {
                    int algoRec = (int)arryAlgoRecs.GetValue(i);
                    HC07.MI_SETRONRIKEKKA(PHALGO_STRUCT(),
                                        rec,
                                        RET_HO_FLAG(),
                                        algoRec,
                                        (int)logic,
                                        HokenDefined.HO_HYOUKA);

                    //上位(基本)点数算定レコードか
                    if (hoken[algoRec].SHOCHI_ID3() != HokenDefined.CM_KASAN)
                    {
                        // Only records whose procedure id3 is not an add-on are flagged
                        // total_no_taishou; add-on records are left as they are.
                        hoken[algoRec].status.total_no_taishou = 1;
                    }
                }

            }
        }

        /// <summary>
        /// Turns a count into points for one test code through GETTEN, choosing a tier by count. In
        /// the first six branches the tier number falls as the count rises, and the default comes
        /// from a HokenDefined getter. In the last three branches the tier number rises with the
        /// count, and the default is a literal 4000, 6000 or 8000. A count below a branch's lowest
        /// tier returns sum truncated to int, and an unknown code returns 0.
        /// </summary>
        private int CalcTenJihoken(uint kensaLogic, int count, float sum)
        {
            if (kensaLogic == H30_Logic.Hoken_1062)
            {
                // Counts of 10 or more use tier 1, 8 to 9 use tier 2, 5 to 7 use tier 3, and 4 or
                // less fall through to sum.
                if (count >= 10)
                {
                    return (int)GETTEN(rec, H30_Logic.Hoken_1062, 71, 2800, 1, HokenDefined.TEN_KETUEKIKAGAKU1());
                }
                else if (count >= 8)
                {
                    return (int)GETTEN(rec, H30_Logic.Hoken_1062, 71, 2800, 2, HokenDefined.TEN_KETUEKIKAGAKU2());
                }
                else if (count >= 5)
                {
                    return (int)GETTEN(rec, H30_Logic.Hoken_1062, 71, 2800, 3, HokenDefined.TEN_KETUEKIKAGAKU3());
                }
                else
                {
                    return (int)sum;//加算なし
                }

            }
            else if (kensaLogic == H30_Logic.Hoken_1066)//内分泌学的検査加算（８回目以降）
            {
                // Counts of 8 or more use tier 1, 6 to 7 use tier 2, 3 to 5 use tier 3; a count of
                // 6 therefore calls GETTEN with tier 2 and TEN_NAIBUNPI2().
                if (count >= 8)
                {
                    return (int)GETTEN(rec, H30_Logic.Hoken_1066, 71, 3200, 1, HokenDefined.TEN_NAIBUNPI1());
                }
                else if (count >= 6)
                {
                    return (int)GETTEN(rec, H30_Logic.Hoken_1066, 71, 3200, 2, HokenDefined.TEN_NAIBUNPI2());
                }
                else if (count >= 3)
                {
                    return (int)GETTEN(rec, H30_Logic.Hoken_1066, 71, 3200, 3, HokenDefined.TEN_NAIBUNPI3());
                }
                else
                {
                    return (int)sum;//加算なし
                }



            }
            else if (kensaLogic == H30_Logic.Hoken_1061)
            {
                // Counts of 5 or more use tier 1, and 3 to 4 use tier 2.
                if (count >= 5)
                {
                    return (int)GETTEN(rec, H30_Logic.Hoken_1061, 71, 2400, 1, HokenDefined.TEN_SHUKKETU1());
                }
                else if (count >= 3)
                {
                    return (int)GETTEN(rec, H30_Logic.Hoken_1061, 71, 2400, 2, HokenDefined.TEN_SHUKKETU2());
                }
                else
                {
                    return (int)sum;//加算なし
                }


            }
            else if (kensaLogic == H30_Logic.Hoken_1075)
            {
                if (count >= 4) //4回目以降
                {
                    return (int)GETTEN(rec, H30_Logic.Hoken_1075, 71, 3400, 1, HokenDefined.TEN_SYUYOU_MARK2_3());
                }
                else if (count == 3) //3回目
                {
                    return (int)GETTEN(rec, H30_Logic.Hoken_1075, 71, 3400, 2, HokenDefined.TEN_SYUYOU_MARK2_2());
                }
                else if (count == 2) //2回目
                {
                    return (int)GETTEN(rec, H30_Logic.Hoken_1075, 71, 3400, 3, HokenDefined.TEN_SYUYOU_MARK2_1());
                }
                else
                {
                    // Counts of 1 or less land here, because the middle tiers match exactly 3 and
                    // exactly 2.
                    return (int)sum;//加算なし
                }


            }
            else if (kensaLogic == H30_Logic.Hoken_1078) //慢性ウイルス性肝炎治療効果等判定検査加算（５回目以降）
            {
                if (count >= 5) //5回目以降
                {
                    return (int)GETTEN(rec, H30_Logic.Hoken_1078, 71, 5000, 1, HokenDefined.TEN_KANEN_VIRUS1());
                }
                else if (count == 4) //4回目
                {
                    return (int)GETTEN(rec, H30_Logic.Hoken_1078, 71, 5000, 2, HokenDefined.TEN_KANEN_VIRUS2());
                }
                else if (count == 3) //3回目
                {
                    return (int)GETTEN(rec, H30_Logic.Hoken_1078, 71, 5000, 3, HokenDefined.TEN_KANEN_VIRUS3());
                }
                else
                {
                    // Counts of 2 or less land here.
                    return (int)sum;//加算なし
                }


            }
            else if (kensaLogic == H30_Logic.Hoken_1660)
            {
                if (count >= 3) //3回目以降
                {
                    return (int)GETTEN(rec, H30_Logic.Hoken_1660, 171, 5223, 1, HokenDefined.TEN_JIKO_KOUTAI2());
                }
                else if (count == 2) //2回目
                {
                    return (int)GETTEN(rec, H30_Logic.Hoken_1660, 171, 5223, 2, HokenDefined.TEN_JIKO_KOUTAI1());
                }
                else
                {
                    // A count of 1 or less lands here.
                    return (int)sum;//加算なし
                }


            }
            else if (kensaLogic == H28_Hoken_n1.Hoken_14593)
            {
                // Counts of 4 or more use tier 3 with 8000, exactly 3 uses tier 2 with 6000, and
                // exactly 2 uses tier 1 with 4000.
                if (count >= 4)
                {
                    return (int)GETTEN(rec, H28_Hoken_n1.Hoken_14593, 71, 11001, 3, 8000);
                }
                else if (count == 3)
                {
                    return (int)GETTEN(rec, H28_Hoken_n1.Hoken_14593, 71, 11001, 2, 6000);
                }
                else if (count == 2)
                {
                    return (int)GETTEN(rec, H28_Hoken_n1.Hoken_14593, 71, 11001, 1, 4000);
                }
                else
                {
                    return (int)sum;//加算なし
                }

            }
            else if (kensaLogic == H28_Sobyo1.Hoken_16347)
            {
                // This code has only two tiers: 3 or more gets tier 2 with 12000, and exactly 2
                // gets tier 1 with 8000.
                if (count >= 3)
                {
                    return (int)GETTEN(rec, H28_Sobyo1.Hoken_16347, 71, 15000, 2, 12000);
                }
                else if (count == 2)
                {
                    return (int)GETTEN(rec, H28_Sobyo1.Hoken_16347, 71, 15000, 1, 8000);
                }
                else
                {
                    return (int)sum;//加算なし
                }

            }
            else if (kensaLogic == H30_Sobyo1b.Hoken_18971)
            {
                // Uses the same tiers and literals as the 14593 branch, with 11010 in place of
                // 11001.
                if (count >= 4)
                {
                    return (int)GETTEN(rec, H30_Sobyo1b.Hoken_18971, 71, 11010, 3, 8000);
                }
                else if (count == 3)
                {
                    return (int)GETTEN(rec, H30_Sobyo1b.Hoken_18971, 71, 11010, 2, 6000);
                }
                else if (count == 2)
                {
                    return (int)GETTEN(rec, H30_Sobyo1b.Hoken_18971, 71, 11010, 1, 4000);
                }
                else
                {
                    return (int)sum;//加算なし
                }

            }

            // Reached only when kensaLogic matches none of the nine codes; ten1 is then zero and
            // the insert is skipped.
            return 0;
        }
    }
}
