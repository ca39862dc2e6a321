/*
 * Child logic 18541: GetLogicsHP passes the single MyLogic entry to the base ParseMyLogic,
 * ReadPast returns the two descriptor strings unchanged, and SBPhase returns the default phase.
 * CalcHP_Core takes the current record from REC(). It applies HO_MUKOU through
 * SBL_JYOUTAI_KETUSTEI when Taimen3Month fails, or when HOKEN_EXIST accepts the result of the
 * logic-code 5924 search.
 */
using SBLBase;

namespace SBLogic
{
    /// <summary>
    /// 子ロジック
    /// </summary>
    public class SBL18541HP_HKS202406 : SBLBaseHP_HKS202406, ISBLogicHP
    {
        private string[] MyLogic = { "0-18541" };
        private string[] MyReadPast = { "18541,月,3,1,1001,0,0,0,1", "18541,月,3,1,1000,0,0,0,1" };
        private short MySBPhase = HokenDefined.SBPHASE_DEFAULT;

        /// <summary>
        /// コンストラクタ（実行順を明示したい場合）
        /// </summary>
        public SBL18541HP_HKS202406()
        {
        }

        /// <summary>
        /// SBPhase値便宜
        /// </summary>
        /// <returns>SBPhase値</returns>
        public override short SBPhase()
        {
            return MySBPhase;
        }

        /// <summary>
        /// logic一覧
        /// </summary>
        /// <returns>logic一覧</returns>
        public override uint[] GetLogicsHP()
        {
            return base.ParseMyLogic(MyLogic);
        }

        /// <summary>
        /// 読み込むLog一覧
        /// </summary>
        /// <returns>LogCode変換可能な文字列配列</returns>
        public override string[] ReadPast()
        {
            return MyReadPast;
        }

        /// <summary>
        /// 計算処理
        /// </summary>
        /// <returns>なし</returns>
        protected override void CalcHP_Core()
        {
            int rec = REC();
            uint childLogic = GetChildLogic();

            if (Taimen3Month(rec) == false)
            {
                SBL_JYOUTAI_KETUSTEI(rec, childLogic, HokenDefined.HO_MUKOU);
            }

            //交換の身元は無効
            int val = SBL_SEARCH_1_BY_LC(rec, 5924, 6, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC);
            // This test runs even after the Taimen3Month branch has already applied HO_MUKOU, so
            // one record can get the same state call twice.
            if (HOKEN_EXIST(val))
            {
                SBL_JYOUTAI_KETUSTEI(rec, childLogic, HokenDefined.HO_MUKOU);
            }
        }
    }
}
