/*
 * Sets the state of the child logic on the current record to HO_MUKOU when NENREI gives an age of
 * 15 or more; for younger patients nothing is changed.
 */
using System;
using SBLBase;
using SailBoatLib;
using static SBLBase.HokenDefined;
using static SBLBase.SBLCommon;
using static SBLBase.SBLKasan;

namespace SBLogic
{
    public class SBL18524HP_HKS202406 : SBLBaseHP_HKS202406, ISBLogicHP
    {
        private string[] MyLogic = { "0-18524" };
        private string[] MyReadPast = { };
        private short MySBPhase = SBPHASE_DEFAULT;

        public override Int16 SBPhase()
        {
            return MySBPhase;
        }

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
            int rec = REC();
            uint logic = GetChildLogic();
            // The limit is inclusive: age 15 triggers it and age 14 does not. rec and logic come
            // from REC() and GetChildLogic().
            if (NENREI(rec) >= 15)
            {
                SBL_JYOUTAI_KETUSTEI(rec, logic, HO_MUKOU);
            }
        }
    }
}
