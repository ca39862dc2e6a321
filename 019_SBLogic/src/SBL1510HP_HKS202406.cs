/*
 * Decides which CM_KASAN entries item 1510 registers for the current record, choosing point values
 * and result codes from the calculation date, the hoken[rec].IS_GAIRAI() result and which related
 * items already exist. rec, logic and hoken come from the base class; GetLogicsHP and ReadPast
 * hand it the item code and the past-read list, and CalcHP forwards unchanged to the base.
 * CalcHP_Core writes its branching as HOKEN_IF, HOKEN_ELSE_IF, HOKEN_ELSE and HOKEN_END_IF calls,
 * so nesting exists only through call order and every opener needs its closer in sequence. Plain
 * C# statements between those calls still run on every branch, so direct writes are wrapped in if
 * (HO_FLAG()).
 */
using SailBoatLib;
using SBLBase;

namespace SBLogic
{
    public class SBL1510HP_HKS202406 : SBLBaseHP_HKS202406, ISBLogicHP
    {
        #region 定数宣言
        const int CM_GAIRAI_KOUHATSU_TAISEI3 = 355;
        #endregion
        #region 項目コード
        /// <summary>
        /// Turned into the uint item list by ParseMyLogic in GetLogicsHP.
        /// </summary>
        string[] MyLogic = { "0-1510" };
        /// <summary>
        /// Returned verbatim by ReadPast. Item codes 1948, 1058 and 1814 from these entries are
        /// searched again in CalcHP_Core, so the entries and those searches should stay in step.
        /// </summary>
        string[] MyReadPast = { 
            "1510,月,0,1,1510,0,0,0,1",
            "1510,月,0,1,1948,0,0,0,1",
            "1510,月,0,1,1058,0,0,0,1",
            "1510,月,0,1,1814,0,0,0,1",
            "1510,月,0,1,4136,0,0,0,1",
            "1510,月,0,1,4070,0,0,0,1" };
        #endregion
        #region 制御記述コード
        /// <summary>
        /// Set once in the constructor and only read by SBPhase.
        /// </summary>
        short MySBPhase;
        #endregion

        #region コンストラクタ
        public SBL1510HP_HKS202406()
        {
            MySBPhase = HokenDefined.SBPHASE_DEFAULT;
        }
        #endregion

        #region ISBLogicHP 実装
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

        public override void CalcHP(
             int AlgoHandle, 	            // Algo構造体へのポインタ
             int AlgoRec, 		            // 該当レコード番号
             int Algologic, 	            // 該当項目コード
             int Algo_Hoken_if_buf	        // 保険情報処理用の構造体へのポインタ
        )
        {
            // Passes all four handles on unchanged; this class adds no work of its own here.
            base.CalcHP(AlgoHandle, AlgoRec, Algologic, Algo_Hoken_if_buf);
        }

        protected override void CalcHP_Core()
        {
            int find_rec1 = 0;
            int find_rec_1 = 0;
            int kasan_rec1 = 0;
            int find_rec4 = 0;
            int find_rec_2 = 0;
            int find_rec5 = 0;
            int find_rec6 = 0;
            int find_rec7 = 0;
            int find_rec8 = 0;
            int find_rec9 = 0;
            int find_rec10 = 0;
            int sansu1 = 0;
            float iryou_bsf_ten = 0;
            int iryou_bsf_rec = 0;
            int jonyu = 0;
            int ronriKekka = 0;
            int bflg = 0;
            bool Daikin = false;
            bool bKouseishin = false;
            bool bBreakNG = false;
            int result = 0;
            int count = 0;
            int wDenpyou = 0;
            bool wKashouCd = false;
            int nMasterTen = 0;
            /*
            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            '***   1510:特定疾患治療管理料　　　　　　　　　　　　　　　　　　　***
            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            */
            SET_NUM(ref ronriKekka, (HO_FLAG() ? HokenDefined.SBLF.MI_SBL_GET_RONRI_KEKKA(PHALGO_STRUCT(), rec, logic) : 0));

            bflg = HokenDefined.GS.SBL_CYOUZAIKIHON_KANRI_HOKEN_CHECK == 1 && CheckHokenChigai(rec) != 0 ? 1 : 0;


            // Kept for two later gates: the age-based entry at 182 and the three-tier block at 243
            // both need this 14046 record to be absent.
            find_rec_2 = SBL_SEARCH_1_BY_LC(rec, 14046, 5, 0, 0, 0, 0, 0, 0, 0, 0, 0);

            HOKEN_IF(hoken[rec].IS_GAIRAI());
            HOKEN_IF(CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), HokenDefined.H9_START_DATE, HokenDefined.KEISAN_END_DATE));
            jonyu = HokenDefined.R_1RAIIN;
            COUNT_SUM_LC_YAKUZAI(jonyu, new uint[] { 134, 0x0 }, new uint[] { 5806, 990, 0x0 }, 32, out sansu1, out iryou_bsf_ten, HokenDefined.SANZAI_KONGOU, new uint[] { 2, 4, 5, 0x0 }, new uint[] { 5809, 0x0 }, new uint[] { 5836, 5837, 0x0 }, 20.5, out count, new uint[] { (uint)HokenDefined.NAIYAKU, 0x0 }, (uint[])null);
            HOKEN_IF(CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), HokenDefined.H12_START_DATE, HokenDefined.KEISAN_END_DATE));
            SET_NUM(ref wDenpyou, 7);
            HOKEN_ELSE();
            SET_NUM(ref wDenpyou, 8);
            HOKEN_END_IF();
            find_rec4 = SBL_SEARCH_1_BY_LC(rec, 16708, 5, 0, 0, 0, 0, 0, 0, 0, 0, 0);
            HOKEN_IF(HOKEN_NOT_EXIST(find_rec4));
            SET_NUM(ref find_rec4, SBL_SEARCH_1_BY_CODE(rec, HokenDefined.SAISHINMIN, HokenDefined.NCODE_CHIIKIHOUKATU_SHINRYOU_KASAN, -1, 5, 0, 0, 0, 0, 0, 0, 0, 0, 0));
            HOKEN_END_IF();
            find_rec_1 = SBL_SEARCH_1_BY_LC_SAME_DOCTOR(rec, 19128, 5, 0, 0, 0, 0, 0, 0, 0, 0, 0);


            HOKEN_IF((int)count >= wDenpyou && (CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), 0, HokenDefined.H2604_START_DATE) || HOKEN_NOT_EXIST(find_rec4)));
            SET_NUM(ref nMasterTen, (GETTEN_CODE(HokenDefined.CM_KASAN, HokenDefined.CM_SHOHOU, 4, HokenDefined.TEN_SHOHOU2())));
            SET_NUM(ref wKashouCd, true);
            HOKEN_ELSE_IF(HOKEN_EXIST(find_rec_1));
            SET_NUM(ref nMasterTen, (GETTEN_CODE(HokenDefined.CM_KASAN, HokenDefined.CM_SHOHOU, 8, HokenDefined.TEN_SHOHOU2())));
            SET_NUM(ref wKashouCd, true);
            SET_NUM(ref Daikin, true);
            HOKEN_ELSE();
            SET_NUM(ref nMasterTen, (GETTEN_CODE(HokenDefined.CM_KASAN, HokenDefined.CM_SHOHOU, 5, HokenDefined.TEN_SHOHOU())));
            HOKEN_END_IF();
            HOKEN_ELSE();
            SET_NUM(ref nMasterTen, (GETTEN_CODE(HokenDefined.CM_KASAN, HokenDefined.CM_SHOHOU, 1, HokenDefined.TEN_SHOHOU())));
            HOKEN_END_IF();
            HOKEN_IF(CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), HokenDefined.H2610_START_DATE, HokenDefined.KEISAN_END_DATE));
            HOKEN_IF(KouseishinyakuTazaiTouyo(rec, SearchPeriod.YEAR_ONLY, logic, KouseishinOption.ALL));
            SET_NUM(ref nMasterTen, (GETTEN_CODE(HokenDefined.CM_KASAN, HokenDefined.CM_SHOHOU, 6, 20)));
            SET_NUM(ref bKouseishin, true);
            HOKEN_END_IF();
            HOKEN_ELSE_IF(CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), HokenDefined.H2604_START_DATE, HokenDefined.H2610_START_DATE));
            HOKEN_END_IF();
            HOKEN_IF(CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), HokenDefined.H2704_START_DATE, HokenDefined.KEISAN_END_DATE));
            find_rec4 = SBL_SEARCH_1_BY_LC_ARRAY(rec, new[] { 134u, 135u, 137u, 139u, 140u, 144u, 145u, 0x0u }, 6, 0, 0, 0, 0, 0, 0, 0, 0, 0);
            // This scales nMasterTen only when item 6349 exists, one of the listed items exists,
            // and that item's TOUYAKU_DAYS is 30 or more. For example, 100 becomes 40.0 before
            // R4SHA5NYU converts it back to an int.
            HOKEN_IF(HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 6349, 6, 0, 0, 0, 0, 0, 0, 0, 0, 0)) && HOKEN_EXIST(find_rec4) && !(TOUYAKU_DAYS(find_rec4) < 30));
            SET_NUM(ref nMasterTen, R4SHA5NYU(nMasterTen * 0.4));
            HOKEN_END_IF();
            HOKEN_END_IF();
            // From H2604_START_DATE, an outpatient record for which UGAI_ONLY is true gets
            // nMasterTen 0. This runs after the scaling, so it overrides it.
            HOKEN_IF(CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), HokenDefined.H2604_START_DATE, HokenDefined.KEISAN_END_DATE));
            HOKEN_IF(IS_GAIRAI(rec) && UGAI_ONLY(rec));
            SET_NUM(ref nMasterTen, 0);
            HOKEN_END_IF();
            HOKEN_END_IF();
            find_rec1 = SBL_SEARCH_1_BY_CODE(rec, HokenDefined.CM_KASAN, HokenDefined.CM_SHOHOU, -1, 5, 0, 0, 0, 0, HokenDefined.R_SAME_SHINRYOUKA, 0, 0, 0, 0);
            find_rec_1 = SBL_SEARCH_1_BY_LC(rec, 4112, 5, 0, 0, 0, 0, HokenDefined.R_SAME_SHINRYOUKA | HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0);

            bBreakNG = false;
            // Entry needs two conditions. First, ronriKekka lacks the HO_HYOUKA bit, or
            // MI_SBL_IS_VALID is false, or item 4112 exists. Second, find_rec1 is absent, or has
            // the same doctor, or its id_sum is 0 or less.
            HOKEN_IF((((uint)ronriKekka & HokenDefined.HO_HYOUKA) == 0 || !HokenDefined.SBLF.MI_SBL_IS_VALID(PHALGO_STRUCT(), rec) || HOKEN_EXIST(find_rec_1)) && (!HOKEN_EXIST(find_rec1) || hoken[rec].doctor == hoken[find_rec1].doctor || !(hoken[find_rec1].id_sum > 0)));
            KASAN_CK_AND_SETLOC(HokenDefined.R_1RAIIN | HokenDefined.R_SAME_DOCTOR | HokenDefined.R_SAME_SHINRYOUKA, 1, HokenDefined.CM_KASAN, HokenDefined.CM_SHOHOU, (long)(nMasterTen), ref find_rec1);
            SET_NUM(ref bBreakNG, true);
            if (HO_FLAG())
            {
                // rec is reloaded from REC() after each KASAN_CK call in this method, so later
                // searches start from the record REC() reports.
                rec = REC();
            }
            HOKEN_END_IF();
            kasan_rec1 = find_rec1;
            HOKEN_IF(bBreakNG);
            // The result code follows the variant chosen above. It is 6 for the bKouseishin case,
            // 8 when Daikin is set, and 4 for the other wKashouCd case. All other cases, including
            // the pre-H9 variant 1, get 5.
            HOKEN_IF(bKouseishin);
            SET_HOKEN_SEQ3_GETDENCD(find_rec1, 6);
            HOKEN_ELSE_IF(CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), HokenDefined.H9_START_DATE, HokenDefined.KEISAN_END_DATE) && wKashouCd);
            HOKEN_IF(Daikin);
            SET_HOKEN_SEQ3_GETDENCD(find_rec1, 8);
            HOKEN_ELSE();
            SET_HOKEN_SEQ3_GETDENCD(find_rec1, 4);
            HOKEN_END_IF();
            HOKEN_ELSE();
            SET_HOKEN_SEQ3_GETDENCD(find_rec1, 5);
            HOKEN_END_IF();
            HOKEN_END_IF();

            // find_rec1 is reused for item 14793. The age-based entry below applies only when this
            // item and the 14046 record are both absent.
            find_rec1 = SBL_SEARCH_1_BY_LC(rec, 14793, 4, 0, 0, 0, 0, 0, 0, 0, 0, 0);


            HOKEN_IF(CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), HokenDefined.H8_START_DATE, HokenDefined.KEISAN_END_DATE));
            HOKEN_IF(HOKEN_NOT_EXIST(find_rec_2) && HOKEN_NOT_EXIST(find_rec1));

            // Uses the NENREI() age of the record: under 3 adds the CM_SHOHOU_NYUYOUJI entry.
            HOKEN_IF((hoken[rec].NENREI() < 3));
            KASAN_CK(HokenDefined.R_1RAIIN | HokenDefined.R_SAME_DOCTOR | HokenDefined.R_SAME_SHINRYOUKA | HokenDefined.R_GAIRAI_REC, 1, HokenDefined.CM_KASAN, HokenDefined.CM_SHOHOU_NYUYOUJI,
                          GETTEN_CODE(HokenDefined.CM_KASAN, HokenDefined.CM_SHOHOU_NYUYOUJI, 1, HokenDefined.TEN_SHOHOU_NYUYOUJI()));
            if (HO_FLAG())
            {
                rec = REC();
            }
            HOKEN_END_IF();
            HOKEN_END_IF();
            HOKEN_END_IF();


            find_rec1 = LOCATE_KUSURI(HokenDefined.R_1RAIIN, new uint[] { (uint)HokenDefined.NAIYAKU, (uint)HokenDefined.TONYAKU, (uint)HokenDefined.GAIYAKU, (uint)HokenDefined.CHUSHAYAKU, 0x0 }, HokenDefined.MA_YAKU | HokenDefined.KAKUSEIZAI | HokenDefined.DOKUYAKU | HokenDefined.KOU_SEISHIN, new uint[] { 5851, 0x0 });
            HOKEN_IF(HOKEN_EXIST(find_rec1));
            HOKEN_END_IF();

            HOKEN_IF(CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), HokenDefined.H12_START_DATE, HokenDefined.KEISAN_END_DATE));
            SET_NUM(ref result, 4117);
            HOKEN_ELSE();
            SET_NUM(ref result, 1948);
            HOKEN_END_IF();

            HOKEN_IF(G_CHOUKIKASAN());
            HOKEN_IF(HOKEN_NOT_EXIST(SBL_SEARCH_1_BY_LC(rec, (uint)result, 2, 0, 80, 0, 96, 0, 0, 0, 0, 0)) && HOKEN_NOT_EXIST(SBL_SEARCH_1_BY_LC(rec, 1058, 2, 0, 80, 0, 96, HokenDefined.R_SAME_HOKEN3, 0, 0, 0, 0)) &&
                          HOKEN_NOT_EXIST(SBL_SEARCH_1_BY_LC(rec, 5883, 5, 0, 0, 0, 0, 0, 0, 0, 0, 0)) && HOKEN_NOT_EXIST(SBL_SEARCH_1_BY_LC(rec, 1814, 2, 0, 80, 0, 96, 0, 0, 0, 0, 0)) &&
                          HOKEN_NOT_EXIST(SBL_SEARCH_1_BY_LC(rec, 14793, 5, 0, 0, 0, 0, 0, 0, 0, 0, 0)));
            HOKEN_IF(HOKEN_NOT_EXIST(SBL_SEARCH_1_BY_CODE_AND_LC(rec, HokenDefined.CM_KASAN, HokenDefined.CM_CHOUKI, -1, logic, 2, 0, 80, 0, 208, 0, 0, 0, 0, 0)));
            KASAN_CK(HokenDefined.R_CAL_1M | HokenDefined.R_GAIRAI_REC, 1, HokenDefined.CM_KASAN, HokenDefined.CM_CHOUKI,
                          GETTEN_CODE(HokenDefined.CM_KASAN, HokenDefined.CM_CHOUKI, 1, HokenDefined.TEN_CHOUKI()));
            if (HO_FLAG())
            {
                rec = REC();
            }
            HOKEN_END_IF();
            HOKEN_END_IF();
            HOKEN_END_IF();

            // Looks up the CM_SHOHOU entry registered earlier. If found, its id_14 is set to the
            // variant-1 point value.
            kasan_rec1 = SBL_SEARCH_1_BY_CODE(rec, HokenDefined.CM_KASAN, HokenDefined.CM_SHOHOU, -1, 6, 0, 0, 0, 0, 0, 0, 0, 0, 0);
            HOKEN_IF(HOKEN_EXIST(kasan_rec1));
            if (HO_FLAG())
            {
                hoken[kasan_rec1].id_14 = GETTEN_CODE(HokenDefined.CM_KASAN, HokenDefined.CM_SHOHOU, 1, HokenDefined.TEN_SHOHOU());
                // genten_sareta is set when the variant-1 value exceeds id_sum. For example, id_14
                // 68 against id_sum 42 sets it, while equal values leave it unset.
                if (hoken[kasan_rec1].id_14 > hoken[kasan_rec1].id_sum)
                {
                    hoken[kasan_rec1].status.genten_sareta = 1;
                }
            }
            HOKEN_END_IF();
            find_rec_1 = SBL_SEARCH_1_BY_LC(rec, 4112, 5, 0, 0, 0, 0, HokenDefined.R_SAME_SHINRYOUKA | HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0);
            find_rec5 = SBL_SEARCH_1_BY_LC(rec, 2600, 4, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0);
            find_rec6 = SBL_SEARCH_1_BY_LC(rec, 1875, 5, 0, 0, 0, 0, HokenDefined.R_SAME_SHINRYOUKA | HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0);
            find_rec7 = SBL_SEARCH_1_BY_LC(rec, 14793, 5, 0, 0, 0, 0, HokenDefined.R_SAME_SHINRYOUKA | HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0);
            find_rec8 = SBL_SEARCH_1_BY_LC(rec, 6414, 5, 0, 0, 0, 0, 0, 0, 0, 0, 0);
            find_rec9 = SBL_SEARCH_1_BY_LC(rec, 5900, 5, 0, 0, 0, 0, 0, 0, 0, 0, 0);
            find_rec10 = SBL_SEARCH_1_BY_LC(rec, 6504, 5, 0, 0, 0, 0, 0, 0, 0, 0, 0);
            // find_rec10 keeps its search result only inside the fixed date window passed to
            // CHECK_KEISAN_HANNI. Outside it, all three tiers below take GETTEN_CODE variant 0 and
            // skip SET_HOKEN_SEQ3.
            if (!CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), 20230401, 20240101))
            {
                find_rec10 = HokenDefined.NOT_EXIST;
            }
            // Gate for the three tiers: kasan_rec1 must exist, with no 4112, 1875 or 14046
            // records. Item 2600 must be absent unless 5900 exists, and items 14793 and 6414 must
            // not both exist.
            HOKEN_IF(HOKEN_EXIST(kasan_rec1) && HOKEN_NOT_EXIST(find_rec_1) && (HOKEN_NOT_EXIST(find_rec5) || HOKEN_EXIST(find_rec9)) && HOKEN_NOT_EXIST(find_rec6) &&
                     (!HOKEN_EXIST(find_rec7) || !HOKEN_EXIST(find_rec8)) && HOKEN_NOT_EXIST(find_rec_2));
            // Items 6406, 6407 and 6438 are tested in that order, and only the first one found
            // registers its CM_GAIRAI_KOUHATSU_TAISEI entry.
            HOKEN_IF(HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 6406, 6, 0, 0, 0, 0, 0, 0, 0, 0, 0)));
            HOKEN_IF(HOKEN_EXIST(find_rec10));
            KASAN_CK_AND_SETLOC(HokenDefined.R_1RAIIN | HokenDefined.R_SAME_DOCTOR | HokenDefined.R_SAME_SHINRYOUKA, 1, HokenDefined.CM_KASAN, HokenDefined.CM_GAIRAI_KOUHATSU_TAISEI1, (long)GETTEN_CODE(HokenDefined.CM_KASAN, HokenDefined.CM_GAIRAI_KOUHATSU_TAISEI1, 1, 0), ref find_rec1);
            SET_HOKEN_SEQ3(find_rec1, 1);
            HOKEN_ELSE();
            KASAN_CK_AND_SETLOC(HokenDefined.R_1RAIIN | HokenDefined.R_SAME_DOCTOR | HokenDefined.R_SAME_SHINRYOUKA, 1, HokenDefined.CM_KASAN, HokenDefined.CM_GAIRAI_KOUHATSU_TAISEI1, (long)GETTEN_CODE(HokenDefined.CM_KASAN, HokenDefined.CM_GAIRAI_KOUHATSU_TAISEI1, 0, 0), ref find_rec1);
            HOKEN_END_IF();
            if (HO_FLAG())
            {
                rec = REC();
            }
            HOKEN_ELSE_IF(HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 6407, 6, 0, 0, 0, 0, 0, 0, 0, 0, 0)));
            HOKEN_IF(HOKEN_EXIST(find_rec10));
            KASAN_CK_AND_SETLOC(HokenDefined.R_1RAIIN | HokenDefined.R_SAME_DOCTOR | HokenDefined.R_SAME_SHINRYOUKA, 1, HokenDefined.CM_KASAN, HokenDefined.CM_GAIRAI_KOUHATSU_TAISEI2, (long)GETTEN_CODE(HokenDefined.CM_KASAN, HokenDefined.CM_GAIRAI_KOUHATSU_TAISEI2, 1, 0), ref find_rec1);
            SET_HOKEN_SEQ3(find_rec1, 1);
            HOKEN_ELSE();
            KASAN_CK_AND_SETLOC(HokenDefined.R_1RAIIN | HokenDefined.R_SAME_DOCTOR | HokenDefined.R_SAME_SHINRYOUKA, 1, HokenDefined.CM_KASAN, HokenDefined.CM_GAIRAI_KOUHATSU_TAISEI2, (long)GETTEN_CODE(HokenDefined.CM_KASAN, HokenDefined.CM_GAIRAI_KOUHATSU_TAISEI2, 0, 0), ref find_rec1);
            HOKEN_END_IF();
            if (HO_FLAG())
            {
                rec = REC();
            }
            HOKEN_ELSE_IF(HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 6438, 6, 0, 0, 0, 0, 0, 0, 0, 0, 0)));
            HOKEN_IF(HOKEN_EXIST(find_rec10));
            KASAN_CK_AND_SETLOC(HokenDefined.R_1RAIIN | HokenDefined.R_SAME_DOCTOR | HokenDefined.R_SAME_SHINRYOUKA, 1, HokenDefined.CM_KASAN, CM_GAIRAI_KOUHATSU_TAISEI3, (long)GETTEN_CODE(HokenDefined.CM_KASAN, CM_GAIRAI_KOUHATSU_TAISEI3, 1, 0), ref find_rec1);
            SET_HOKEN_SEQ3(find_rec1, 1);
            HOKEN_ELSE();
            KASAN_CK_AND_SETLOC(HokenDefined.R_1RAIIN | HokenDefined.R_SAME_DOCTOR | HokenDefined.R_SAME_SHINRYOUKA, 1, HokenDefined.CM_KASAN, CM_GAIRAI_KOUHATSU_TAISEI3, (long)GETTEN_CODE(HokenDefined.CM_KASAN, CM_GAIRAI_KOUHATSU_TAISEI3, 0, 0), ref find_rec1);
            HOKEN_END_IF();
            if (HO_FLAG())
            {
                rec = REC();
            }
            HOKEN_END_IF();
            HOKEN_END_IF();
            HOKEN_ELSE();
            // Branch taken when IS_GAIRAI() is false. It registers the CM_CHOUKI entry per
            // calendar month for R_NYUIN_REC when the listed items are absent.
            HOKEN_IF(G_CHOUKIKASAN());
            HOKEN_IF(HOKEN_NOT_EXIST(SBL_SEARCH_1_BY_LC(rec, 1948, 2, 0, 80, 0, 96, bflg != 0 ? HokenDefined.R_SAME_HOKEN3 : 0, 0, 0, 0, 0)) && HOKEN_NOT_EXIST(SBL_SEARCH_1_BY_LC(rec, 5883, 5, 0, 0, 0, 0, 0, 0, 0, 0, 0)) &&
                          HOKEN_NOT_EXIST(SBL_SEARCH_1_BY_LC(rec, 1058, 2, 0, 80, 0, 96, HokenDefined.R_SAME_HOKEN3, 0, 0, 0, 0)));
            HOKEN_IF(HOKEN_NOT_EXIST(SBL_SEARCH_1_BY_CODE_AND_LC(rec, HokenDefined.CM_KASAN, HokenDefined.CM_CHOUKI, -1, logic, 2, 0, 80, 0, 208, 0, 0, 0, 0, 0)));
            iryou_bsf_rec = (int)(HokenDefined.BYOUIN_OR_SHINRYOU == HokenDefined.HALGO_BYOUIN ? GETTEN_CODE(HokenDefined.CM_KASAN, HokenDefined.CM_CHOUKI, 2, HokenDefined.TEN_CHOUKI_N()) : GETTEN_CODE(HokenDefined.CM_KASAN, HokenDefined.CM_CHOUKI, 1, HokenDefined.TEN_CHOUKI()));
            HOKEN_IF(CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), HokenDefined.H1604_START_DATE, HokenDefined.KEISAN_END_DATE));
            SET_NUM(ref iryou_bsf_rec, GETTEN_CODE(HokenDefined.CM_KASAN, HokenDefined.CM_CHOUKI, 2, HokenDefined.TEN_CHOUKI_N()));
            HOKEN_END_IF();
            KASAN_CK_AND_SETLOC(HokenDefined.R_CAL_1M | HokenDefined.R_NYUIN_REC, 1, HokenDefined.CM_KASAN, HokenDefined.CM_CHOUKI, (long)iryou_bsf_rec, ref find_rec1);
            if (HO_FLAG())
            {
                rec = REC();
            }
            // Result code 2 is written only when an entry was located and the variant-2 value was
            // used. The comparison is by point value, so equal values from both variants would
            // also match.
            HOKEN_IF(HOKEN_EXIST(find_rec1) && iryou_bsf_rec == GETTEN_CODE(HokenDefined.CM_KASAN, HokenDefined.CM_CHOUKI, 2, HokenDefined.TEN_CHOUKI_N()));


            SETDENCD_LOC(find_rec1, 2);




            HOKEN_END_IF();
            HOKEN_END_IF();
            HOKEN_END_IF();
            // Passes when KIJUN_CHOUKI() is non-zero, or for HALGO_BYOUIN without item 6001, or on
            // any date from H1604_START_DATE on.
            HOKEN_IF(KIJUN_CHOUKI() != 0 ||
                     (HokenDefined.BYOUIN_OR_SHINRYOU == HokenDefined.HALGO_BYOUIN && HOKEN_NOT_EXIST(SBL_SEARCH_1_BY_LC(rec, 6001, 6, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0))) ||
                     CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), HokenDefined.H1604_START_DATE, HokenDefined.KEISAN_END_DATE));

            find_rec1 = SBL_SEARCH_1_BY_LC(rec, 5236, 6, 0, 0, 0, 0, 0, 0, 0, 0, 0);
            // SBL_SANTEI runs for item 5236 only when a CM_CHOUKI entry linked to logic 1510 also
            // exists. It passes the MASTER_TEN() of the 5236 record itself as the point value.
            HOKEN_IF(HOKEN_EXIST(find_rec1) && HOKEN_EXIST(SBL_SEARCH_1_BY_CODE_AND_LC(rec, HokenDefined.CM_KASAN, HokenDefined.CM_CHOUKI, -1, 1510, 6, 0, 0, 0, 0, 0, 0, 0, 0, 0)));


            SBL_SANTEI(find_rec1, rec, 5236, hoken[find_rec1].MASTER_TEN(), 1);
            HOKEN_END_IF();
            HOKEN_END_IF();
            HOKEN_END_IF();
            HOKEN_END_IF();
        }
        #endregion
    }
}
