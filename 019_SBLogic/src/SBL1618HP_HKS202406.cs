/*
 * Evaluates logics 1618 and 1624 for one record. The age limit is 15 for 1618 and 18 for 1624, and
 * either logic is voided for an inpatient or a patient at or above the limit. For 1624 in
 * Hoken7Mode, a numeric-modifier record asking for the start date is added when none exists. For
 * 1624, a start-date selection comment found under 1594 must be less than four years old, checked
 * by CheckShouniCounselKikan. If it is not, the logic is voided; outside Hoken7Mode, the comment
 * record is otherwise calculated through SBL_SANTEI.
 */
using System;
using SailBoatLib;
using SBLBase;

namespace SBLogic
{
    /// <summary>
    /// 1618 / 1624 小児科特定疾患カウンセリング料
    /// </summary>
    public class SBL1618HP_HKS202406 : SBLBaseHP_HKS202406, ISBLogicHP
    {
        private string[] MyLogic = { "0-1618", "0-1624" };
        /// <summary>
        /// Empty, so ReadPast supplies no entries.
        /// </summary>
        private string[] MyReadPast = { };
        private short MySBPhase = HokenDefined.SBPHASE_DEFAULT;

        public SBL1618HP_HKS202406()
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
            int nenrei = 0;
            int pos1 = 0;
            int[] kaishibi = new int[3];
            int pos2 = 0;

            // nenrei is set through SET_NUM inside the HOKEN branches: 18 for 1624 and 15 for
            // 1618.
            HOKEN_IF(this.logic == 1624);
            {
                SET_NUM(ref nenrei, 18);
            }
            HOKEN_ELSE_IF(this.logic == 1618);
            {
                SET_NUM(ref nenrei, 15);
            }
            HOKEN_END_IF();
            // The limit is exclusive of validity. With logic 1618, a 15-year-old outpatient is
            // voided while a 14-year-old is not.
            HOKEN_IF(this.hoken[rec].IS_NYUIN() || hoken[rec].NENREI() >= nenrei);
            {
                SBL_JYOUTAI_KETUSTEI(rec, this.logic, HokenDefined.HO_MUKOU);
            }
            HOKEN_END_IF();

            if (HokenDefined.Hoken7Mode)
            {
                HOKEN_IF(this.logic == 1624);
                {
                    // 数字修飾 存在
                    pos1 = this.SBL_SEARCH_1_BY_CODE(rec,
                                                     HokenDefined.ID_SUUJI_SHUSHOKU,
                                                     -1,
                                                     -1,
                                                     6,
                                                     0,
                                                     0,
                                                     0,
                                                     0,
                                                     HokenDefined.R_MUKOU_MUSHI_REC,
                                                     0,
                                                     0,
                                                     0,
                                                     0);

                    // A new numeric modifier is added only when none exists on rec.
                    HOKEN_IF(HOKEN_NOT_EXIST(pos1));
                    {
                        // 数字修飾
                        KASAN_AND_SETLOC2(HokenDefined.ID_SUUJI_SHUSHOKU, 0, 0, ref pos2);
                        // The insert can shift records, so rec is reloaded when the branch is
                        // active.
                        if (HO_FLAG())
                            rec = REC();

                        HOKEN_IF(HOKEN_EXIST(pos2));
                        {
                            // Field 26 of the new modifier is set to 0 before its date prompt is
                            // attached.
                            SET_NUM_HOKEN(pos2, 26, 0);
                        }
                        HOKEN_END_IF();

                        // 日付
                        SET_SUUJI_SHUSHOKU(pos2, HokenDefined.TANNI_JIKOKU, "小児科特定疾患カウンセリング料開始日");
                    }
                    HOKEN_END_IF();
                }
                HOKEN_END_IF();
            }

            // pos2 now holds the start-date comment found under 1594, or -1 when there is none, so
            // CheckShouniCounselKikan returns false.
            pos2 = SearchSentakuCommentInShohou(rec, HokenDefined.ID_SUUJI_SHUSHOKU, 1594);
            HOKEN_IF(this.logic == 1624);
            {
                // An absent, unparsable or expired start date voids the logic. kaishibi is filled
                // as a side effect of the check.
                HOKEN_IF(!CheckShouniCounselKikan(pos2, kaishibi));
                SBL_JYOUTAI_KETUSTEI(rec, this.logic, HokenDefined.HO_MUKOU);
                HOKEN_ELSE();
                if (!HokenDefined.Hoken7Mode)
                {
                    // kaishibi[2] stays 0 when the comment's date could not be read, so SBL_SANTEI
                    // runs only with a parsed day.
                    HOKEN_IF(HOKEN_EXIST(pos2) && kaishibi[2] != 0);
                    SBL_SANTEI(pos2, rec, (uint)HOK_LOGIC(pos2, 0), 0, 1);
                    HOKEN_END_IF();
                }
                HOKEN_END_IF();
            }
            HOKEN_END_IF();
        }

        /// <summary>
        /// 小児科特定疾患カウンセリング料の入力期限をチェックする
        /// </summary>
        private bool CheckShouniCounselKikan(int kaishi_loc, int[] kaishibi)
        {
            // -1 means no comment was found, and it counts as outside the period.
            if (kaishi_loc == -1) return false;

            try
            {
                // year is stored as an offset from 1900; for example, 124 gives 2024.
                DateTime shinryoubi = new DateTime(hoken[rec].year + 1900, hoken[rec].month, hoken[rec].day);
                DateTime from = default(DateTime);
                if (HOKEN_EXIST(kaishi_loc))
                {
                    // On a parse failure, from stays at default(DateTime), year 1, so the expiry
                    // falls in year 5 and the check returns false; kaishibi is left untouched.
                    if (!GetDateTimeFromSentakuComment(kaishi_loc, ref from))
                    {
                    }
                    else
                    {
                        kaishibi[0] = from.Year;
                        kaishibi[1] = from.Month;
                        kaishibi[2] = from.Day;
                    }
                }
                else
                {
                    return false;
                }
                // The period runs four years from the start date, with the end excluded. For a
                // start of 2020-05-10, a visit on 2024-05-09 passes and one on 2024-05-10 fails.
                var expireDate = from.AddYears(4);
                return (shinryoubi < expireDate);
            }
            catch { }


            // Any exception is swallowed and treated as outside the period, for example an invalid
            // day passed to the DateTime constructor.
            return false;
        }
    }
}
