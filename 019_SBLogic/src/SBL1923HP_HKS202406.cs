/*
 * Works out the points recorded for rec under this logic by running the master point through
 * reduction helpers that update ten by reference. Along the way it records an 18033 record at that
 * record's own master point, and then records ten. If the calculation date falls between
 * H2404_START_DATE and H2604_START_DATE and a 6327 record is present, the third sequence of rec is
 * set to 21. Four add-on helpers run only when cm_Gaihaku returns false for t1, while the five
 * helpers after that pair are called outside it.
 */
using System;
using System.Runtime.InteropServices;
using SBLBase;
using SailBoatLib;

namespace SBLogic
{
    [ClassInterface(ClassInterfaceType.None)]
    [AutomationProxy(false)]
    public class SBL1923HP_HKS202406 : SBLBase.SBLBaseHP_HKS202406, SBLBase.ISBLogicHP
    {
        #region Fields

        private string[] MyLogic = new string[] {"0-1923"};
        private string[] MyReadPast = new string[] { "1923,日,0,1,1923,0,0,0,1" };
        private short MySBPhase = HokenDefined.SBPHASE_DEFAULT;
        #endregion
        public SBL1923HP_HKS202406()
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
            Int32 t1 = 0;
            Int32 ten = 0;
            Int32 i = 0;


            ten = hoken[rec].MASTER_TEN();
            // t1 keeps the unreduced master point for cm_Gaihaku, unless the adjustment below
            // replaces it with the reduced value.
            t1 = ten;

            SBL_NYUIN_GENGAKU(rec, ref ten,
                              (int)SBLBase.HokenDefined.TRUE,
                              (int)SBLBase.HokenDefined.TRUE,
                              (int)SBLBase.HokenDefined.FALSE,
                              (int)SBLBase.HokenDefined.FALSE);

            // Example: a reduction from 1000 to 900 with the flag at 1 makes t1 900; otherwise t1
            // stays 1000.
            HOKEN_IF(HokenDefined.GS.SBL_NYUIN_GAIHAKU == 1 && t1 != ten);
            SET_NUM(ref t1, ten);
            HOKEN_END_IF();

            // H14特定入院
            cm_H14TokuteiNyuinGensan(rec, ref ten);

            // H14 特定療養費入院時療養費
            cm_H14TokuteiNyuinRyouTouGensan(rec, HO_FLAG(), ref ten, hoken[rec].MASTER_TEN());

            H30_NYUUIN_GENSAN(rec, HO_FLAG(), ref ten, hoken[rec].MASTER_TEN());

            i = SBL_SEARCH_1_BY_LC(rec, 18033, 6, 0, 0, 0, 0, 0, 0, 0, 0, 0);

            HOKEN_IF(HOKEN_EXIST(i));
            // 18033 is recorded at its own master point, not at any share of ten, and before this
            // logic's own SBL_SANTEI_CK.
            SBL_SANTEI(i, rec, 18033, MASTER_TEN(i), 1);
            HOKEN_END_IF();

            SBL_SANTEI_CK(rec, 4, 0, 0, 0, 0, 1, logic, ten);


            // The search runs before the date check and uses 5 in the position where the 18033
            // search uses 6.
            i = SBL_SEARCH_1_BY_LC(rec, 6327, 5, 0, 0, 0, 0, 0, 0, 0, 0, 0);
            // The two HOKEN_IF pairs nest, so their HOKEN_END_IF calls must stay balanced in this
            // order.
            HOKEN_IF(CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), (int)SBLBase.HokenDefined.H2404_START_DATE,
                                               SBLBase.HokenDefined.H2604_START_DATE));
                HOKEN_IF(HOKEN_EXIST(i));
                    SET_HOKEN_SEQ3(rec, 21);
                HOKEN_END_IF();
            HOKEN_END_IF();


            // Only the four helpers up to the next HOKEN_END_IF sit inside this pair; the
            // nutrition, safety, pressure-ulcer and later helpers follow after it.
            HOKEN_IF(cm_Gaihaku(rec, logic, HO_FLAG(), t1) == false);
            cm_SeiShinKaSoChi_Kasan(rec, logic, HO_FLAG());
            cm_RinShouKenshuu_Kasan(rec, logic, HO_FLAG());
            cm_Ritou_Kasan(rec, logic, HO_FLAG());
            cm_HiTeikeiKouSeisinByouYaku_Kasan(rec, logic, HO_FLAG());
            HOKEN_END_IF();

            //入院栄養管理
            cm_EiyouKanriJisshi_kasan(rec, logic, HO_FLAG());

            // 医療安全対策加算
            cm_IryouAnzzenTaisakuJisshi_kasan(rec, logic, HO_FLAG());

            // 褥瘡対策加算
            cm_JyokusouKanjaKanri_kasan(rec, logic, HO_FLAG());

            cm_SeishinkaChiikiIkouJisshi_Kasan(rec, logic, HO_FLAG());

            // 二類感染症患者療養環境特別加算
            cm_NiruiKansenshouKanjaRyouyou_Kasan_new(rec, logic, HO_FLAG());

        }
    }
}
