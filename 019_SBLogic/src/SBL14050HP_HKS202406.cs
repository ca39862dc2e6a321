/*
 * Marks the current record HO_MUKOU when the day count from COUNT_NYUIN_KIKAN_NISUU falls outside
 * 15 to 30 days. The class gives one logic code and an empty MyReadPast, and every other override
 * passes straight to the base class.
 */
using System;
using SBLBase;
using SailBoatLib;

namespace SBLogic
{
    public class SBL14050HP_HKS202406 : SBLBaseHP_HKS202406, ISBLogicHP
    {
        private String[] MyLogic = new String[]
        {
            "0-14050",
        };

        private String[] MyReadPast = new String[] 
        {
        };

        private short MySBPhase = HokenDefined.SBPHASE_DEFAULT;

        public SBL14050HP_HKS202406()
            : base()
        {

        }

        public override UInt32[] GetLogicsHP()
        {
            return base.ParseMyLogic(MyLogic);
        }

        public override String[] ReadPast()
        {
            return MyReadPast;
        }

        public override void Init(Object[] oVT)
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

        public override void CalcHP(Int32 AlgoHandle, Int32 AlgoRec, Int32 Algologic, Int32 Algo_Hoken_if_buf)
        {
            base.CalcHP(AlgoHandle, AlgoRec, Algologic, Algo_Hoken_if_buf);
        }

        protected override void CalcHP_Core()
        {
            Int32 wDun, wTibiki, wNissuu;

            COUNT_NYUIN_KIKAN_NISUU(out wDun, out wTibiki, out wNissuu);

            // Of the three outputs only the day count is tested, and the bounds are inclusive. A
            // count of 14 or 31 is marked HO_MUKOU, while 15 and 30 leave the record as it is.
            if (wNissuu < 15 || wNissuu > 30)
            {
                SBL_JYOUTAI_KETUSTEI(rec, logic, HokenDefined.HO_MUKOU);
            }
        }
    }
}
