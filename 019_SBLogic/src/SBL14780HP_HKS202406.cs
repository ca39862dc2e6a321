/*
 * Posts one point value for the record, read from location 1 to 4 on it: a stay of 15 days or more
 * moves it from 1 to 2, and a found item 16728 shifts it by two more. The chosen location is also
 * stored on the record with SETDENCD_LOC.
 */
using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using SBLBase;
using static SBLBase.SBLCommon;
using static SBLBase.HokenDefined;
using SailBoatLib;

namespace SBLogic
{
    /// <summary>
    /// 入院精神療養病棟入院　入院基本料・特別入院基本料等　ダミー点数
    /// </summary>
    ///
    [ClassInterface(ClassInterfaceType.None)]
    [AutomationProxy(false)]
    public class SBL14780HP_HKS202406 : SBLBaseHP_HKS202406, ISBLogicHP
    {
        private string[] MyLogic = { "0-14780"};
        private string[] MyReadPast = {};
        private short MySBPhase = SBPHASE_DEFAULT;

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

        public override Int16 SBPhase()
        {
            return MySBPhase;
        }

        //----------------------------------------------------------------------
        // 算定計算のメインはここから
        //----------------------------------------------------------------------
        public override void CalcHP(Int32 AlgoHandle, Int32 AlgoRec, Int32 Algologic, Int32 Algo_Hoken_if_buf)
        {
            base.CalcHP(AlgoHandle, AlgoRec, Algologic, Algo_Hoken_if_buf);
        }

        protected override void CalcHP_Core()
        {
            int m3 = SBL_SEARCH_1_BY_LC(rec, 16727, 6, 0, 0, 0, 0, R_MUKOU_MUSHI_REC);  // 入院特別基本料（1日目〜）
            // Location 1 stands unless one of the two checks below moves it.
            int t = (int)GETTEN_LOC(rec, 1, 0); // 1日目
            int loc = 1;
            int[] dt = new int[3];
            CHECK_KIKANNAI_GETKIKAN(R_2WEEK, m3, ref dt);
            COUNT_NYUIN_KIKAN_NISUU(out int month, out int day, out int all_day);
            // all_day counts the whole stay, so all_day 20 gives loc 2 and all_day 14 keeps loc 1.
            if (all_day >= 15) // 15日目以降の場合
            {
                t = (int)GETTEN_LOC(rec, 2, 0); // 2日目
                loc = 2;
            }
            // m3 is reused here; the 16727 result was needed only for the period check above.
            m3 = SBL_SEARCH_1_BY_LC(rec, 16728, 6, 0, 0, 0, 0, R_MUKOU_MUSHI_REC);  // 入院特別基本料（15日目以降30日まで）
            if (HOKEN_EXIST(m3)) // 15日目以降
            {
                if (loc == 2)
                {
                    loc = 4;
                }
                else
                {
                    loc = 3;
                }
                // With 16728 found, t is read by the record's id_3 and id_3_5 code instead of by
                // GETTEN_LOC. For example, all_day 20 gives loc 4 and all_day 10 gives loc 3.
                t = (int)GETTEN_CODE(hoken[rec].id_3, hoken[rec].id_3_5, loc, 0); // 15日目以降30日まで
            }
            SBL_SANTEI(rec, rec, logic, t, 0);
            // The location is stored after posting, so it matches the location t was read from.
            SETDENCD_LOC(rec, loc);
        }
    }
}
