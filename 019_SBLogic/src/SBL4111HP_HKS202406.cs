/*
 * Evaluates logic 4111, adding a time-based kasan for off-hours, holiday or late-night visits. The
 * kasan is added only when 4109 is not valid on rec, 4109's recorded result is not HO_MUKOU, or a
 * 1001 record exists while the same-day setting is not 1. The branch follows the record's own time
 * flags or the kubun from cm_GetShounikaJikanKubun. Each branch adds a CM_KASAN record through
 * KASAN_AND_SETLOC, reloads rec, and sets the slip code and sequence by hospital or clinic and by
 * kubun. In Hoken7Mode with a positive id_sum, the logic is then redirected to 18595 on a 1001
 * parent, inserting one when absent, and 14997 is deferred.
 */
using System.Runtime.InteropServices;
using SailBoatLib;
using SBLBase;

namespace SBLogic
{
    /// <summary>
    /// 4111 時間外・休日・深夜加算
    /// </summary>
    [ClassInterface(ClassInterfaceType.None)]
    [AutomationProxy(false)]
    public class SBL4111HP_HKS202406 : SBLBaseHP_HKS202406, ISBLogicHP
    {
        private string[] MyLogic = { "0-4111" };
        /// <summary>
        /// Empty, so ReadPast supplies no entries.
        /// </summary>
        private string[] MyReadPast = { };
        private short MySBPhase = HokenDefined.SBPHASE_DEFAULT;

        public SBL4111HP_HKS202406()
        {
        }
        public override uint[] GetLogicsHP()
        {
            return this.ParseMyLogic(MyLogic);
        }

        public override string[] ReadPast()
        {
            return MyReadPast;
        }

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
            int pos = 0;
            int res_atai_loc = 0;
            int shounika_jikan_kubun = 0;

            SailBoatLib.ISBLFunction SBLF;
            SBLF = HokenDefined.SBLF;

            SailBoatLib.IMCINF07 HC07;
            HC07 = HokenDefined.HC07;

            // The kubun can trigger each branch alongside the record flags, and it also selects
            // codes 44/45 and 16.
            cm_GetShounikaJikanKubun(rec, logic, out shounika_jikan_kubun);
            // Together, pos_sah and pos_tks can trigger the off-hours branch even when the record
            // has no off-hours flag.
            int pos_sah = SBL_SEARCH_1_BY_LC(rec, 5907, 6, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 61, 61);
            int pos_tks = SBL_SEARCH_1_BY_LC(rec, 6003, 5, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0);

            // 保険確認
            if (CK_HOKEN_REC_STATUS_WOLOGIC(rec, 4109) != HokenDefined.HO_YUKOU ||
                ((HO_FLAG() ? SBLF.MI_SBL_GET_RONRI_KEKKA(PHALGO_STRUCT(), rec, 4109) : 0) & HokenDefined.HO_YUMU_MA) != HokenDefined.HO_MUKOU ||
                (!HOKEN_NOT_EXIST(SBL_SEARCH_1_BY_LC(rec, 1001, 5, 0, 0, 0, 0, 0, 0, 0, 0, 0)) && HokenDefined.GS.SBL_DOUJITSU_SHOUNI_JIKANGAI != 1))
            {
                // 時間外が発生しているか
                HOKEN_IF(hoken[rec].IS_JIKANGAI() || shounika_jikan_kubun == HokenDefined.JIKANGAI || (HOKEN_EXIST(pos_sah) && HOKEN_EXIST(pos_tks)));
                {
                    // pos looks for a 5907 record in the narrower 3,3 range, whose MASTER_TEN of 3
                    // cancels the CM_SAI_TIME variant 2.
                    pos = SBL_SEARCH_1_BY_LC(rec, 5907, 5, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 3, 3);
                    // Variant 2 with TEN_SAI_TIME2 is used when a 6003 record exists, unless pos
                    // is a 5907 record worth 3 points.
                    HOKEN_IF(HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 6003, 5, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0)) &&
                        !(HOKEN_EXIST(pos) && hoken[pos].MASTER_TEN() == 3));
                    {
                        // The HOKEN blocks always run as C# code, so HO_FLAG() guards the actual
                        // insertion.
                        if (HO_FLAG())
                        {
                            KASAN_AND_SETLOC(HokenDefined.CM_KASAN, HokenDefined.CM_SAI_TIME,
                                GETTEN_CODE(HokenDefined.CM_KASAN, HokenDefined.CM_SAI_TIME,
                                    2,
                                    HokenDefined.TEN_SAI_TIME2()),
                                    ref res_atai_loc);
                            if (HO_FLAG())
                                rec = REC();
                            // Slip code 7 is replaced by 9 for hospitals, and only hospitals get a
                            // sequence, also 9.
                            SETDENCD_LOC(res_atai_loc, 7);
                            HOKEN_IF(HokenDefined.BYOUIN_OR_SHINRYOU == HokenDefined.HALGO_BYOUIN);
                            {
                                SETDENCD_LOC(res_atai_loc, 9);
                                SET_HOKEN_SEQ(res_atai_loc, 9);
                            }
                            HOKEN_END_IF();
                        }
                    }
                    HOKEN_ELSE();
                    {
                        if (HO_FLAG())
                        {
                            KASAN_AND_SETLOC(HokenDefined.CM_KASAN, HokenDefined.CM_SAI_TIME,
                                GETTEN_CODE(HokenDefined.CM_KASAN, HokenDefined.CM_SAI_TIME,
                                    1,
                                    HokenDefined.TEN_SAI_TIME()),
                                    ref res_atai_loc);
                            if (HO_FLAG())
                                rec = REC();

                            // Hospitals use 45 for a JIKANGAI kubun and 5 otherwise; clinics use
                            // 44 and 3. For example, a clinic record flagged off-hours with a
                            // different kubun gets 3.
                            int val = 3;
                            HOKEN_IF(HokenDefined.BYOUIN_OR_SHINRYOU == HokenDefined.HALGO_BYOUIN);
                            {
                                HOKEN_IF(shounika_jikan_kubun == HokenDefined.JIKANGAI);
                                {
                                    SET_NUM(ref val, 45);
                                }
                                HOKEN_ELSE();
                                {
                                    SET_NUM(ref val, 5);
                                }
                                HOKEN_END_IF();
                            }
                            HOKEN_ELSE();
                            {
                                HOKEN_IF(shounika_jikan_kubun == HokenDefined.JIKANGAI);
                                {
                                    SET_NUM(ref val, 44);
                                }
                                HOKEN_ELSE();
                                {
                                    SET_NUM(ref val, 3);
                                }
                                HOKEN_END_IF();
                            }
                            HOKEN_END_IF();
                            SETDENCD_LOC(res_atai_loc, val);
                            SET_HOKEN_SEQ(res_atai_loc, val);
                        }
                    }
                    HOKEN_END_IF();

                    // When CHECK_KEISAN_HANNI accepts the calculation date against 0 to
                    // H1804_START_DATE and the kubun itself is JIKANGAI, slip code 16 and field 47
                    // set to 16 overwrite the earlier value.
                    HOKEN_IF(CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), 0, HokenDefined.H1804_START_DATE));
                    {
                        HOKEN_IF(HOKEN_EXIST(res_atai_loc) &&
                            shounika_jikan_kubun == HokenDefined.JIKANGAI);
                        {
                            SETDENCD_LOC(res_atai_loc, 16);
                            SET_NUM_HOKEN(res_atai_loc, 47, 16);
                        }
                        HOKEN_END_IF();
                    }
                    HOKEN_END_IF();

                }
                HOKEN_ELSE_IF(hoken[rec].IS_KYUJITU() || shounika_jikan_kubun == HokenDefined.KYUJITU);
                {
                    // Holiday branch, reached only when the off-hours condition fails, so
                    // off-hours takes priority over holiday and late night.
                    KASAN_AND_SETLOC(HokenDefined.CM_KASAN, HokenDefined.CM_SAI_KYU,
                        GETTEN_CODE(HokenDefined.CM_KASAN, HokenDefined.CM_SAI_KYU,
                            0,
                            HokenDefined.TEN_SAI_KYU()),
                            ref res_atai_loc);
                    if (HO_FLAG())
                        rec = REC();

                    // Slip code 3, or 5 for hospitals, where the sequence is also set to 5.
                    SETDENCD_LOC(res_atai_loc, 3);
                    HOKEN_IF(HokenDefined.BYOUIN_OR_SHINRYOU == HokenDefined.HALGO_BYOUIN);
                    {
                        SETDENCD_LOC(res_atai_loc, 5);

                        SET_HOKEN_SEQ(res_atai_loc, 5);
                    }
                    HOKEN_END_IF();

                    // Same override to 16 as in the off-hours branch, applied only when the kubun
                    // is KYUJITU.
                    HOKEN_IF(CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), 0, HokenDefined.H1804_START_DATE));
                    {
                        HOKEN_IF(HOKEN_EXIST(res_atai_loc) &&
                            shounika_jikan_kubun == HokenDefined.KYUJITU);
                        {
                            SETDENCD_LOC(res_atai_loc, 16);
                            SET_NUM_HOKEN(res_atai_loc, 47, 16);
                        }
                        HOKEN_END_IF();
                    }
                    HOKEN_END_IF();

                }
                HOKEN_ELSE_IF(hoken[rec].IS_SHINYA() || shounika_jikan_kubun == HokenDefined.SHINYA);
                {
                    // The late-night branch takes its points from TEN_SHOUNIKA_SAI_SIN and uses
                    // the same code pattern of 3 and 5.
                    KASAN_AND_SETLOC(HokenDefined.CM_KASAN, HokenDefined.CM_SAI_SIN,
                        GETTEN_CODE(HokenDefined.CM_KASAN, HokenDefined.CM_SAI_SIN,
                            0,
                            HokenDefined.TEN_SHOUNIKA_SAI_SIN()),
                            ref res_atai_loc);
                    if (HO_FLAG())
                        rec = REC();

                    SETDENCD_LOC(res_atai_loc, 3);
                    HOKEN_IF(HokenDefined.BYOUIN_OR_SHINRYOU == HokenDefined.HALGO_BYOUIN);
                    {
                        SETDENCD_LOC(res_atai_loc, 5);

                        SET_HOKEN_SEQ(res_atai_loc, 5);
                    }
                    HOKEN_END_IF();

                    // Same override to 16, applied only when the kubun is SHINYA.
                    HOKEN_IF(CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), 0, HokenDefined.H1804_START_DATE));
                    {
                        HOKEN_IF(HOKEN_EXIST(res_atai_loc) &&
                            shounika_jikan_kubun == HokenDefined.SHINYA);
                        {
                            SETDENCD_LOC(res_atai_loc, 16);
                            SET_NUM_HOKEN(res_atai_loc, 47, 16);
                        }
                        HOKEN_END_IF();
                    }
                    HOKEN_END_IF();

                }
                HOKEN_END_IF();
            }

            // This step runs whether or not a kasan was added above, as long as the three
            // conditions hold.
            if (HokenDefined.Hoken7Mode &&
                hoken[rec].id_sum > 0 &&
                hoken[rec].id_hogai == 0)
            {
                // An existing 1001 record in the same department is reused as the target of the
                // redirect.
                var idx_blood = SBL_SEARCH_1_BY_LC(rec, 1001, 5, 0, 0, 0, 0, HokenDefined.R_SAME_SHINRYOUKA | HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0);
                if (HOKEN_NOT_EXIST(idx_blood))
                {
                    // The parent is inserted after the run of records sharing rec's id_4.
                    var newOyaIdx = this.GetNextOyaIndex(rec);
                    if (HokenDefined.BYOUIN_OR_SHINRYOU == HokenDefined.HALGO_BYOUIN)
                    {
                        // The code is 1016 for hospitals and 1 otherwise. newOyaIdx receives the
                        // inserted index used by the redirect.
                        SBLF.MI_SBL_INSERT_NOREDO(PHALGO_STRUCT(), ref rec, logic, ref newOyaIdx, 2, 1016, 0, 0, 0);
                    }
                    else
                    {
                        SBLF.MI_SBL_INSERT_NOREDO(PHALGO_STRUCT(), ref rec, logic, ref newOyaIdx, 2, 1, 0, 0, 0);
                    }
                    // Logic is redirected to 18595 on the new parent, and logic 14997 is queued
                    // through DeferCall.
                    RedirectLogicHP(PHALGO_STRUCT(), newOyaIdx, (int)logic, 18595);
                    HC07.DeferCall(PHALGO_STRUCT(), (int)logic, 14997, 1);
                }
                else
                {
                    RedirectLogicHP(PHALGO_STRUCT(), idx_blood, (int)logic, 18595);
                    HC07.DeferCall(PHALGO_STRUCT(), (int)logic, 14997, 1);
                }
            }
        }

        /// <summary>
        /// The scan starts at rec, because the rec + 1 value is overwritten, and returns the first
        /// index whose id_4 differs, or the range end. Unlike the 14792 version, comeh_no is not
        /// compared.
        /// </summary>
        private int GetNextOyaIndex(int rec)
        {
            var result = rec + 1;
            result = rec;

            for (; result < HokenDefined.SBLF.MI_SBL_GET_RANGE(PHALGO_STRUCT()); result++)
            {
                if (this.hoken[result].id_4 != this.hoken[rec].id_4)
                {
                    break;
                }
            }

            return result;
        }
    }
}
