/*
 * Decides what points record rec gets under this logic, based on whether a search for 1912 finds a
 * match. With no match, it starts from the master point and replaces it with a GETTEN_CODE value
 * only when the calculation date is in range and both 16554 and 6325 are found. It then records
 * that point and may redirect the result to up to four listed logic IDs. With a match, it records
 * the master point when the logic results allow it. It then marks the logic invalid for a patient
 * under six when 16843 is present, and sets priority when 4932, 4933 or 18112 is found.
 */
using System;
using System.Runtime.InteropServices;
using SBLBase;
using SailBoatLib;

namespace SBLogic
{
    [ClassInterface(ClassInterfaceType.None)]
    [AutomationProxy(false)]
    public class SBL1060HP_HKS202406 : SBLBase.SBLBaseHP_HKS202406, SBLBase.ISBLogicHP
    {
        #region Fields

        /// <summary>
        /// ParseMyLogic turns this single entry into the logic ID list that GetLogicsHP returns.
        /// </summary>
        private string[] MyLogic = new string[] {"0-1060"};
        private string[] MyReadPast = new string[]{ };
        private short MySBPhase = HokenDefined.SBPHASE_DEFAULT;
        #endregion
        public SBL1060HP_HKS202406()
            : base()
        {
        }
        #region ISBLogicHP メンバ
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

        public override long ENDDATE()
        {
            return base.ENDDATE();
        }

        public override short SBPhase()
        {
            return MySBPhase;
        }
        #endregion
        public override void CalcHP(Int32 AlgoHandle, Int32 AlgoRec, Int32 Algologic, Int32 Algo_Hoken_if_buf)
        {
            base.CalcHP(AlgoHandle, AlgoRec, Algologic, Algo_Hoken_if_buf);
        }
        protected override void CalcHP_Core()
        {
            Int32 v1300 = 0;
            Int32 v1301 = 0;
            Int32 point = 0;
            Int32 result = 0;

            result = SBL_SEARCH_1_BY_LC(rec, 1912, 6, 0, 0, 0, 0, 0, 0, 0, 0, 0);

            if (HOKEN_NOT_EXIST(result))//該当なし
            {
                // The master point is the default value of point, and only the SET_NUM in the
                // inner step below replaces it before SBL_SANTEI.
                SET_NUM(ref point, hoken[rec].MASTER_TEN());

                v1300 = SBL_SEARCH_1_BY_LC(rec, 16554, 8, 0, 0, 0, 0, 0, 0, 0, 0, 0);

                // HOKEN_IF and HOKEN_END_IF are ordinary method calls, not a C# block, so each
                // pair must stay balanced; here the 6325 check nests inside the date-and-16554
                // check.
                HOKEN_IF(CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), (Int32)SBLBase.HokenDefined.H2604_START_DATE, (Int32)SBLBase.HokenDefined.KEISAN_END_DATE)
                    && HOKEN_EXIST(v1300));

                    v1301 = SBL_SEARCH_1_BY_LC(rec, 6325, 6, 0, 0, 0, 0, 0, 0, 0, 0, 0);

                    HOKEN_IF(HOKEN_EXIST(v1301));

                        SETDENCD_LOC(rec, 1);
                        SET_HOKEN_SEQ2(rec, 1);
                        // The location code and second sequence of rec are both set to 1 before
                        // the point is replaced by GETTEN_CODE for the record's SHOCHI_ID3 and
                        // SHOCHI_NCODE.
                        SET_NUM(ref point, (double)GETTEN_CODE(hoken[rec].SHOCHI_ID3(), hoken[rec].SHOCHI_NCODE(),1 , 200));
                    HOKEN_END_IF();
                HOKEN_END_IF();
                
                // The point recorded here is either the master point or the code-derived value,
                // depending on the nested checks above.
                SBL_SANTEI(rec, rec, logic, point, 1);

                uint[] LstlogicID = { 1085, 1089, 1104, 14684 };

                foreach (uint nLogicID in LstlogicID)
                {
                    // 当該レセが対象ならば、再入力対象として記載ロジックIDへモードデータ書き直し
                    int Kekka = GETRONRIKEKKA(rec, nLogicID);
                    // A redirect needs a result on rec that is neither -1 nor 0, and also needs
                    // id_sum to equal id_14. For example, if the four IDs give 0, 2, -1 and 0,
                    // only 1089 receives a redirect from 1060.
                    if (Kekka != -1 && Kekka != 0 && hoken[rec].id_sum == hoken[rec].id_14)
                    {
                        RedirectLogicHP(PHALGO_STRUCT(), rec, 1060, (int)nLogicID);
                    }
                }
            }
            else	//該当あり								
            {
                // When HO_FLAG is false the expression gives 0, so the master point is recorded at
                // once. When it is true, the point is recorded only if 1912's result on the
                // matched record is 0, or failing that, if this logic's own result on rec is 0.
                if ((HO_FLAG() ? HokenDefined.SBLF.MI_SBL_GET_RONRI_KEKKA(PHALGO_STRUCT(), result, 1912) : 0) == 0)
                {
                    SBL_SANTEI(rec, rec, logic, hoken[rec].MASTER_TEN(), 1);
                }
                else if (HokenDefined.SBLF.MI_SBL_GET_RONRI_KEKKA(PHALGO_STRUCT(), rec, logic) == 0)
                {
                    SBL_SANTEI(rec, rec, logic, hoken[rec].MASTER_TEN(), 1);
                }

                // 6歳未満の子ども加算が同一日算定されている場合には、廃止する。
                HOKEN_IF(NENREI(rec) < 6 && HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 16843, 8, 0, 0, 0, 0, 0, 0, 0, 0, 0)));
                SBL_JYOUTAI_KETUSTEI(rec, logic, HokenDefined.HO_MUKOU);
                HOKEN_END_IF();

                if (HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 4932, 6, 0, 0, 0, 0, 0, 0, 0, 0, 0))
                     || HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 4933, 6, 0, 0, 0, 0, 0, 0, 0, 0, 0))
                     || HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 18112, 6, 0, 0, 0, 0, 0, 0, 0, 0, 0))
                   )
                {
                    // The current logic and 1912 are passed together in one array, with the value
                    // 1 for rec.
                    uint[] lcs = { logic, 1912, 0 };
                    SET_PRITY(lcs, 1, rec);
                }
            }
        }
    }
}
