/*
 * Computes one add-on item through the child logic. When the record right after the current one is
 * a numeric-comment item, the add-on is computed only if CHECK_KIKANNAI with R_1WEEK on it is
 * non-zero, and otherwise it is marked HO_MUKOU. With no such record it is computed directly.
 */
using SailBoatLib;
using System.Windows.Forms;
using System.Data.SqlClient;
using System.Data.SqlTypes;
using System.Data.Common;
using System.Data.OleDb;

namespace SBLogic
{
    /// <summary>
    /// 救急患者連携搬送入院加算
    /// </summary>
    public class SBL18522HP_HKS202406 : SBLBase.SBLBaseHP_HKS202406, SBLBase.ISBLogicHP
    {
        private string[] MyLogic = new string[]{ "0-18522"
													 };
        private string[] MyReadPast = new string[]{ "18522,日,7,1,18522,0,0,0,1"
                                                    };
        private short MySBPhase = HokenDefined.SBPHASE_DEFAULT;
        public SBL18522HP_HKS202406()
        {
        }

        public override short SBPhase()
        {
            return this.MySBPhase;
        }

        public override uint[] GetLogicsHP()
        {
            return base.ParseMyLogic(MyLogic);
        }

        public override string[] ReadPast()
        {
            return MyReadPast;
        }

        protected override void CalcHP_Core()
        {
            int pr = REC();

            uint childLogic = GetChildLogic();
            // The next record is examined only if it lies below MI_SBL_GET_RANGE; the && order
            // keeps SHOCHI_ID3 from reading a record outside that range.
            int recLast = pr + 1;
            if (recLast < HokenDefined.SBLF.MI_SBL_GET_RANGE(PHALGO_STRUCT())
                    && SHOCHI_ID3 ( recLast ) == HokenDefined.ID_SUUJI_SHUSHOKU)
            {
                if (CHECK_KIKANNAI(HokenDefined.R_1WEEK, recLast) != 0)
                {
                    SBL_SANTEI_CK(pr, 4, -6, 0, 0, 0, 1, childLogic, MASTER_TEN(pr));
                }
                else
                {
                    SBL_JYOUTAI_KETUSTEI(pr, childLogic, HokenDefined.HO_MUKOU);
                }
            }
            else
            {
                // With no following comment item, this is the same SBL_SANTEI_CK call as the
                // in-week case, run without any period check.
                SBL_SANTEI_CK(pr, 4, -6, 0, 0, 0, 1, childLogic, MASTER_TEN(pr));
            }
        }

    }
}
