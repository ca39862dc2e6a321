/*
 * Records the points for this logic on rec together with up to five add-on records, choosing each
 * add-on's code offset by the care level of rec. It first picks an offset: 340000 for YOUSHIEN_1
 * or YOUSHIEN_2, otherwise 310000. It then counts records for this logic and folds a 5689 record's
 * master point into a running total. Next it handles records for 16438 and 16439. When the count
 * is at most 2, it records the main point and percentage add-ons for 18933, 18400 and 18401;
 * otherwise it marks the logic invalid. The variables i and nrec are reused for different search
 * results along the way.
 */
using System;
using System.Runtime.InteropServices;
using SBLBase;
using SailBoatLib;

namespace SBLogic
{
    [ClassInterface(ClassInterfaceType.None)]
    [AutomationProxy(false)]
    public class SBL14503HP_HKS202406 : SBLBase.SBLBaseHP_HKS202406, SBLBase.ISBLogicHP
    {
        #region Fields

        private string[] MyLogic = new string[] {"0-14502","0-14503","0-18807","0-18808",
"0-18809","0-18881","0-18882","0-18883"};

        /// <summary>
        /// There is one entry per ID in MyLogic, in the same order, and each entry names its own ID
        /// as the past-reading target.
        /// </summary>
        private string[] MyReadPast = new string[] { "14502,月,0,1,14502,0,0,0,1",
"14503,月,0,1,14503,0,0,0,1",
"18807,月,0,1,18807,0,0,0,1",
"18808,月,0,1,18808,0,0,0,1",
"18809,月,0,1,18809,0,0,0,1",
"18881,月,0,1,18881,0,0,0,1",
"18882,月,0,1,18882,0,0,0,1",
"18883,月,0,1,18883,0,0,0,1"};

        private short MySBPhase = HokenDefined.SBPHASE_DEFAULT;
        #endregion
        public SBL14503HP_HKS202406()
            : base()
        {
        }
        #region ISBLogicHP メンバ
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

        public override long ENDDATE()
        {
            return base.ENDDATE();
        }

        public override short SBPhase()
        {
            return MySBPhase;
        }
        #endregion
        public override void CalcHP(Int32 AlgoHandle, Int32 AlgoRec, Int32 Algologic, Int32 Algo_Hoken_if_buf)
        {
            base.CalcHP(AlgoHandle, AlgoRec, Algologic, Algo_Hoken_if_buf);
        }
        protected override void CalcHP_Core()
        {
            int nrec = 0;
            int krec = 0;
            int count = 0;
            int ten = 0;
            int tot_tanisuu = 0;
            int dencd = 0;
            float sum = 0;
            int i = 0;
            int youkaigo_kubun = GET_YOUKAIGO_KUBUN(rec);
            int hosei_dencd = 0;
            int kasan_ten = 0;

            HOKEN_IF(youkaigo_kubun == SBLBase.HokenDefined.YOUSHIEN_1 ||
                youkaigo_kubun == SBLBase.HokenDefined.YOUSHIEN_2);
            SET_NUM(ref hosei_dencd, 340000);
            HOKEN_ELSE();
            SET_NUM(ref hosei_dencd, 310000);
            HOKEN_END_IF();

            int curRec = rec;
            int kasan1, kasan2, kasan3, kasan_dencd;
            // logics[1] keeps C#'s default of 0, and only logics[0] is set to the current logic.
            uint[] logics = new uint[2];
            logics[0] = logic;

            // count drives the final branch: a count of 2 or less records the points, and a higher
            // count marks the logic invalid.
            SBL_COUNT_SUM_LC(curRec, logics, 7, 2, 0, 80, 0, 0, 0, out count, out sum);

            SET_NUM(ref ten, hoken[rec].MASTER_TEN());
            SET_NUM(ref dencd, (double)hoken[rec].HOKEN_KU_DENCD());
            SET_NUM(ref tot_tanisuu, 0);

            i = SBL_SEARCH_1_BY_LC(rec, 5689, 5, 0, 0, 0, 0, 0, 0, 0, 0, 0);

            HOKEN_IF(HOKEN_EXIST(i));
            // When a 5689 record exists, dencd goes up by 1 and that record's master point becomes
            // tot_tanisuu, which is later added to ten and then taken back out.
            ADD(ref dencd, 1);
            SET_NUM(ref tot_tanisuu, MASTER_TEN(i));
            HOKEN_END_IF();

            // nrec repeats the 5689 search so that 16438 can be marked invalid when that record
            // exists; nrec is overwritten with the 18401 search further down.
            nrec = SBL_SEARCH_1_BY_LC(rec, 5689, 5, 0, 0, 0, 0, 0, 0, 0, 0, 0);

            i = SBL_SEARCH_1_BY_LC(rec, 16438, 6, 0, 0, 0, 0, 0, 0, 0, 0, 0);

            HOKEN_IF(HOKEN_EXIST(i));
            HOKEN_IF(HOKEN_EXIST(nrec));
            SBL_JYOUTAI_KETUSTEI(i, 16438, HokenDefined.HO_MUKOU);
            HOKEN_ELSE();
            SET_NUM(ref kasan_ten, MASTER_TEN_KAIGO(i));
            SBL_SANTEI(i, rec, 16438, kasan_ten, 1);
            HOKEN_IF(youkaigo_kubun == SBLBase.HokenDefined.YOUSHIEN_1 ||
                youkaigo_kubun == SBLBase.HokenDefined.YOUSHIEN_2);
            // The 16438 and 16439 codes switch between 348xxx and 318xxx values, using the same
            // care-level test that chose hosei_dencd.
            SET_HOKEN_KU_DENCD(i, 348121);
            HOKEN_ELSE();
            SET_HOKEN_KU_DENCD(i, 318121);
            HOKEN_END_IF();
            HOKEN_END_IF();
            HOKEN_END_IF();

            i = SBL_SEARCH_1_BY_LC(rec, 16439, 6, 0, 0, 0, 0, 0, 0, 0, 0, 0);

            HOKEN_IF(HOKEN_EXIST(i));
            SET_NUM(ref kasan_ten, MASTER_TEN_KAIGO(i));
            SBL_SANTEI(i, rec, 16439, kasan_ten, 1);
            HOKEN_IF(youkaigo_kubun == SBLBase.HokenDefined.YOUSHIEN_1 ||
                youkaigo_kubun == SBLBase.HokenDefined.YOUSHIEN_2);
            SET_HOKEN_KU_DENCD(i, 348122);
            HOKEN_ELSE();
            SET_HOKEN_KU_DENCD(i, 318122);
            HOKEN_END_IF();
            HOKEN_END_IF();

            kasan1 = 0;
            kasan2 = 0;
            kasan3 = 0;

            HOKEN_IF(count <= 2);
            SET_HOKEN_KU_DENCD(rec, dencd);
            // Example: with ten at 500 and tot_tanisuu at 100, the call receives 600. If it
            // returns 620, ten becomes 520 and 620 is recorded, so the percentages below work from
            // ten without the 5689 share.
            ten = SetTanisuuFromServiceCode(rec, ten + tot_tanisuu) - tot_tanisuu;
            SBL_SANTEI(rec, rec, logic, ten + tot_tanisuu, 1);

            krec = SBL_SEARCH_1_BY_LC(rec, 18933, 6, 0, 0, 0, 0, 0, 0, 0, 0, 0);
            i = SBL_SEARCH_1_BY_LC(rec, 18400, 6, 0, 0, 0, 0, 0, 0, 0, 0, 0);
            nrec = SBL_SEARCH_1_BY_LC(rec, 18401, 6, 0, 0, 0, 0, 0, 0, 0, 0, 0);

            HOKEN_IF(HOKEN_EXIST(krec));
            // If GETTEN_UWANOSE(ten) gives 200, R4SHA5NYU receives 30 here, and 20 and 10 for
            // 18400 and 18401; 18933 keeps its own record code unchanged.
            SET_NUM(ref kasan1, R4SHA5NYU(GETTEN_UWANOSE(ten) * 0.15));
            SET_HOKEN_KU_DENCD(krec, (int)hoken[krec].HOKEN_KU_DENCD());
            SBL_SANTEI(krec, rec, 18933, kasan1, 1);
            HOKEN_END_IF();

            // kasan_dencd is rebuilt for each of 18400 and 18401 from that record's own code plus
            // hosei_dencd.
            kasan_dencd = 0;

            HOKEN_IF(HOKEN_EXIST(i));
            SET_NUM(ref kasan2, R4SHA5NYU(GETTEN_UWANOSE(ten) * 0.1));
            SET_NUM(ref kasan_dencd, (double)hoken[i].HOKEN_KU_DENCD());
            ADD(ref kasan_dencd, hosei_dencd);
            SET_HOKEN_KU_DENCD(i, kasan_dencd);
            SBL_SANTEI(i, rec, 18400, kasan2, 1);
            HOKEN_END_IF();

            HOKEN_IF(HOKEN_EXIST(nrec));
            SET_NUM(ref kasan3, R4SHA5NYU(GETTEN_UWANOSE(ten) * 0.05));
            SET_NUM(ref kasan_dencd, (double)hoken[nrec].HOKEN_KU_DENCD());
            ADD(ref kasan_dencd, hosei_dencd);
            SET_HOKEN_KU_DENCD(nrec, kasan_dencd);
            SBL_SANTEI(nrec, rec, 18401, kasan3, 1);
            HOKEN_END_IF();
            HOKEN_ELSE();
            SBL_JYOUTAI_KETUSTEI(rec, logic, HokenDefined.HO_MUKOU);
            HOKEN_END_IF();
        }

    }
}
