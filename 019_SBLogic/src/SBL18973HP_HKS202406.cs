/*
 * Charges logic 18973 at one of two tiers, depending on whether the earliest related record lies
 * within a year of the current visit. In Hoken7Mode it first adds an ID_SUUJI_SHUSHOKU entry and,
 * when no earlier one exists, writes the initial-visit text into it. It then finds the earlier
 * entry, gets its dates through CHECK_KIKANNAI_GETKIKAN and compares the first date with the visit
 * date.
 */
using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using SBLBase;

namespace SBLogic
{
    [AutomationProxy(false)]
    [ClassInterface(ClassInterfaceType.None)]
    public class SBL18973HP_HKS202406 : SBLBaseHP_HKS202406, ISBLogicHP
    {
        #region SB_Lのロジック番号配列MyLogic
        String[] MyLogic = new string[] { "0-18973" };
        #endregion
        #region 解析過去レコード
        String[] MyReadPast = new string[] {};
        #endregion

        #region SBフェーズ
        short MySBPhase = HokenDefined.SBPHASE_DEFAULT;
        #endregion

        /// <summary>
        /// SBロジック配列のGetter
        /// </summary>
        /// <returns>整数型の配列：ロジック</returns>
        public override uint[] GetLogicsHP() { return ParseMyLogic(MyLogic); }

        /// <summary>
        /// 解析に必要な過去レコードを配列で返すためのメソッド
        /// </summary>
        public override string[] ReadPast() { return MyReadPast; }


        public override void Init(object[] oVT) { base.Init(oVT); }


        public override long STARTDATE() { return base.STARTDATE(); }


        public override long ENDDATE() { return base.ENDDATE(); }


        public override short SBPhase() { return MySBPhase; }


        public override void CalcHP(int AlgoHandle, int AlgoRec, int Algologic, int Algo_Hoken_if_buf) { base.CalcHP(AlgoHandle, AlgoRec, Algologic, Algo_Hoken_if_buf); }


        /// <summary>
        /// レセプト計算処理コア
        /// </summary>
        protected override void CalcHP_Core()
        {
            // Receives the record index returned by SBL_SEARCH_1_BY_CODE, which is then passed as
            // a record to CHECK_KIKANNAI_GETKIKAN.
            int RecCount = 0;
            
            // 7モデル対応判定を行う
            if (HokenDefined.Hoken7Mode)
            {
                //過去の記載を取得する
                int pastRec = SBL_SEARCH_1_BY_CODE(rec, HokenDefined.ID_SUUJI_SHUSHOKU,
                                                    0, -1, 6, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0);

                
                int _REC = 0;
                // The entry is added whether or not an earlier one exists; only the text written
                // below depends on that.
                KASAN_AND_SETLOC(HokenDefined.ID_SUUJI_SHUSHOKU, 0, 0, ref _REC);
                if (HO_FLAG())
                {
                    rec = REC();
                }

                HOKEN_IF(HOKEN_NOT_EXIST(pastRec));

                //初回の記載の入力
                SET_SUUJI_SHUSHOKU(_REC, HokenDefined.TANNI_JIKOKU, "慢性腎臓病透析予防指導管理料 初回");

                HOKEN_END_IF();
            }


            RecCount = this.SBL_SEARCH_1_BY_CODE(rec, HokenDefined.ID_SUUJI_SHUSHOKU,
                                                0, -1, 6, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0);


            //初回日から1年を超過していないかを日付の比較で確認する
            int[] _pastDate = new int[3];
            // _pastDate is filled as year, month and day. It must hold a valid date, because the
            // DateTime constructor throws on out-of-range parts such as zeros.
            CHECK_KIKANNAI_GETKIKAN(HokenDefined.R_ALL_B, RecCount, ref _pastDate);

            DateTime oldest = new DateTime(_pastDate[0], _pastDate[1], _pastDate[2]);
            DateTime now = new DateTime(hoken[rec].year + 1900, (int)hoken[rec].month, (int)hoken[rec].day);
            // The test is inclusive: a first date of 2024-06-15 and a visit on 2025-06-15 give
            // AddYears(1) equal to now, so tier 1 still applies, while 2025-06-16 moves to tier 2.
            HOKEN_IF(oldest.AddYears(1) >= now);
            
            //初回日から1年以内
            SBL_SANTEI(rec, rec, logic, (int)GETTEN_CODE(hoken[rec].SHOCHI_ID3(), hoken[rec].SHOCHI_NCODE(), 1, 250), 1);
            SETDENCD_LOC(rec, 1);
            
            HOKEN_ELSE();
            //1年超過
            SBL_SANTEI(rec, rec, logic, (int)GETTEN_CODE(hoken[rec].SHOCHI_ID3(), hoken[rec].SHOCHI_NCODE(), 2, 250), 1);
            SETDENCD_LOC(rec, 2);
            HOKEN_END_IF();
        }
    }

}
