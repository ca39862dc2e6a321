/*
 * Records the master point for this logic on the current record through a single
 * SBL_SANTEI_CK_LOGIC4B check, which uses the pair field held by the SBLBaseHP base.
 */
using System;
using SBLBase;
using SailBoatLib;

namespace SBLogic
{
    public class SBL18525HP_HKS202004 : SBLBase.SBLBaseHP_HKS202004, SBLBase.ISBLogicHP
    {
        #region Fields

        private string[] MyLogic = new string[] {"0-18525"};
        /// <summary>
        /// The one past-reading entry names this logic's own ID, 18525, as its target.
        /// </summary>
        private string[] MyReadPast = new string[] { "18525,月,0,1,18525,0,0,0,1" };
        private short MySBPhase = HokenDefined.SBPHASE_DEFAULT;
        #endregion

        public SBL18525HP_HKS202004()
            : base()
        {
        }
        #region ISBLogicHP メンバ
        public override short SBPhase()
        {
            return MySBPhase;
        }
        #endregion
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
            Int32 m = REC();
            // GetChildLogic is called before the check, which reads pair through the SBLBaseHP
            // view of this object.
            GetChildLogic();
            SBL_SANTEI_CK_LOGIC4B(m, 2, 0, 80, 0, 96, 2,
                                  ((SBLBase.SBLBaseHP)this).pair, MASTER_TEN(m));
        }
    }
}
