/*
 * Applies one invalidation rule through SBL_MUKOU_KO_LC_ID1_REI_REIS for the logics listed in
 * MyLogic. The result logic is 7110, or 992 when GB_G_DPCDataMode is 2. The first logic list
 * changes depending on whether a record with logic 17005 is found for rec.
 */
using SBLBase;
using SailBoatLib;

namespace SBLogic
{

    using System;
    using System.Runtime.InteropServices;

    [ClassInterface(ClassInterfaceType.None), AutomationProxy(false)]
    public class SBL4081HP_HKS202406 : SBLBaseHP_HKS202406, ISBLogicHP
    {
        // Lamda式はパフォーマンスが非常に悪く、また、C++や C++CLI　等の他言語サーバービルドでowner rogic list(13,914　などの特定用途値)　を初期化できないバグもあるため、廃止
        private string[] MyLogic = new string[] { "0-4081","0-18558" };
        private string[] MyReadPast = new string[] { }; 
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

            // 宣言なし
            base.CalcHP(AlgoHandle, AlgoRec, Algologic, Algo_Hoken_if_buf);
        }

        protected override void CalcHP_Core()
        {

            // 宣言
            int kusetrec = 0;
            // This default result logic is replaced by 992 only when GB_G_DPCDataMode is exactly
            // 2.
            uint resultLogic = 7110;


            // プログラム始
            if (HokenDefined.GB01.GB_G_DPCDataMode == 2)
            {
                resultLogic = 992;
            }

            kusetrec = -1;
            // This search picks the list. When a 17005 record exists, the first list also holds
            // LogicPair.GetLogic(1425, 17000); otherwise that pair is left out. Every other
            // argument is identical in both calls.
            kusetrec = SBL_SEARCH_1_BY_LC(rec, 17005, 8, 0, 0, 0, 0, 0, 0, 0, 0, 0);
            HOKEN_IF(HOKEN_EXIST(kusetrec));
            // Each uint list ends with 0, and both lists include the running logic itself. The
            // last argument combines R_NYUIN_REC and R_REIS_KO_YUKOU by bitwise OR.
            SBL_MUKOU_KO_LC_ID1_REI_REIS(rec, logic, resultLogic,
                new uint[]
                {
                    logic, 5469, 5400, 981, 989, 997, 5507, 1925, 4702, 4704, 4705, 4708, 4881, 5503, 5508, 5509, 5510,
                    5512, 5505, 5525, 5529, 5793, 1308, 1309, 4656, LogicPair.GetLogic(1419, 17000),
                    LogicPair.GetLogic(1425, 17000), LogicPair.GetLogic(1938, 16715), 0
                },
                new uint[] { 5895, 1925, 4702, 4704, 4705, 4708, logic, 0 },
                null, 4, 0, 0, 0, 0, HokenDefined.R_NYUIN_REC | HokenDefined.R_REIS_KO_YUKOU);
            HOKEN_ELSE();
            // This is the same call as above, minus the 1425/17000 pair in the first list.
            SBL_MUKOU_KO_LC_ID1_REI_REIS(rec, logic, resultLogic,
                new uint[]
                {
                    logic, 5469, 5400, 981, 989, 997, 5507, 1925, 4702, 4704, 4705, 4708, 4881, 5503, 5508, 5509, 5510,
                    5512, 5505, 5525, 5529, 5793, 1308, 1309, 4656, LogicPair.GetLogic(1419, 17000),
                    LogicPair.GetLogic(1938, 16715), 0
                },
                new uint[] { 5895, 1925, 4702, 4704, 4705, 4708, logic, 0 },
                null, 4, 0, 0, 0, 0, HokenDefined.R_NYUIN_REC | HokenDefined.R_REIS_KO_YUKOU);
            HOKEN_END_IF();
        }
    }
}
