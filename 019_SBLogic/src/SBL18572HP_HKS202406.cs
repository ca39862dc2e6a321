/*
 * Judges the current record for logic 18572. Without a hit on the 6500 search, the record is
 * marked HO_MUKOU at once. Otherwise a search for 18572 is made, and two HOKEN_IF sequences choose
 * between SANTEI with the GETTEN_LOC value and HO_MUKOU; the first sequence calls SET_NUM on flag
 * in its else branch. The other overrides return the fixed logic list, the past-read rule and the
 * default phase.
 */
using SBLBase;
using SailBoatLib;

namespace SBLogic
{
    public class SBL18572HP_HKS202406 : SBLBaseHP_HKS202406, ISBLogicHP
    {
        private string[] MyLogic = { "0-18572" };
        private string[] MyReadPast = { "18572,月,0,1,18572,0,0,0,1" };
        private short MySBPhase = HokenDefined.SBPHASE_DEFAULT;

        public SBL18572HP_HKS202406()
        {
        }
        public override short SBPhase()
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
            uint childLogic = GetChildLogic();

            bool offAssessed = HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 6500, 6, 0, 0, 0, 0, 0, 0, 0, 0, 0));

            if (!offAssessed)
            {
                SBL_JYOUTAI_KETUSTEI(rec, childLogic, HokenDefined.HO_MUKOU);
                return;
            }

            int intagateAssessRec = SBL_SEARCH_1_BY_LC(rec, 18572, 2, 0, 80, 0, 96, 0, 0, 0, 0, 0);

            var flag = false;

            // A search that lands on the current record itself must not count as another record,
            // so its result is reset to -1 before HOKEN_EXIST is asked about it.
            if(intagateAssessRec == rec)
            {
                intagateAssessRec = -1;
            }

            SBL_SEARCH_1_BY_LC(intagateAssessRec, 16371, 8, 0, 0, 0, 0, 0, 0, 0, 0, 0);


            HOKEN_IF(HOKEN_EXIST(intagateAssessRec));
            HOKEN_ELSE();
                SET_NUM(ref flag, true);
            HOKEN_END_IF();


            HOKEN_IF(flag);
                SANTEI((int)GETTEN_LOC(rec, 0, 0));
            HOKEN_ELSE();
                SBL_JYOUTAI_KETUSTEI(rec, childLogic, HokenDefined.HO_MUKOU);
            HOKEN_END_IF();
        }
    }
}
