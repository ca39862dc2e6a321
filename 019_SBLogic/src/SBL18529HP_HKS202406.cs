/*
 * Works out the points recorded for rec under this logic by passing the master point through a
 * chain of reduction helpers, each of which updates ten by reference. t1 holds the point from
 * before any reduction, unless SBL_NYUIN_GAIHAKU is 1 and the first reduction changed ten; t1 is
 * the value cm_Gaihaku receives. If a 16450 record is found, 5 percent comes off ten and that
 * record is itself recorded with 0 points. When cm_Gaihaku returns false, six add-on helpers run
 * against the current logic.
 */
using System;
using SBLBase;
using SailBoatLib;

namespace SBLogic
{
    public class SBL18529HP_HKS202406 : SBLBase.SBLBaseHP_HKS202406, SBLBase.ISBLogicHP
    {
        #region Fields

        private string[] MyLogic = new string[] {"0-18529"};
        private string[] MyReadPast = new string[]{ };
        private short MySBPhase = HokenDefined.SBPHASE_DEFAULT;
        #endregion
        public SBL18529HP_HKS202406()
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

        public override long STARTDATE()
        {
            return base.STARTDATE();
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
            t1 = ten;

            SBL_NYUIN_GENGAKU(rec, ref ten, HokenDefined.TRUE, HokenDefined.TRUE, HokenDefined.FALSE, HokenDefined.FALSE);

            // Example: a master point of 1000 reduced to 900 makes t1 900 when the flag is 1; when
            // the flag is 0, t1 stays 1000.
            HOKEN_IF(HokenDefined.GS.SBL_NYUIN_GAIHAKU == 1 && t1 != ten);
                SET_NUM(ref t1, ten);
            HOKEN_END_IF();

            // H14特定入院
            cm_H14TokuteiNyuinGensan(rec, ref ten);

            // H14 特定療養費入院時療養費
            cm_H14TokuteiNyuinRyouTouGensan(rec, HO_FLAG(), ref ten, hoken[rec].MASTER_TEN());

            // Both this reducer and the one before it receive the unreduced master point as a
            // separate argument, alongside the running ten.
            H30_NYUUIN_GENSAN(rec, HO_FLAG(), ref ten, hoken[rec].MASTER_TEN());

            i = SBL_SEARCH_1_BY_LC(rec, 16450, 6, 0, 0, 0, 0,
                SBLBase.HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0);
            if (HOKEN_EXIST(i))
            {
                // ten * 0.05 is a double. With ten at 1000, R4SHA5NYU gets 50, and SUB removes its
                // result from ten before SBL_SANTEI_CK records ten.
                SUB(ref ten, R4SHA5NYU(ten * 0.05));
                SBL_SANTEI(i, rec, 16450, 0 , 1);
            }
            SBL_SANTEI_CK(rec, 4, 0, 0, 0, 0, 1, logic, ten);


            // t1, not the reduced ten, decides whether the add-on helpers between this call and
            // HOKEN_END_IF run.
            HOKEN_IF(cm_Gaihaku(rec, logic, HO_FLAG(), t1) == false);

                    cm_RinShouKenshuu_Kasan(rec, logic, HO_FLAG());

                    cm_Ritou_Kasan(rec, logic, HO_FLAG());

                    // 医療安全対策加算
                    cm_IryouAnzzenTaisakuJisshi_kasan(rec, logic, HO_FLAG());

                    // 褥瘡ハイリスク患者ケア加算
                    cm_JyokusouHiRiskKanjaCare_kasan(rec, logic, HO_FLAG());

                    cm_ChouKyuseikiNousocchuu_Kasan(rec, logic, HO_FLAG());

                    cm_IshiJimuSagyouHojoTaisei_Kasan(rec, logic, HO_FLAG());

            HOKEN_END_IF();
        }
    }
}
