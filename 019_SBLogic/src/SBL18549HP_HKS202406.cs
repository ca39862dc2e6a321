/*
 * Charges this logic's points only when a 6500 record is found for the current record and the
 * 16371 search, started from another record of this logic, finds nothing; otherwise the logic is
 * set to HO_MUKOU. HOKEN_IF, HOKEN_ELSE and HOKEN_END_IF are ordinary calls, so every line between
 * them runs in C#, and any conditional effect comes from those helpers.
 */
using SailBoatLib;
using SBLBase;

namespace SBLogic
{
    /// <summary>
    /// 薬剤料
    /// 【機造試験後】
    /// </summary>
    public class SBL18549HP_HKS202406 : SBLBaseHP_HKS202406, ISBLogicHP
    {
        /// このメソッドで判定するレセプト電算コードを配列に保存
        string[] MyLogic = new string[] { "0-18549" };
        /// このロジックで処理される遡及情報の、遡及元の電算コードを保存
        string[] MyReadPast = new string[] { "18549,月,3,1,18549,0,0,0,1","18549,月,3,1,18572,0,0,0,1"};
        /// SBPhaseメソッドの戻り値を保存
        short MySBPhase = SBLBase.HokenDefined.SBPHASE_DEFAULT;

        public override short SBPhase()
        {
            return MySBPhase;
        }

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

        protected override void CalcHP_Core()
        {
            int tmpRec = this.REC();
            uint tmpLogic = this.GetChildLogic();
            bool ExistSantei = HOKEN_EXIST(SBL_SEARCH_1_BY_LC(tmpRec, 6500, 6, 0, 0, 0, 0, 0, 0, 0, 0, 0));
            // Without a 6500 record the logic is invalid, and no further search is made.
            if (!ExistSantei)
            {
                SBL_JYOUTAI_KETUSTEI(tmpRec, tmpLogic, HokenDefined.HO_MUKOU);
                return;
            }
            int algoRec = SBL_SEARCH_1_BY_LC(tmpRec, tmpLogic, 2, -2, 80, 0, 96, 0, 0, 0, 0, 0);
            bool isJihiKouhi = false;
            if (algoRec == tmpRec)
            {
                // A result equal to the current record counts as no other record, so -1 becomes
                // the start of the 16371 search.
                algoRec = -1;
            }
            algoRec = SBL_SEARCH_1_BY_LC(algoRec, 16371, 8, 0, 0, 0, 0, 0, 0, 0, 0, 0);
            HOKEN_IF(HOKEN_EXIST(algoRec));
            HOKEN_ELSE();
            SET_NUM(ref isJihiKouhi, true);
            HOKEN_END_IF();
            // Calculate only when no other record of this logic with 16371 was found. Otherwise
            // this one is invalid.
            HOKEN_IF(isJihiKouhi);
            // The points come from GETTEN_LOC on the current record, called with 0 and 0f.
            SANTEI((int)GETTEN_LOC(tmpRec, 0, 0f));
            HOKEN_ELSE();
            SBL_JYOUTAI_KETUSTEI(tmpRec, tmpLogic, HokenDefined.HO_MUKOU);
            HOKEN_END_IF();
        }
    }//end of class SBL18549
}
