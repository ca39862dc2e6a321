/*
 * Rewrites the seq value of compound-drug output records found under logics 1510 and 1058, for the
 * record that logic 14895 runs on. CalcHP_Core returns early unless the search for the running
 * logic in current data gives back rec itself. OutKouseishinTotalRecord then finds the matching
 * records and reads all of their hoken locations first. After that it points the hoken location at
 * each saved one in turn, looks up the copied record and adjusts its seq. A record is changed only
 * when the other-drug check returns false and reports no other drug.
 */
using System;
using SailBoatLib;
using SBLBase;

namespace SBLogic
{
    /// <summary>
    /// 他剤投与ポストロジック（HP2020）
    /// </summary>
    public class SBL14895HP_HKS202406 : SBLBaseHP_HKS202406, ISBLogicHP
    {
        // 算定ロジック
        private string[] MyLogic = new string[]
        {
            "0-14895",
        };

        // 使用ピックアップデータ指定
        private string[] MyReadPast = new string[0];

        // 区分
        private short MySBPhase = HokenDefined.SBPHASE_DEFAULT;

        /// <summary>
        /// 算定対象ロジック取得
        /// </summary>
        /// <returns>算定対象ロジック</returns>
        public override uint[] GetLogicsHP()
        {
            return ParseMyLogic(MyLogic);
        }

        /// <summary>
        /// 使用ピックアップデータ指定
        /// </summary>
        /// <returns>使用ピックアップデータ</returns>
        public override string[] ReadPast()
        {
            // The empty array means no past pickup data is requested for this logic.
            return MyReadPast;
        }

        /// <summary>
        /// 初期化（グローバル日付等セット）
        /// </summary>
        /// <param name="oVT">ディスパッチャ中核部分の変数</param>
        public override void Init(object[] oVT)
        {
            base.Init(oVT);
        }

        /// <summary>
        /// 算定終了日返し
        /// </summary>
        /// <returns>Integer形式の算定終了日</returns>
        public override long ENDDATE()
        {
            return base.ENDDATE();
        }

        /// <summary>
        /// 算定区分を返す関数
        /// </summary>
        /// <returns>算定区分</returns>
        public override short SBPhase()
        {
            return MySBPhase;
        }

        /// <summary>
        /// 算定要素算定要素作成呼出し（共通起動）
        /// </summary>
        /// <param name="AlgoHandle">Algo_Handle</param>
        /// <param name="AlgoRec">Algo_rec</param>
        /// <param name="Algologic">Algo_Logic</param>
        /// <param name="Algo_Hoken_if_buf">Algo_Hoken_if_buf</param>
        public override void CalcHP(int AlgoHandle, int AlgoRec, int Algologic, int Algo_Hoken_if_buf)
        {
            base.CalcHP(AlgoHandle, AlgoRec, Algologic, Algo_Hoken_if_buf);
        }

        /// <summary>
        /// 他剤投与ポストロジック（HP2020）
        /// </summary>
        protected override void CalcHP_Core()
        {
			// 月末だったならば実行
            if (SBL_SEARCH_1_BY_LC(rec, logic, (int)SearchPeriod.今回データのみ, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0) != rec)
			{
                // Any search result other than rec itself stops the run before either output logic
                // is touched.
                return;
			}

            // 出力
            uint[] logicno = new uint[2]{1510, 1058};  // 調剤・処方
            // 1510 is processed before 1058, so any seq changes from the 1510 pass are already in
            // place when 1058 records are examined.
            foreach (uint no in logicno)
            {
                OutKouseishinTotalRecord(no);
            }
        }

		/// <summary>
		/// 合成薬剤出力レコード作成(HP)
        /// (1510 or 1058)
		/// </summary>
        private void OutKouseishinTotalRecord(uint tlogic)
		{
            // cpList receives the matched record numbers, and only the first Out_Cnt entries are
            // read from it.
            Array cpList = new int[10];
            int Out_Cnt = SBL_SEARCH_BY_LC(rec, tlogic, (int)SearchPeriod.今回データのみ, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0, ref cpList);

            // A zero or negative count leaves every record unchanged.
            if (Out_Cnt > 0)
            {
                // 保険外しての反映先を決める前に、処方箋データのロケーションとって、後で元に戻せるように
				int[] bif = new int[Out_Cnt];
				for (int i = 0; i < Out_Cnt; i++)
				{
					// This local rec hides the class field rec only inside the loop body.
					int rec = (int)cpList.GetValue(i);
					bif[i] = GET_HOKEN_REC(rec);//ロケーション
				}

                for (int i = 0; i < Out_Cnt; i++)
                {
                    // bif[i] pairs with cpList entry i, so the two loops must walk the same order.
                    SET_ALGO_HOKEN_LOC(bif[i]);//複製されると、ロケーションも変わるので、レセ電ロケーションを代入
                    int sREC = SRCH_HOKEN_LOC((int)cpList.GetValue(i));//複製されたレセ電

                    bool tazaiFlag;
                    // seq is rewritten only when the call returns false and tazaiFlag also comes
                    // back false; if either is true, the record is skipped.
                    if (!KouseishinyakuTazaiTouyo(sREC, SearchPeriod.今回データのみ, tlogic, KouseishinOption.店舗数カウント対象, out tazaiFlag) && !tazaiFlag)
                    {
                        // 処方箋があるか判定
                        bool syohosenTouyoumu = HOKEN_EXIST(base.SBL_SEARCH_1_BY_LC(sREC, 1058, (int)SearchPeriod.同一施設同一保険全体, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0));
                        // A 1058 record in the same facility and insurance sets seq 1 to 7 and any
                        // other value to 6, unless a refill record exists. Without a 1058 record,
                        // seq 4 becomes 8 and any other value becomes 7.
                        if (syohosenTouyoumu)
                        {
                            // 処方箋合成薬剤は一枚の処方箋に紐づいているはずなので、分割しない
                            // 調剤合成薬剤
                            if (!IsRefillShohousen())
                            {
                                // When IsRefillShohousen is true, seq stays as it was.
                                if (hoken[sREC].seq == 1)
                                {
                                    hoken[sREC].seq = 7;
                                }
                                else
                                {
                                    hoken[sREC].seq = 6;
                                }
                            }
                        }
                        else
                        {
                            // 処方合成薬剤
                            if (hoken[sREC].seq == 4)
                            {
                                hoken[sREC].seq = 8;
                            }
                            else
                            {
                                hoken[sREC].seq = 7;
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// 当月初に存在する処方箋か
        /// </summary>
        /// <returns></returns>
        private bool IsRefillShohousen()
        {
            // The search uses the class field rec rather than sREC, so every record in the loop
            // gets the same answer.
            int sREC = base.SBL_SEARCH_1_BY_LC(rec, 19158, (int)SearchPeriod.今回データのみ, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0);
            if (HOKEN_EXIST(sREC))
            {
                return true;
            }
            return false;
        }
    }
}
