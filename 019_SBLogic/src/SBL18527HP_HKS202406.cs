/*
 * Scores one logic code (parsed from "0-18527") with no past reads and the default phase, handing
 * Init, the date range and CalcHP to the base class, so the real work happens in CalcHP_Core. That
 * method starts from the record's master points and runs them through several reduction helpers
 * that update one variable by reference. It then counts over a list of codes that includes this
 * logic. If that count is above 7, the logic is marked HO_MUKOU and the method stops; otherwise it
 * runs SBL_SANTEI_CK and, inside a HOKEN_IF block on cm_Gaihaku, a series of addition helpers.
 */
using System;
using System.Windows.Forms;
using SAILDLL;
using SBCls;
using SBLBase;

namespace SBLogic
{
    /***************************************************

        入院期間 	18527	入院期間
          
    ***************************************************/

    public class SBL18527HP_HKS202406 : SBLBaseHP_HKS202406, ISBLogicHP
    {
        /// <summary>
        /// GetLogicsHP turns this single entry into the codes this class answers for, using
        /// ParseMyLogic.
        /// </summary>
        private string[] MyLogic = { "0-18527" };
        /// <summary>
        /// Empty, so ReadPast returns a zero-length array.
        /// </summary>
        private string[] MyReadPast = { };
        private short MySBPhase = HokenDefined.SBPHASE_DEFAULT;
        #region ISBLogicHP メンバ

        public SBL18527HP_HKS202406()
        {
        }
        public override UInt32[] GetLogicsHP()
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
        //THIS FUNCTION IS CALLED AT EACH TIME UNIT
        public override void CalcHP(int AlgoHandle, int AlgoRec, int Algologic, int Algo_Hoken_if_buf)
        {
            base.CalcHP(AlgoHandle, AlgoRec, Algologic, Algo_Hoken_if_buf);
        }
        //実際の計算ロジック
        protected override void CalcHP_Core()
        {
            int iCnt = 0;
            int flg_nyuingaihaku, Nyuingaihaku;
            float COUNT_X = 0;

            Nyuingaihaku = hoken[rec].MASTER_TEN();
            flg_nyuingaihaku = Nyuingaihaku;

            SBL_NYUIN_GENGAKU(rec, ref Nyuingaihaku,
                HokenDefined.TRUE, HokenDefined.TRUE, HokenDefined.FALSE, HokenDefined.FALSE);
            HOKEN_IF(HokenDefined.GS.SBL_NYUIN_GAIHAKU == 1 && flg_nyuingaihaku != Nyuingaihaku);
            SET_NUM(ref flg_nyuingaihaku, Nyuingaihaku);

            HOKEN_END_IF();
            // These three helpers each update Nyuingaihaku by ref, so each one works on the value
            // the previous one left; the last two also get the unreduced MASTER_TEN.
            cm_H14TokuteiNyuinGensan(rec, ref Nyuingaihaku);
            cm_H14TokuteiNyuinRyouTouGensan(rec, HO_FLAG(), ref Nyuingaihaku, hoken[rec].MASTER_TEN());
            H30_NYUUIN_GENSAN(rec, HO_FLAG(), ref Nyuingaihaku, hoken[rec].MASTER_TEN());

            // The code list ends with this logic and a trailing 0, and iCnt receives the resulting
            // count.
            COUNT_SUM_LC(HokenDefined.R_NYUINBI,
                         new UInt32[] { HokenDefined.HOKEN_202406.NYUINKANRIRYO_KIDAITEN,
                                        HokenDefined.HOKEN_202406.NYUINKANRIRYO_FUKUGOU_KIDAITEN,
                                        HokenDefined.HOKEN_202406.NYUINKANRIRYO_KEIHIKAIGO_KIDAITEN,
                                        HokenDefined.HOKEN_202406.NYUINKANRIRYO_CHIIKI_KIDAITEN, 
                                        HokenDefined.HOKEN_202406.NYUINKANRIRYO_CHIIKIKAIGO_KIDAITEN, 
                                        HokenDefined.HOKEN_202406.NYUINKANRIRYO_Z_KIDAITEN,
                                        HokenDefined.HOKEN_202406.NYUINKANRIRYO_FUKUGOUZ_KIDAITEN, 
                                        HokenDefined.HOKEN_202406.A631_SBL_NYUIN_KANRI, 
                                        HokenDefined.HOKEN_202406.A631_SBL_NYUIN_KANRI_FUKUGOU, 
                                        this.logic,
                                        0
                         },
                         HokenDefined.INC_ONE, out iCnt, out COUNT_X);  //入院基本料等加算

            // For example, a count of 8 marks the logic HO_MUKOU and skips everything below, while
            // a count of 7 carries on.
            if(iCnt > 7)
            {
                 
                SBL_JYOUTAI_KETUSTEI(rec, logic, HokenDefined.HO_MUKOU);
                return;
            }

            // Passes the reduced Nyuingaihaku here, not the master points.
            SBL_SANTEI_CK(rec, 4, 0, 0, 0, 0, 1, logic, Nyuingaihaku);
            
            // The addition calls down to HOKEN_END_IF form the body of the negated cm_Gaihaku
            // condition.
            HOKEN_IF(!cm_Gaihaku(rec, logic, HO_FLAG(), flg_nyuingaihaku));
                cm_RinShouKenshuu_Kasan(rec, logic, HO_FLAG());  
                cm_Ritou_Kasan(rec, logic, HO_FLAG()); 
                cm_IryouAnzzenTaisakuJisshi_kasan(rec, logic, HO_FLAG()); 
                cm_JyokusouKanjaKanri_kasan(rec, logic, HO_FLAG()); 
                cm_JyokusouHiRiskKanjaCare_kasan(rec, logic, HO_FLAG());
                cm_ChouKyuseikiNousocchuu_Kasan(rec, logic, HO_FLAG()); 
                cm_IshiJimuSagyouHojoTaisei_Kasan(rec, logic, HO_FLAG());
            HOKEN_END_IF();

        }
        #endregion
    }
}
