/*
 * Computes the daily drug fee for an inpatient record under logic 0-4721. The day count from
 * COUNT_NYUIN_KIKAN_NISUU selects a tier, and the tier's points pass through a chain of inpatient
 * reductions before being booked once per day. The method then sets a sequence value within one
 * calculation-date range and may redirect to logic 4722. It finishes with a row of add-ons, some
 * of them grouped under the condition that the stay is not an overnight leave. HOKEN_IF,
 * HOKEN_ELSE and HOKEN_END_IF are plain method calls, so every C# statement between them runs, and
 * their nesting has to stay balanced.
 */
using System;
using SBLBase;
using SailBoatLib;
using System.Collections.Concurrent;

namespace SBLogic
{
	//'-------------------------------------------------------------------------------
	//'処理概要　：２．１－入６
	//'           １．入院中の初めて内服薬が処方された時（14日まで）（内服がない場合には外用で算定）
	//'           ２．入院中初めて外用薬が処方された時（14日まで）
	//'           と
	//'           初めて内服薬が処方された時から起算して14｢１５｣日を超えた時   点数マスター（入院）
	//'			15日超 --> ４．２．－入５
	//'			30日超 --> ４．２．－入６
    //'           60日超 --> ４．２．－入７
    //'           90日超 --> ４．２．－入８
    //'2024/06/28 20240401版 2024/6/10リリース10 SBLogic_HKS202404から持ち込み
    //'-------------------------------------------------------------------------------

    /// <summary>
    /// SBLogic for HP0202404 (ID:4721 薬剤料（病院）)
    /// Revised:2024/06/28
    /// ・2024/06/28 新規作成
    /// </summary>
	[System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)]
	[System.Runtime.InteropServices.AutomationProxy(false)]
    public class SBL4721HP_HKS202406 : SBLBaseHP_HKS202406, ISBLogicHP
    {

        private string[] MyLogic = { "0-4721" };
        /// <summary>
        /// Past-read spec that ReadPast returns unchanged.
        /// </summary>
        private string[] MyReadPast = { "4721,入,0,1,4721,0,0,0,1" };

        private short MySBPhase = HokenDefined.SBPHASE_DEFAULT;

        public SBL4721HP_HKS202406()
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
        public override void Init(Object[] oVT)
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
        public override void CalcHP(int AlgoHandle, int AlgoRec, int Algologic, int Algo_Hoken_if_buf)
        {
            base.CalcHP(AlgoHandle, AlgoRec, Algologic, Algo_Hoken_if_buf);
        }

        protected override void CalcHP_Core()
        {
            int iTen1 = 0;
            int iTen = 0;
            int iNaiyo = 0;
            int iGaiyo = 0;
            int iChouzai = 0;


            iTen = MASTER_TEN(rec);

            // Of the three counts returned here, only iChouzai is read below.
            COUNT_NYUIN_KIKAN_NISUU(out iNaiyo, out iGaiyo, out iChouzai);
            int iDaysNum = 0;

            // Example: 45 days gives tier 2 and its points, while 91 days or more gives no tier,
            // so the points become 0.
            if (iChouzai <= 30)
            {
                iDaysNum = 1;
            }
            else if (iChouzai <= 60)
            {
                iDaysNum = 2;
            }
            else if (iChouzai <= 90)
            {
                iDaysNum = 3;
            }

            if (iDaysNum > 0)
            {
                iTen = (int)GETTEN_LOC(rec, iDaysNum);
                SETDENCD_LOC2(rec, iDaysNum);
            }
            else
            {
                iTen = 0;
            }
            // iTen1 keeps the value from before the reductions, and later steps receive it for
            // comparison. When SBL_NYUIN_GAIHAKU is 1 and SBL_NYUIN_GENGAKU changed iTen, SET_NUM
            // gets iTen1 by reference together with the reduced value.
            iTen1 = iTen;
            SBL_NYUIN_GENGAKU(rec, ref iTen, HokenDefined.TRUE, HokenDefined.TRUE, HokenDefined.FALSE, HokenDefined.FALSE);
            HOKEN_IF(HokenDefined.GS.SBL_NYUIN_GAIHAKU == 1 && (iTen1 != iTen));
            SET_NUM(ref iTen1, iTen);
            HOKEN_END_IF();
            // These reductions run in this order and each takes iTen by reference, so each one
            // works on the result of the previous one.
            cm_H14TokuteiNyuinGensan(rec, ref iTen);
            cm_H14TokuteiNyuinRyouTouGensan(rec, HO_FLAG(), ref iTen, iTen1);
            H30_NYUUIN_GENSAN(rec, this.HO_FLAG(), ref iTen, iTen1);

            // The logic array passed here ends with a 0 entry.
            SANTEI_CK(HokenDefined.R_1DAY, 1, new UInt32[] { logic, 0 }, iTen);

            int iNyuinSonotaRec = 0;
            int iDenpyoSikibetsuKyuuhu = 0;
            iNyuinSonotaRec = SBL_SEARCH_1_BY_LC(rec, 6327, 5);
            // Three HOKEN_IF calls open here and are closed by the three HOKEN_END_IF calls below.
            // Within the H2404 to H2604 calculation range, and when a logic 6327 record exists,
            // seq3 becomes 21 for 30 days or fewer and 22 above that.
            HOKEN_IF(CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), HokenDefined.H2404_START_DATE, HokenDefined.H2604_START_DATE));
            //入院・その他標準傷病名の院内処方に一つでも陽性があったら
            HOKEN_IF(HOKEN_EXIST(iNyuinSonotaRec));
            //30日以内の入院〈包括〉
            HOKEN_IF(iChouzai <= 30);
            SET_HOKEN_SEQ3(rec, 21);
            HOKEN_ELSE();
            //30日を超える入院〈包括〉
            SET_HOKEN_SEQ3(rec, 22);
            HOKEN_END_IF();
            HOKEN_END_IF();
            HOKEN_END_IF();

            //病院薬剤_特定入院指導管理料＿栄養サポートチーム＿看護・在宅＿未陽性が見せかけ点数がある
            HOKEN_IF(HOKEN_EXIST(SBL_SEARCH_1_BY_LC_ARRAY(rec, new UInt32[] { 1308, 1309, 4656, 0 }, 5)));
            //H30年度改定対応で点数がない時
            if (HO_FLAG() && (CK_HOKEN_REC_STATUS(rec) & HokenDefined.HO_MUKOU) == 0)
            {
                //病院薬剤_特定入院指導管理料＿栄養サポートチーム＿看護・在宅（時限管理見せかけ）
                RedirectLogicHP(PHALGO_STRUCT(), rec, rec, 4722);
                //加算レが存在していたら
                iDenpyoSikibetsuKyuuhu = SBL_SEARCH_1_BY_CODE_AND_LC(rec, HokenDefined.CM_KASAN, -1, -1, 4070, 6);
                // The redirect to logic 4722 runs only when HO_FLAG is true and the record is not
                // already HO_MUKOU. A matching add-on record with logic 4070 is then set to
                // HO_MUKOU under that logic.
                if (HOKEN_EXIST(iDenpyoSikibetsuKyuuhu))
                {
                    //加算レの時限見せかけは未陽性を設定　※加算は別で計算することがあるので外用・注のどちらかが計上しない場合に内容情報で出力のみ行う
                    SBL_JYOUTAI_KETUSTEI(iDenpyoSikibetsuKyuuhu, 4070, HokenDefined.HO_MUKOU);
                }
            }
            HOKEN_END_IF();

            // The five add-ons up to the matching HOKEN_END_IF are grouped under the condition
            // that cm_Gaihaku returns false for this record.
            HOKEN_IF(!cm_Gaihaku(rec, logic, HO_FLAG(), iTen1));	//外泊でないこと
            //H30年度改定対応で点数なしの場合はカルテ情報が出ないようにする
            cm_SeiShinKaSoChi_Kasan(rec, logic, HO_FLAG());
            cm_SeiShinKaOukyu_Kasan(rec, logic, HO_FLAG());
            cm_RinShouKenshuu_Kasan(rec, logic, HO_FLAG());
            cm_Ritou_Kasan(rec, logic, HO_FLAG());
            cm_HiTeikeiKouSeisinByouYaku_Kasan(rec, logic, HO_FLAG());
            HOKEN_END_IF();

            //追加部分
            cm_EiyouKanriJisshi_kasan(rec, logic, HO_FLAG());
            // The add-ons from here on lie outside that overnight-leave group.
            cm_IryouAnzzenTaisakuJisshi_kasan(rec, logic, HO_FLAG());
            cm_JyokusouKanjaKanri_kasan(rec, logic, HO_FLAG());
            cm_JyokusouHiRiskKanjaCare_kasan(rec, logic, HO_FLAG());
            cm_ChouKyuseikiNousocchuu_Kasan(rec, logic, HO_FLAG());
            cm_IshiJimuSagyouHojoTaisei_Kasan(rec, logic, HO_FLAG());
            cm_SeishinkaShintaiGappeishouKanri_Kasan1(rec, logic, HO_FLAG());
            cm_NiruiKansenshouKanjaRyouyou_Kasan_new(rec, logic, HO_FLAG());
        }
    }
}
