/*
 * Scores one record under a fixed logic entry, with a single read-past spec and the default phase.
 * Init, ENDDATE and CalcHP only forward to the base class. CalcHP_Core takes one of three
 * outcomes: the record's state is settled with HO_MUKOU and nothing is scored; it is scored with
 * the location points from GETTEN_LOC; or it is scored with its own MASTER_TEN.
 */
using System;
using System.Runtime.InteropServices;


namespace SBLogic
{
    /// <summary>補正対象公倍数計算クラス(歯科用)</summary>
    [ClassInterface(ClassInterfaceType.None)]
    [AutomationProxy(false)]
    public class SBL1026HP_HKS202406 : SBLBase.SBLBaseHP_HKS202406, SBLBase.ISBLogicHP
    {
        /// <summary>
        /// ParseMyLogic turns this single entry into the array that GetLogicsHP returns.
        /// </summary>
        private string[] MyLogic = { "0-1026" };
        /// <summary>
        /// ReadPast hands this spec back unchanged; nothing in this class parses it.
        /// </summary>
        private string[] MyReadPast = { "1026,日,0,1,1026,0,0,0,1" };
        private Int16 MySBPhase = SBLBase.HokenDefined.SBPHASE_DEFAULT;

        public SBL1026HP_HKS202406()
        {
        }

        public override UInt32[] GetLogicsHP()
        {
            return ParseMyLogic(MyLogic);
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

        public override Int16 SBPhase()
        {
            return MySBPhase;
        }

        public override void CalcHP(int AlgoHandle, int AlgoRec, int Algologic, int Algo_Hoken_if_buf)
        {
            base.CalcHP(AlgoHandle, AlgoRec, Algologic, Algo_Hoken_if_buf);
        }

        protected override void CalcHP_Core()
        {
            Int32 firstRec;
            Int32 loc;

            // firstRec differs from rec when the first record found for this logic is another one,
            // and only that case can lead to the HO_MUKOU outcome.
            firstRec = SBL_SEARCH_1_BY_LC(rec, logic, 4, 0, 0, 0, 0, 0, 0, 0, 0, 0);
            loc = SBL_SEARCH_1_BY_LC(rec, 5907u, 6, 0, 0, 0, 0, 0, 0, 0, 75, 75);

            // Both conditions must hold: another record comes first and the second search finds
            // nothing. If a record comes first but loc exists, control falls through to the
            // scoring branches.
            if (firstRec != rec && HOKEN_NOT_EXIST(loc))
            {
                SBL_JYOUTAI_KETUSTEI(rec, logic, SBLBase.HokenDefined.HO_MUKOU);
            }
            else if (HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 5907u, 6, 0, 0, 0, 0, SBLBase.HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 97, 97)) && GETTEN_LOC(rec, 1, -1) != -1)
            {
                //別添２様式7の3の部位が指定されている場合には、当該指定部位の歯数に応じた区分点数
                SBL_SANTEI(rec, rec, logic, (int)GETTEN_LOC(rec, 1, 0), 1);
                // Only the location-points branch sets SEQ3, to 1. The master-points branch leaves
                // it untouched.
                SET_HOKEN_SEQ3(rec, 1);
            }
            else
            {
                // This fallback also covers the case where the 97 search finds a record but
                // GETTEN_LOC(rec, 1, -1) returns -1.
                SBL_SANTEI(rec, rec, logic, (int)hoken[rec].MASTER_TEN(), 1);
            }
        }
    }
}
