/*
 * Charges points for logic codes 16396, 16397 and 16426 as id_14 percent of the summed id_12 of
 * the matching records, rounded by R4SHA5NYU. In Hoken7Mode each matching record is charged its
 * share of the running total. Otherwise the whole total is charged once, on rec, when rec is the
 * last match.
 */
using System;
using SailBoatLib;
using SBLBase;

namespace SBLogic
{
    ///<summary>
    /// 長期収蔵品加算２
    /// 長期収蔵品加算２（日数管理加算１）
    /// 長期収蔵品加算２（日数管理加算２）
    /// 【機造試験後】
    /// </summary>
    public class SBL18513HP_HKS202404 : SBLBaseHP_HKS202404, ISBLogicHP
    {
        /// このメソッドで判定するレセプト電算コードを配列に保存
        string[] MyLogic = new string[] { "0-18513" };
        /// このロジックで処理される遡及情報の、遡及元の電算コードを保存
        string[] MyReadPast = new string[] { };
        /// SBPhaseメソッドの戻り値を保存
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
            uint[] logicCode = { 16396, 16397, 16426 };
            foreach (uint SbLogicCode in logicCode)
            {
                // The buffer is one slot larger than RECMAX.
                System.Array arrAlgoRec = new int[HokenDefined.AL.RECMAX + 1];
                int ret = SBL_SEARCH_BY_LC(rec, SbLogicCode, 2, 0, 80, 0, 96, 0, 0, 0, 0, 0, ref arrAlgoRec);
                // No matching records for this code, so the loop moves on to the next code.
                if (ret == 0)
                {
                    continue;
                }
                // rec's id_14 is applied to every matching record, so all shares use the current
                // record's percentage.
                int id14 = (int)hoken[rec].id_14;
                if (HokenDefined.Hoken7Mode)
                {
                    int totalCal = 0, temp = 0, totalten = 0;
                    for (int i = 0; i < ret; i++)
                    {
                        int algoRec = (int)arrAlgoRec.GetValue(i);
                        totalCal += (int)hoken[algoRec].id_12;
                        // Each record is charged the growth in the rounded running total, so the
                        // charges add up to the rounded total rather than to separately rounded
                        // parts. For example, if R4SHA5NYU gives 3 and then 8 for two records,
                        // they are charged 3 and 5.
                        totalten = R4SHA5NYU(totalCal * id14 / 100.0);
                        int ten = totalten - temp;
                        if (hoken[algoRec].id_hogai == 0)
                        {
                            SBL_SANTEI(algoRec, algoRec, SbLogicCode, ten, 1);
                            KAIGO_GENZAN(algoRec);
                        }
                        // temp advances even for records skipped by the id_hogai check, so their
                        // share is not passed on to later records.
                        temp += ten;
                    }
                }
                else
                {
                    // Calculate only when rec is the last matching record, so the total is charged
                    // once. Otherwise this code is skipped and the next code is checked.
                    if ((int)arrAlgoRec.GetValue(ret - 1) != rec)
                    {
                        continue;
                    }
                    int totalCal = 0;
                    for (int i = 0; i < ret; i++)
                    {
                        int algoRec = (int)arrAlgoRec.GetValue(i);
                        totalCal += (int)hoken[algoRec].id_12;
                    }
                    // A zero or negative total charges nothing.
                    if (totalCal > 0)
                    {
                        int ten = R4SHA5NYU(totalCal * id14 / 100.0);
                        SBL_SANTEI(rec, rec, SbLogicCode, ten, 1);
                        KAIGO_GENZAN(rec);
                    }
                }
            }
        }
    }//end of class
}
