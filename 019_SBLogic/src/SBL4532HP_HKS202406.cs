/*
 * Computes the basic charge for nine logic codes, 4532 to 4540, then runs the add-on calculations.
 * CalcHP_Core starts from the master points and applies reductions, plus a multiplier for
 * labor-accident cases. It then adds one stay-period addition, chosen by days in hospital and by
 * whether the logic is 4539/4540, and may add a 2024-rule addition. The total is posted once with
 * SANTEI, and the remaining add-ons run only when cm_Gaihaku returns false.
 */
using System;
using System.Windows.Forms;
using SBLBase;
using static SBLBase.SBLCommon;
using static SBLBase.SBLCalc;
using static SBLBase.SBLMastar;
using static SBLBase.SBLKasan;
using static SBLBase.SBLTokutei;
using static SBLBase.HokenDefined;
using SailBoatLib;

/// <summary>
/// 入院基本料 入院精神療養病棟入院料
/// </summary>
namespace SBLogic
{
    ///<summary>
    /// 入院精神療養病棟入院料
    /// 基本入院料（精神科救急入院料病棟、精神科急性期治療病棟、精神科救急・合併症入院料病棟、精神療養病棟入院料、認知症治療病棟入院料、特定一類入院料以外の場合）
    ///</summary>
    ///
    public class SBL4532HP_HKS202406 : SBLBaseHP_HKS202406, ISBLogicHP
    {
        /// <summary>
        /// Each entry is parsed by ParseMyLogic; logic later holds one of these numbers, and 4539
        /// and 4540 take the special path.
        /// </summary>
        private string[] MyLogic = { "0-4532", "0-4533", "0-4534", "0-4535", "0-4536", "0-4537", "0-4538", "0-4539", "0-4540" };
        private string[] MyReadPast = { };
        private short MySBPhase = SBPHASE_DEFAULT;
        /// <summary>
        /// These are add-on codes used with CM_KASAN: NCODE_KASAN for the ordinary stay-period
        /// rows, NCODE_KASAN_TOKU for the special rows, and NCODE_KASAN_SHITEI_KANJA for the
        /// 2024-rule addition.
        /// </summary>
        private readonly int NCODE_KASAN = 246;
        private readonly int NCODE_KASAN_TOKU = 239;
        private readonly int NCODE_KASAN_SHITEI_KANJA = 240;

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

        public override Int16 SBPhase()
        {
            return MySBPhase;
        }

        //----------------------------------------------------------------------
        // 算定計算のメインはここから
        //----------------------------------------------------------------------
        public override void CalcHP(Int32 AlgoHandle, Int32 AlgoRec, Int32 Algologic, Int32 Algo_Hoken_if_buf)
        {
            base.CalcHP(AlgoHandle, AlgoRec, Algologic, Algo_Hoken_if_buf);
        }


        protected override void CalcHP_Core()
        {
            int k = 0, nyuinKihonryoIdx = 0, work = 0, seishin = 0, z = 0;
            Int32 ret_id = 0;
            string cmt = "";
            int month = 0, day = 0, all_day = 0;

            // In DPC data mode 2 the method returns before posting anything when item 4081 is
            // present, so none of the add-ons below run either.
            if (GB01.GB_G_DPCDataMode == 2)
            {
                ret_id = SBL_SEARCH_1_BY_LC(rec, 4081, 5, 0, 0, 0, 0, R_MUKOU_MUSHI_REC); // 診療行為コード 803020012：精神療養病棟
                if (HOKEN_EXIST(ret_id)) 
                {
                    return;
                }
            }
            // seishin chooses between the ordinary and special stay-period rows and gates several
            // add-ons; it stays ordinary unless logic is 4539 or 4540.
            seishin = BYOINNYUIN_KASAN;

            // A logic outside these cases keeps nyuinKihonryoIdx at 0. The index is later passed
            // to cm_ShinseiJi_NyuuJi_Kasan, cm_KangoHaichi_Kasan and cm_KangoHojyo_Kasan.
            switch (logic)
            {
                case 4532: nyuinKihonryoIdx = NYUINKIHONRYO_1; break;
                case 4533: nyuinKihonryoIdx = NYUINKIHONRYO_2; break;
                case 4534: nyuinKihonryoIdx = NYUINKIHONRYO_3; break;
                case 4535: nyuinKihonryoIdx = NYUINKIHONRYO_4; break;
                case 4536: nyuinKihonryoIdx = NYUINKIHONRYO_5; break;
                case 4537: nyuinKihonryoIdx = NYUINKIHONRYO_6; break;
                case 4538: nyuinKihonryoIdx = NYUINKIHONRYO_7; break;
                case 4539:
                case 4540:
                    nyuinKihonryoIdx = NYUINKIHONRYO_SONOTA;
                    seishin = BYOINTOKUBETSU_NYUIN_KASAN;
                    break;
            }

            // 基本料
            SET_NUM(ref z, MASTER_TEN(rec));
            // work starts as a copy of the master points and serves as the second value for the
            // reduction helpers and for cm_Gaihaku; z is the amount that gets posted.
            SET_NUM(ref work, z);

            HOKEN_IF(CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), H2804_START_DATE, KEISAN_END_DATE) &&
                     HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 6398, 6, 0)));  // 夜勤体制未確立の産科等を行う保険医療機関
                // This takes 70 percent rounded, with a floor of 569. For example, z 1000 gives
                // 700, and z 600 gives 420, which is raised to 569.
                SET_NUM(ref z, Math.Max(R4SHA5NYU((double)z * 0.7), 569));  // 小数点以下四捨五入
            HOKEN_END_IF();
            // 出来高の場合の病棟毎の入院基本料の減額規定
            H26_YAKIN_CHOUKA_GENZAN(rec, HO_FLAG(), false, ref z);
            SBL_NYUIN_GENGAKU(rec, ref z);
            // 減額特定日 2018年改定対応
            SBL_2018_NYUIN_TOKUTEIBIGENZAN(rec, ref work, 4532);
            // After this, work equals z, so the amount the specific-day step applied to work is
            // replaced by the reduced z.
            HOKEN_IF( GS.SBL_NYUIN_GAIHAKU == 1 && z != work); // 外泊特定日減額はしない設定（親一覧に「-4532」がある場合も含む）
                SET_NUM(ref work, z) ;
            HOKEN_END_IF();

            cm_H14NyuinGensan(rec, ref z);
            // preValue lets the next two reductions be detected. If either changed z, work is set
            // to z so both values carry the same reduced amount.
            int preValue = z;
            H22_KIHON_NYUUIN_GENSAN(rec, HO_FLAG(), ref z, work);
            H30_NYUUIN_GENSAN(rec, HO_FLAG(), ref z, work);
            if (preValue != z) // 特別減額計算対象だったとき
                work = z;
            // month, day and all_day drive the labor-accident multiplier, the stay-period tier,
            // the one-year test and the 2024 rule.
            COUNT_NYUIN_KIKAN_NISUU(out month, out day, out all_day);

            // For labor-accident insurance, a found item 18290 means no multiplier and z is stored
            // in id_12. Otherwise stays up to 14 days take 1.3 times z rounded (1000 gives 1300),
            // and longer stays take 1.01 times z (1000 gives 1010), each with its own add-on code.
            HOKEN_IF(HOKEN_HOUBETSU_isRousai(rec));
                HOKEN_IF(HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 18290, 8)));
                // HOKEN_IF is a plain call and skips no C# statements, so this bare assignment
                // checks HO_FLAG() itself.
                if (HO_FLAG())
                    hoken[rec].id_12 = z;
                HOKEN_ELSE();
                HOKEN_IF(all_day <= 14);
                    SET_NUM(ref z, R4SHA5NYU((double)z * 1.3));
                    KasanRousaiCode(ref rec, CM_KASAN, NCODE_KASAN_ROUSAI_NYUIN13, logic);
                HOKEN_ELSE();
                    SET_NUM(ref z, R4SHA5NYU((double)z * 1.01));
                    KasanRousaiCode(ref rec, CM_KASAN, NCODE_KASAN_ROUSAI_NYUIN101, logic);
                HOKEN_END_IF();
                HOKEN_END_IF();
            HOKEN_END_IF();

            // Exactly one tier applies: up to 14 days, 15 to 30, 31 to 90, 91 to 180, then up to
            // one year. Past that no stay-period addition is made and cmt stays empty.
            HOKEN_IF(all_day <= 14);
                HOKEN_IF(seishin != BYOINTOKUBETSU_NYUIN_KASAN); 
                    ADD(ref z, GETTEN_CODE(CM_KASAN, NCODE_KASAN, 0, TEN_NYUIN_SEISHIN_KIKAN_1_14())); // 入院期間加算(精神病棟 14日以内)
                    // The add-on is placed at location 0 and k receives it. Its sequence and
                    // location are then set to the tier index, 0 to 4, and every tier below
                    // repeats this.
                    SBL_KASAN_AND_SETLOC_STR(CM_KASAN, NCODE_KASAN, 0, ref k, "入院期間加算(精神病棟 14日以内)", ref rec);
                    SET_HOKEN_SEQ(k, 0);
                    SETDENCD_LOC(k, 0);
                HOKEN_ELSE();
                    ADD(ref z, GETTEN_CODE(CM_KASAN, NCODE_KASAN_TOKU, 0, 300)); // 入院期間加算(精神病棟 特別14日以内)
                    SBL_KASAN_AND_SETLOC_STR(CM_KASAN, NCODE_KASAN_TOKU, 0, ref k, "入院期間加算(精神病棟 特別14日以内)", ref rec);
                    SET_HOKEN_SEQ(k, 0);
                    SETDENCD_LOC(k, 0);
                HOKEN_END_IF();
                SET_NUM(ref cmt, "14日以内");
            HOKEN_ELSE_IF(all_day <= 30);
                HOKEN_IF(seishin != BYOINTOKUBETSU_NYUIN_KASAN); 
                    ADD(ref z, GETTEN_CODE(CM_KASAN, NCODE_KASAN, 1, TEN_NYUIN_SEISHIN_KIKAN_15_30())); // 入院期間加算(精神病棟 15日-30日)
                    SBL_KASAN_AND_SETLOC_STR(CM_KASAN, NCODE_KASAN, 0, ref k, "入院期間加算(精神病棟 15日-30日)", ref rec);
                    SET_HOKEN_SEQ(k, 1);
                    SETDENCD_LOC(k, 1);
                HOKEN_ELSE();
                    ADD(ref z, GETTEN_CODE(CM_KASAN, NCODE_KASAN_TOKU, 1, 155)); // 入院期間加算(精神病棟 特別15日-30日)
                    SBL_KASAN_AND_SETLOC_STR(CM_KASAN, NCODE_KASAN_TOKU, 0, ref k, "入院期間加算(精神病棟 特別15日-30日)", ref rec);
                    SET_HOKEN_SEQ(k, 1);
                    SETDENCD_LOC(k, 1);
                HOKEN_END_IF();
                SET_NUM(ref cmt, "15日以上30日以内");
            HOKEN_ELSE_IF(all_day <= 90);
                HOKEN_IF(seishin != BYOINTOKUBETSU_NYUIN_KASAN); 
                    ADD(ref z, GETTEN_CODE(CM_KASAN, NCODE_KASAN, 2, 125)); // 入院期間加算(精神病棟 31日-90日)
                    SBL_KASAN_AND_SETLOC_STR(CM_KASAN, NCODE_KASAN, 0, ref k, "入院期間加算(精神病棟 31日-90日)", ref rec);
                    SET_HOKEN_SEQ(k, 2);
                    SETDENCD_LOC(k, 2);
                HOKEN_ELSE();
                    ADD(ref z, GETTEN_CODE(CM_KASAN, NCODE_KASAN_TOKU, 2, 100)); // 入院期間加算(精神病棟 特別31日-90日)
                    SBL_KASAN_AND_SETLOC_STR(CM_KASAN, NCODE_KASAN_TOKU, 0, ref k, "入院期間加算(精神病棟 特別31日-90日)", ref rec);
                    SET_HOKEN_SEQ(k, 2);
                    SETDENCD_LOC(k, 2);
                HOKEN_END_IF();
                SET_NUM(ref cmt, "31日以上90日以内");
            HOKEN_ELSE_IF(all_day <= 180);
                // From H2204_START_DATE on, 4539/4540 also take the ordinary row here and in the
                // next tier, so the special rows then apply only up to 90 days.
                HOKEN_IF( seishin != BYOINTOKUBETSU_NYUIN_KASAN || CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), H2204_START_DATE, KEISAN_END_DATE));
                    ADD(ref z, GETTEN_CODE(CM_KASAN, NCODE_KASAN, 3, TEN_NYUIN_SEISHIN_KIKAN_91_180())); // 入院期間加算(精神病棟 91日-180日)
                    SBL_KASAN_AND_SETLOC_STR(CM_KASAN, NCODE_KASAN, 0, ref k, "入院期間加算(精神病棟 91日-180日)", ref rec);
                    SET_HOKEN_SEQ(k, 3);
                    SETDENCD_LOC(k, 3);
                HOKEN_ELSE();
                    ADD(ref z, GETTEN_CODE(CM_KASAN, NCODE_KASAN_TOKU, 3, TEN_NYUIN_SEISHIN_KIKAN_91_180_TOKU())); // 入院期間加算(精神病棟 特別91日-180日)
                    SBL_KASAN_AND_SETLOC_STR(CM_KASAN, NCODE_KASAN_TOKU, 0, ref k, "入院期間加算(精神病棟 特別91日-180日)", ref rec);
                    SET_HOKEN_SEQ(k, 3);
                    SETDENCD_LOC(k, 3);
                HOKEN_END_IF();
                SET_NUM(ref cmt, "91日以上180日以内");
            // With GS.SBL_SEISHIN_NYUIN_YEAR set to 1, the year is counted as 365 days. Otherwise
            // it is counted by months: exactly 12 months and 0 days still qualifies, but 12 months
            // and 1 day does not.
            HOKEN_ELSE_IF(GS.SBL_SEISHIN_NYUIN_YEAR == 1 ? all_day <= 365 : month <=11 || (month == 12 && day == 0));
                HOKEN_IF( seishin != BYOINTOKUBETSU_NYUIN_KASAN || CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), H2204_START_DATE, KEISAN_END_DATE));
                    // Before H2004_START_DATE the ordinary 181-day row uses 10 instead of the
                    // TEN_NYUIN_SEISHIN_KIKAN_181_1Y() value.
                    HOKEN_IF( CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), H2004_START_DATE, KEISAN_END_DATE)); // 2020改定
                        ADD(ref z, GETTEN_CODE(CM_KASAN, NCODE_KASAN, 4, TEN_NYUIN_SEISHIN_KIKAN_181_1Y())); // 入院期間加算(精神病棟 181日-1年)
                    HOKEN_ELSE();
                        ADD(ref z, GETTEN_CODE(CM_KASAN, NCODE_KASAN, 4, 10)); // 入院期間加算(精神病棟 181日-1年)
                    HOKEN_END_IF();
                    SBL_KASAN_AND_SETLOC_STR(CM_KASAN, NCODE_KASAN, 0, ref k, "入院期間加算(精神病棟 181日-1年)", ref rec);
                    SET_HOKEN_SEQ(k, 4);
                    SETDENCD_LOC(k, 4);
                HOKEN_ELSE();
                    ADD(ref z, GETTEN_CODE(CM_KASAN, NCODE_KASAN_TOKU, 4, 5)); // 入院期間加算(精神病棟 特別181日-1年)
                    SBL_KASAN_AND_SETLOC_STR(CM_KASAN, NCODE_KASAN_TOKU, 0, ref k, "入院期間加算(精神病棟 特別181日-1年)", ref rec);
                    SET_HOKEN_SEQ(k, 4);
                    SETDENCD_LOC(k, 4); 
                HOKEN_END_IF();
                SET_NUM(ref cmt, "181日以上1年以内");
            HOKEN_END_IF();

            // 2024年改定対応
            bool isTokuren = false;
            // nyuuin_biko must exist for the addition. fuzokukoumei only feeds the isTokuren test
            // and is afterwards reused to receive the new add-on record.
            int nyuuin_biko = SBL_SEARCH_1_BY_LC(rec, 5930, 6);
            int fuzokukoumei = SBL_SEARCH_1_BY_CODE(rec, ID_SUUJI_SHUSHOKU, 1, -1, 6);
            // isTokuren can become true only from H2604_START_DATE on, so before that date the
            // NCODE_KASAN_SHITEI_KANJA addition is never made. With fuzokukoumei present, the
            // one-month check against it decides; without it, the stay must be under one month, or
            // exactly one month and 0 days.
            if (CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), H2604_START_DATE, KEISAN_END_DATE))
            {
                if ((HOKEN_EXIST(fuzokukoumei) && CHECK_KIKANNAI(R_1MONTH, fuzokukoumei) != 0) ||
                    (HOKEN_NOT_EXIST(fuzokukoumei) && (month < 1 || (month == 1 && day == 0))))
                {
                    isTokuren = true;
                }
            } // if (CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), H2604_START_DATE, KEISAN_END_DATE))

            HOKEN_IF( HOKEN_EXIST(nyuuin_biko));
                HOKEN_IF( isTokuren == true);
                    ADD(ref z, GETTEN_CODE(CM_KASAN, NCODE_KASAN_SHITEI_KANJA, 0, 100)); 
                    SBL_KASAN_AND_SETLOC(CM_KASAN, NCODE_KASAN_SHITEI_KANJA, 0, ref fuzokukoumei, ref rec);
                    HOKEN_IF(HOKEN_HOUBETSU_isRousai(rec));
                        // Labor-accident cases get location 30 for this add-on.
                        SETDENCD_LOC(fuzokukoumei, 30);
                    HOKEN_END_IF();
                HOKEN_END_IF();
            HOKEN_END_IF();

            // SANTEI posts z once, so every ADD to z must come before this call; z is not changed
            // after it.
            SANTEI(z);
            cm_AppendNyuinKikanStrToKoumokuMei(rec, cmt);

            // work, not z, is passed to cm_Gaihaku. When it returns true, every add-on below is
            // skipped, although z has already been posted.
            HOKEN_IF( !cm_Gaihaku(rec, logic, HO_FLAG(), work) ); // 外泊許可日以外
                cm_ChiikiIryouSienByouin_Kasan(rec, logic, HO_FLAG());
                cm_KinkyuIryouKanri_Kasan(rec, logic, HO_FLAG());
                cm_ZaitakuKanjyaOukyu_Kasan(rec, logic, HO_FLAG());
                cm_ShinRyouroku_Kasan(rec, logic, HO_FLAG());

                // These two add-ons are left out for ROUJIN_HOKEN_REC records and for
                // SEIHO_AGE70OVER_REC records.
                HOKEN_IF( ROUJIN_HOKEN_REC(rec) == false && SEIHO_AGE70OVER_REC(rec) == false );
                    cm_NyuYouji_Youji_Kasan(rec, logic, HO_FLAG(), seishin);
                    cm_ShinseiJi_NyuuJi_Kasan(rec, logic, HO_FLAG(), nyuinKihonryoIdx);
                HOKEN_END_IF();

                // From H2804_START_DATE two helpers run; before that date, one call with
                // SANTEI_NANBYOU_KANJYA runs.
                HOKEN_IF(CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), H2804_START_DATE, KEISAN_END_DATE));
                    // 二類感染症入院診療加算
                    cm_NanByou_NiruiKansen_Kasan(rec, logic, HO_FLAG());
                    cm_NiruiKansenshouKanjaRyouyou_Kasan_new(rec, logic, HO_FLAG());
                HOKEN_ELSE();
                    // 二類感染症入院診療加算
                    cm_NanByou_NiruiKansen_Kasan(rec, logic, HO_FLAG(), SANTEI_NANBYOU_KANJYA);
                HOKEN_END_IF();

                // 特殊疾患入院診療加算
                cm_TokushuShittukan_Kasan(rec, logic, HO_FLAG());

                // j is true before H2204_START_DATE and false from it on. When j is false, the
                // next add-on runs regardless of ROUJIN_HOKEN_REC and SEIHO_AGE70OVER_REC, and j
                // itself is passed on.
                bool j = true;
                HOKEN_IF( CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), H2204_START_DATE, KEISAN_END_DATE)); // 2022
                    SET_NUM(ref j, false);
                HOKEN_END_IF();

                HOKEN_IF(j == false || (ROUJIN_HOKEN_REC(rec) == false && SEIHO_AGE70OVER_REC(rec) == false));
                    // 超重症児（者）・準超重症児（者）入院診療加算
                    cm_ChouJyuushou_JyunChouJyushou_Kasan(rec, logic, HO_FLAG(), j);
                HOKEN_END_IF();

                cm_KangoHaichi_Kasan(rec, logic, HO_FLAG(), nyuinKihonryoIdx);
                cm_KangoHojyo_Kasan(rec, logic, HO_FLAG(), nyuinKihonryoIdx);

                // This runs only for calculation dates in the range from 0 to H1804_START_DATE,
                // and only for ordinary logics, not 4539/4540.
                HOKEN_IF( CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), 0, H1804_START_DATE)); // 2018年改定前
                    HOKEN_IF( seishin == BYOINNYUIN_KASAN);
                        YAKAN_KINMU_KANGO(rec, (int)logic);
                    HOKEN_END_IF();
                HOKEN_END_IF();

                cm_Chiiki_Kasan(rec, logic, HO_FLAG());
                cm_RyouyouKankyo_Kasan(rec, logic, HO_FLAG()); // 療養環境加算
                cm_HIVKansenSha_Kasan(rec, logic, HO_FLAG()); // ＨＩＶ感染者療養環境特別加算

                cm_SeiShinKaSoChi_Kasan(rec, logic, HO_FLAG()); // 精神科措置入院診療加算
                cm_SeiShinKaOukyu_Kasan(rec, logic, HO_FLAG()); // 精神科応急入院診療加算
                cm_SeiShinKaKakuri_Kasan(rec, logic, HO_FLAG()); // 精神科隔離室診察加算
                cm_SeiShinByoutouNyuin_Kasan(rec, logic, HO_FLAG());

                // This is skipped for 4539 and 4540, which set seishin to the special value.
                HOKEN_IF( seishin == BYOINNYUIN_KASAN);
                    // 児童・思春期精神科入院医療管理加算
                    cm_JidouShisyunkiSeisinka_Kasan(rec, logic, HO_FLAG()); 
                HOKEN_END_IF();

                cm_RinShouKenshuu_Kasan(rec, logic, HO_FLAG());   // 臨床研修病院入院診療加算
                cm_Ritou_Kasan(rec, logic, HO_FLAG()); 

                cm_EiyouKanriJisshi_kasan(rec, logic, HO_FLAG());
                cm_IryouAnzzenTaisakuJisshi_kasan(rec, logic, HO_FLAG()); 
                cm_JyokusouKanjaKanri_kasan(rec, logic, HO_FLAG());
                cm_JyokusouHiRiskKanjaCare_kasan(rec, logic, HO_FLAG());
                cm_NinsanpuKinkyuHansoNyuin_Kasan(rec, logic, HO_FLAG());
                cm_SeishinkaChiikiIkouJisshi_Kasan(rec, logic, HO_FLAG());

                // 2022年
                HOKEN_IF(CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), H2204_START_DATE, KEISAN_END_DATE));
                    HOKEN_IF((logic != 4534) && (logic != 4535));
                        cm_SeishinkaShintaiGappeishouKanri_Kasan2(rec, logic, HO_FLAG());
                    HOKEN_END_IF();
                HOKEN_ELSE();
                    cm_SeishinkaShintaiGappeishouKanri_Kasan2(rec, logic, HO_FLAG());
                HOKEN_END_IF();

                // 2024
                cm_HiRiskNihshinKanri_Kasan(rec, logic, HO_FLAG());
                cm_IshiJimuSagyouHojoTaisei_Kasan(rec, logic, HO_FLAG());
                cm_KyoudoKoudouShougai_Kasan(rec, logic, HO_FLAG());
                cm_JyuudoAlcholIzonshou_Kasan(rec, logic, HO_FLAG());
                cm_SesshokuShougai_Kasan(rec, logic, HO_FLAG());

                cm_KouhatsuShiyouTaisei_Kasan202304(rec, logic, HO_FLAG());
            HOKEN_END_IF();
        } // CalcHP_core

    }
}
