/*
 * Evaluates logic 14792 for one record. CalcHP hands off to the base class, and CalcHP_Core first
 * keeps or voids the logic according to whether the visit is outpatient and the patient passes
 * CheckPatientAge. A parent record is inserted at the index GetNextOyaIndex returns when id_sum is
 * positive and an off-hours, holiday or late-night condition or a 6426 record is found, or
 * whenever Hoken7Mode is set, and the matching 1000 or 1001 record is absent from the same
 * department. Insertion can move rows, so rec is re-resolved from the hoken location saved at the
 * start. In Hoken7Mode a 20211 kasan may then be added, gated by ShowKoukinPopup and CHECK_USER.
 */
using System.Runtime.InteropServices;
using SailBoatLib;
using SBLBase;

namespace SBLogic
{
    /// <summary>
    /// 14792 抗菌薬適正使用支援加算（小児）
    /// </summary>
    [AutomationProxy(false)]
    [ClassInterface(ClassInterfaceType.None)]
    public class SBL14792HP_HKS202406 : SBLBaseHP_HKS202406, ISBLogicHP
    {
        /// <summary>
        /// Logic codes this class answers for, turned into numbers by ParseMyLogic in GetLogicsHP.
        /// </summary>
        private string[] MyLogic = { "0-14792" };
        /// <summary>
        /// Handed out unchanged by ReadPast; each entry is one comma-separated string.
        /// </summary>
        private string[] MyReadPast = { "14792,月,0,1,14792,0,0,0,1", "14792,月,3,1,18572,0,0,0,1", "14792,月,3,1,18549,0,0,0,1" };
        private short MySBPhase = HokenDefined.SBPHASE_DEFAULT;
        private readonly int NCODE_KINOUKYOUKA_KASAN = 350;

        public SBL14792HP_HKS202406()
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

            SailBoatLib.IMCINF07 HC07;
            HC07 = HokenDefined.HC07;

            // Saves the hoken location of rec, so the check after the insertion block can tell
            // whether InsertOya shifted the record.
            SET_ALGO_HOKEN_LOC(GET_HOKEN_REC(rec));
            pos = SBL_SEARCH_1_BY_LC(rec, logic, 2, 0, 80, 0, 96, 0, 0, 0, 0, 0);
            // The braced blocks after HOKEN_IF and HOKEN_ELSE both run as plain C# blocks. The
            // HOKEN_IF, HOKEN_ELSE and HOKEN_END_IF calls carry the branch state, which is why the
            // status check below is also guarded by HO_FLAG().
            HOKEN_IF(IS_GAIRAI(rec) && CheckPatientAge());
            {
                SBL_SANTEI_CK(rec, 4, 0, 0, 0, 0, 1, logic, MASTER_TEN(rec));
                if (HO_FLAG()) CK_HOKEN_REC_STATUS(rec);
            }
            HOKEN_ELSE();
            {
                // Outside the outpatient and age condition, logic is marked HO_MUKOU for this
                // record.
                SBL_JYOUTAI_KETUSTEI(rec, logic, HokenDefined.HO_MUKOU);
            }
            HOKEN_END_IF();

            int pos_shounikajikan_kubu;
            // The kubun is compared below with JIKANGAI, KYUJITU and SHINYA, alongside the
            // record's own time flags.
            cm_GetShounikaJikanKubun(rec, logic, out pos_shounikajikan_kubu);


            // 生成条件
            if ((hoken[rec].id_sum > 0 &&
                (IS_JIKANGAI(rec) || IS_KYUJITU(rec) || IS_SHINYA(rec) ||
                 pos_shounikajikan_kubu == HokenDefined.JIKANGAI || pos_shounikajikan_kubu == HokenDefined.KYUJITU || pos_shounikajikan_kubu == HokenDefined.SHINYA ||
                 HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 6426, 5, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0)))) ||
                HokenDefined.Hoken7Mode)
            {
                // oyaIdx is the first index past the run of records sharing rec's id_4 and
                // comeh_no, where a new parent goes.
                var oyaIdx = GetNextOyaIndex(rec);

                bool modFlg = false;
                // For these four treatment codes, the parent is inserted with kind 1 only when no
                // 1000 record exists in the same department. Every other code checks for 1001
                // instead.
                if (SHOCHI_NCODE(rec) == 20188 || SHOCHI_NCODE(rec) == 20190 || SHOCHI_NCODE(rec) == 20257 || SHOCHI_NCODE(rec) == 20259)
                {
                    if (HOKEN_NOT_EXIST(SBL_SEARCH_1_BY_LC(rec, 1000, 5, 0, 0, 0, 0, HokenDefined.R_SAME_SHINRYOUKA | HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0)))
                    {
                        HC07.InsertOya(PHALGO_STRUCT(), ref rec, ref oyaIdx, logic, 1, 0, 0);
                        modFlg = true;
                    }
                }
                else if (HOKEN_NOT_EXIST(SBL_SEARCH_1_BY_LC(rec, 1001, 5, 0, 0, 0, 0, HokenDefined.R_SAME_SHINRYOUKA | HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0)))
                {
                    // The code passed to InsertOya is 1016 for hospitals and 1 otherwise.
                    if (HokenDefined.BYOUIN_OR_SHINRYOU == HokenDefined.HALGO_BYOUIN)
                    {
                        HC07.InsertOya(PHALGO_STRUCT(), ref rec, ref oyaIdx, logic, 2, 1016, 0);
                    }
                    else
                    {
                        HC07.InsertOya(PHALGO_STRUCT(), ref rec, ref oyaIdx, logic, 2, 1, 0);
                    }
                    modFlg = true;
                }
                // modFlg is set only by an InsertOya call, so the edits below touch only a newly
                // inserted parent.
                if (modFlg)
                {
                    ADD_LOGIC_TO_HOKEN_STRUCT(oyaIdx, 18456); // 休日・時間外
                    // query_make is set on the new parent, and its department is copied from rec.
                    // InsertOya has already updated rec by reference at this point.
                    hoken[oyaIdx].status.query_make = 1;
                    var now_shinryouka = hoken[rec].shinryouka;
                    hoken[oyaIdx].shinryouka = now_shinryouka;
                }
            }

            // If the insert moved the record, rec is searched again from its hoken location and
            // reloaded through REC().
            if (HOKEN_LOC() != GET_HOKEN_REC(rec))
            {
                SET_ALGO_REC(SRCH_HOKEN_LOC(rec));
                rec = REC();
            }

            int pos_res = -1;
            // The kasan step runs only in Hoken7Mode and when id_hogai is zero.
            if (HokenDefined.Hoken7Mode && hoken[rec].id_hogai == 0)
            {
                pos = SBL_SEARCH_1_BY_LC(rec, 14061, 6, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0);
                HOKEN_IF(HOKEN_NOT_EXIST(pos));
                {
                    // Only when no 14061 record exists and ShowKoukinPopup returns true.
                    if (ShowKoukinPopup())
                    {
                        if (
                        (SHOCHI_NCODE(rec) == 20188 ||
                        SHOCHI_NCODE(rec) == 20190 ||
                        SHOCHI_NCODE(rec) == 20257 ||
                        SHOCHI_NCODE(rec) == 20259))
                        {
                            HOKEN_IF(CHECK_USER("小児抗菌薬適正使用支援加算"));
                            // Adds kasan 20211 with its looked-up points. pos_res receives the new
                            // record's index, and rec may be updated.
                            SBL_KASAN_AND_SETLOC(4, 20211, GETTEN_CODE(4, 20211, 0, 0), ref pos_res, ref rec);
                            if (HO_FLAG())
                            {
                                // If a 14061 record is found in this narrower search, the added
                                // kasan is kept but its id_sum is zeroed.
                                pos = SBL_SEARCH_1_BY_LC(rec, 14061, 2, 0, 80, 0, 208, 0, 0, 0, 0, 0);
                                if (HOKEN_EXIST(pos))
                                {
                                    hoken[pos_res].id_sum = 0;
                                }
                            }
                            HOKEN_END_IF();
                        }
                    }
                }
                HOKEN_END_IF();
            }
        }

        /// <summary>
        /// Popup setting 1 always returns true. Setting 2 returns true only when the low byte of
        /// hoken mode 0 is nonzero; for example, a mode value of 256 casts to 0 and gives false.
        /// Any other setting returns false.
        /// </summary>
        private bool ShowKoukinPopup()
        {
            if (SBLBaseHP_HKS201804.GS201804.SBL_POPUP_SHOUNIKOUKIN == 1)
            {
                return true;
            }
            if (SBLBaseHP_HKS201804.GS201804.SBL_POPUP_SHOUNIKOUKIN == 2)
            {
                if ((byte)GET_NUM_hoken_mode(0) != 0)
                {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// The age limit is 6 by default. If a 19072 record exists, the limit is 7, and age 7 still
        /// passes when the month is below 4. For example, age 7 in month 3 passes, but in month 4
        /// it fails.
        /// </summary>
        private bool CheckPatientAge()
        {
            int nenrei = 6;
            if (HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 19072, 6, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0)))
            {
                nenrei = 7;
                if (NENREI(rec) < nenrei) return true;
                if (NENREI(rec) == nenrei && hoken[rec].month < 4) return true;
            }
            else if (NENREI(rec) < nenrei)
            {
                return true;
            }


            return false;
        }

        /// <summary>
        /// The scan starts at rec itself, because the rec + 1 value is overwritten. It stops at the
        /// first record whose id_4 or comeh_no differs from rec's, or at the range end. For
        /// example, if rec is 10, records 10 to 12 match and 13 differs, the result is 13.
        /// </summary>
        private int GetNextOyaIndex(int rec)
        {
            var result = rec + 1;
            result = rec;
            var id_4 = hoken[rec].id_4;
            var id_comecho = hoken[rec].comeh_no;

            for (; result < HokenDefined.SBLF.MI_SBL_GET_RANGE(PHALGO_STRUCT()); result++)
            {
                if (this.hoken[result].id_4 != id_4 ||
                    this.hoken[result].comeh_no != id_comecho)
                {
                    break;
                }
            }

            return result;
        }
    }
}
