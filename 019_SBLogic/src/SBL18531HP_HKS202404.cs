/*
 * Decides a single logic on one record by a day count from COUNT_NYUIN_KIKAN_NISUU. A short enough
 * count calls SBL_SANTEI with the master value, and a longer one passes HO_MUKOU to
 * SBL_JYOUTAI_KETUSTEI. Setup, end date and phase are passed to the base class or returned as
 * stored.
 */
using SailBoatLib;
using SBLBase;

namespace SBLogic
{
    using System;

    public class SBL18531HP_HKS202404 : SBLBaseHP_HKS202404, ISBLogicHP
    {
        // Lamda式はパフォーマンスが非常に悪く、また、C++や C++CLI　等の他言語サーバービルドでowner rogic list(13,914　などの特定用途値)　を初期化できないバグもあるため、廃止
        private string[] MyLogic = new string[] { "0-18531" };
        private string[] MyReadPast = new string[] { "" };
        private short MySBPhase = HokenDefined.SBPHASE_DEFAULT;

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


        public override short SBPhase()
        {
            return MySBPhase;
        }
       
        public override void CalcHP(int AlgoHandle, int AlgoRec, int Algologic, int Algo_Hoken_if_buf)
        {

            //宣言なし
            base.CalcHP(AlgoHandle, AlgoRec, Algologic, Algo_Hoken_if_buf);
        }

        protected override void CalcHP_Core()
        {
            //宣言
            int nissu, kikan, nissu2;
            nissu = 0;           
            
		    //プログラム始
			COUNT_NYUIN_KIKAN_NISUU(out nissu, out kikan, out nissu2);
			// Only nissu2, the third output, picks the branch. With nissu2 = 14, SBL_SANTEI gets
			// MASTER_TEN(rec) and count 1. With 15 or more, the logic's state is set to HO_MUKOU
			// instead.
			if(nissu2 <= 14 )
			{
                SBL_SANTEI(rec, rec, logic, MASTER_TEN(rec), 1);
			}
            else
			{
                SBL_JYOUTAI_KETUSTEI(rec,logic,HokenDefined.HO_MUKOU);
			}
            
           
        }
    }
}
