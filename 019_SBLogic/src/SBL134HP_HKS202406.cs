/*
 * Books the totals for the logic group 134, 135, 137, 139, 140, 144 and 145 on the record at rec.
 * Init, ENDDATE and CalcHP only forward to SBLBaseHP_HKS202406; the work is in CalcHP_Core.
 * CalcHP_Core may settle one case and return early. Otherwise it sums the group's points once into
 * decimal working values, adjusts them by zeroing, subtraction or a SAMEPARENT replacement, and
 * then takes one branch chosen by hoken[rec].OYA_ID3(). Each branch builds its own TOTAL_ record
 * through a MAKE_TOTAL helper. The chain is written as HOKEN_IF/HOKEN_ELSE_IF/HOKEN_END_IF calls
 * rather than C# blocks, so plain statements between those calls run whenever they are reached.
 * The private helpers supply the id_13 count used for the CM_MA_ KASAN records and the SAMEPARENT
 * sums.
 */
namespace SBLogic
{
    using SailBoatLib;

    using SBLBase;

    using System;

    /// <summary>
    /// SBL134HP_HKS202406 の概要の説明です。
    /// </summary>
    public class SBL134HP_HKS202406 : SBLBaseHP_HKS202406, ISBLogicHP //abstractな部分をoverrideして実装する
    {
        /// <summary>
        /// Logic codes in string form, which GetLogicsHP passes to ParseMyLogic. The same seven
        /// numbers recur as zero-terminated uint lists throughout CalcHP_Core, so any change here
        /// must also be made in each of those lists.
        /// </summary>
        private string[] MyLogic = { "0-134", "0-135", "0-137", "0-139", "0-140", "0-144", "0-145" };
        /// <summary>
        /// Empty, so ReadPast reports no entries.
        /// </summary>
        private string[] MyReadPast = { };
        /// <summary>
        /// Returned unchanged by SBPhase; nothing in this class reassigns it.
        /// </summary>
        private short MySBPhase = HokenDefined.SBPHASE_DEFAULT;

        /// <summary>
        /// Nothing to set up; the field initializers above carry all per-instance data.
        /// </summary>
        public SBL134HP_HKS202406()
        {
        }

        /// <summary>
        /// Converts MyLogic through the base helper ParseMyLogic on every call.
        /// </summary>
        public override uint[] GetLogicsHP()
        {
            return ParseMyLogic(MyLogic);
        }

        /// <summary>
        /// Returns the array held in MyReadPast itself, which has no elements.
        /// </summary>
        public override string[] ReadPast()
        {
            return MyReadPast;
        }


        /// <summary>
        /// Forwards the whole argument array to the base; no field of this class is set from oVT.
        /// </summary>
        public override void Init(object[] oVT)
        {
            base.Init(oVT);
        }

        public override long ENDDATE()
        {
            return base.ENDDATE();
        }


        /// <summary>
        /// Reports the phase fixed in MySBPhase.
        /// </summary>
        public override short SBPhase()
        {
            return MySBPhase;
        }
        /// <summary>
        /// Passes all four handles to the base unchanged. The work specific to this logic group
        /// lives in CalcHP_Core.
        /// </summary>
        public override void CalcHP(int AlgoHandle, int AlgoRec, int Algologic, int Algo_Hoken_if_buf)
        {
            base.CalcHP(AlgoHandle, AlgoRec, Algologic, Algo_Hoken_if_buf);
        }

        /// <summary>
        /// Reads the current record through rec and hoken[] and returns nothing. Its results are
        /// written through total-record helpers, SBL_SANTEI, the KASAN helpers and status fields.
        /// Local TEN holds a per-day cap that stays 0 unless one of the early conditions sets it.
        /// Genkaritsu starts at 0.9 and may later be lowered to 0.8 or 0.4.
        /// </summary>
        protected override void CalcHP_Core()
        {
            int KASAN = 0;                  /* 加算レコード  */
            int rtype = 0;
            int cnt = 0;
            int zaiCnt = 0;
            int SUBYAKU = 0;
            int teikyouDays = 0;
            int TENsum = 0;
            int TENsum_org = 0;
            double TENsum2 = 0;
            int SIsuCode = 0;
            int totalFlag = 0;
            int sumCnt = 0;
            int result = 0;
            float chushaSum = 0;
            float yakuzaiTen = 0;
            int GAZO_MAX = 0;
            int TEN = 0;
            decimal sameParent_decimal = 0;
            bool bLastShohou = false;
            decimal dsumAdjusted = 0;
            double Genkaritsu = 0.9;
            bool IsYakuzai40 = false;
            bool IsKouseishinTazai = false;

            // 高齢者長期処方
            if (HokenDefined.NAIHUKUMIN <= hoken[rec].OYA_ID3() && hoken[rec].OYA_ID3() <= HokenDefined.GAIYOUMAX)
            {
                // This case applies when OYA_ID3 is within NAIHUKUMIN..GAIYOUMAX and a 6382 record
                // exists at level 8, with R_MUKOU_MUSHI_REC passed to the search. The group is
                // then settled here. The visit-wide sum yakuTen is multiplied by
                // TOUYAKU_DAYS(rec), rounded by R4SHA5NYU, and booked once as TOTAL_TOYAKU_YAKU
                // with count 1. For example, 12.3 points over 14 days gives 172.2 before rounding.
                if (HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 6382, 8, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC)))
                {
                    double yakuTen = 0;          /* 薬剤合計点 */
                    COUNT_SUM_LC_YAKUZAI_DOUBLE(HokenDefined.R_1RAIIN, new uint[] { 134, 135, 137, 139, 140, 144, 145, 0 }, null, 18, ref zaiCnt, ref yakuTen, 0, null, null, null, ref result, 0, null, null);

                    SET_NUM(ref TENsum, R4SHA5NYU(yakuTen * TOUYAKU_DAYS(rec)));
                    SIsuCode = MAKE_TOTAL_INT(HokenDefined.R_1RAIIN, new uint[] { 134, 135, 137, 139, 140, 144, 145, 0 }, HokenDefined.CM_KASAN, HokenDefined.TOTAL_TOYAKU_YAKU, 1, TENsum);
                    // Sets status.ten_ga_kingaku on the total record just built. The plain return
                    // then skips DELETE_SAMPLE_TEN and every later step.
                    hoken[SIsuCode].status.ten_ga_kingaku = 1;
                    return;
                }
            }
            // Runs before any sum below, and only on the path that did not return. It takes the
            // same zero-terminated logic list as the totals built later.
            DELETE_SAMPLE_TEN(HokenDefined.R_1SHOHOU, new uint[] { 134, 135, 137, 139, 140, 144, 145, 0 });

            // Chooses the per-day cap TEN for the two cap checks further down. TEN becomes
            // TEN_NYUIN_MAX_KUTEN() when 1332 or 1333 exists at level 4, NYUIN_GETU() is at least
            // 12 and that value is nonzero. Otherwise the next condition may set it to 102. If
            // neither holds, TEN stays 0 and no cap applies.
            HOKEN_IF((HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 1332, 4)) || HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 1333, 4)))
            && hoken[rec].NYUIN_GETU() >= 12 && HokenDefined.TEN_NYUIN_MAX_KUTEN() != 0);

            SET_NUM(ref TEN, HokenDefined.TEN_NYUIN_MAX_KUTEN());

            // Operator precedence groups the first part as (7002 and 6049) or 7003. That result
            // must also pass MI_SBL_HAS_HOKENSHURUI(…, 4) or SEIHO_AGE70OVER, and NYUIN_GETU()
            // must not be below 12.
            HOKEN_ELSE_IF((HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 7002, 6)) && HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 6049, 6))
                         || HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 7003, 6)))
                        && (HokenDefined.SBLF.MI_SBL_HAS_HOKENSHURUI(PHALGO_STRUCT(), 4) || SEIHO_AGE70OVER(rec)) && !(hoken[rec].NYUIN_GETU() < 12));
            SET_NUM(ref TEN, 102);
            HOKEN_END_IF();

            decimal tensum_decimal, tensum2_decimal;
            // A single pass over the group's level-6 records yields cnt and two decimal sums.
            // tensum_decimal keeps the value as read, while TENsum_decimal is the working copy
            // that later steps zero, reduce or replace.
            SBL_COUNT_SUM_LC_DECIMAL2(rec, new uint[] { 134, 135, 137, 139, 140, 144, 145, 0 }, 2, 6, 0, 0, 0, 0, 0, out cnt, out tensum_decimal, out tensum2_decimal);
            decimal TENsum_decimal = tensum_decimal;
            // bLastShohou and dsumAdjusted are filled only under the SBL_YAKUZAI_TOTAL_SAMEPARENT
            // setting. Otherwise they keep false and 0, so every SAMEPARENT override later stays
            // inactive. The returned sum is discarded.
            if (HokenDefined.GS.SBL_YAKUZAI_TOTAL_SAMEPARENT == 1)
            {
                SBL_COUNT_SUM_LC_SAMEPARENT(rec, out bLastShohou, out dsumAdjusted);
            }


            // When cm_CheckHisanteiKotsuenKensa reports TRUE, this zeroes the working sums and the
            // count. Later 1.5 thresholds therefore see 0 and build no total.
            HOKEN_IF(cm_CheckHisanteiKotsuenKensa(rec) == HokenDefined.TRUE);
            SET_NUM(ref TENsum_decimal, 0m);
            SET_NUM(ref TENsum2, 0.0);
            SET_NUM(ref tensum2_decimal, 0m);
            SET_NUM(ref cnt, 0);
            HOKEN_END_IF();

            // Nested chain: the zeroing for IS_GAIRAI with UGAI_ONLY applies only for calculation
            // dates from H2604_START_DATE up to KEISAN_END_DATE.
            HOKEN_IF(CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), HokenDefined.H2604_START_DATE, HokenDefined.KEISAN_END_DATE));

            HOKEN_IF(IS_GAIRAI(rec) && UGAI_ONLY(rec));
            SET_NUM(ref TENsum_decimal, 0m);
            SET_NUM(ref TENsum2, 0.0);
            SET_NUM(ref tensum2_decimal, 0m);
            SET_NUM(ref cnt, 0);
            HOKEN_END_IF();

            HOKEN_END_IF();
            decimal mataGyakuTen = 0;
            // Because && short-circuits, IsShippu70Over_CalcOverTen is called, and mataGyakuTen
            // set, only when the date check passes. Otherwise mataGyakuTen stays 0.
            HOKEN_IF(CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), HokenDefined.H2804_START_DATE, HokenDefined.KEISAN_END_DATE)
                    && IsShippu70Over_CalcOverTen(rec, out mataGyakuTen));
            /* 減額される点数分をマイナスする */
            SET_NUM(ref TENsum_decimal, TENsum_decimal - mataGyakuTen);
            // tensum2_decimal is recomputed through TOUCH_TOUYAKU_RYOU_DECIMAL from
            // tensum_decimal, the value read by the first sum, minus mataGyakuTen.
            SET_NUM(ref tensum2_decimal, TOUCH_TOUYAKU_RYOU_DECIMAL(tensum_decimal - mataGyakuTen));
            HOKEN_END_IF();

            // Start of the branch chain on hoken[rec]'s OYA_ID3. SHOHOUSENMIN matches but does
            // nothing, so no total is built for it. Each later HOKEN_ELSE_IF is tried only when no
            // earlier one matched.
            HOKEN_IF(hoken[rec].GET_OYA_ID3() == HokenDefined.SHOHOUSENMIN);
            HOKEN_ELSE_IF(hoken[rec].OYA_ID3() == HokenDefined.TOKUTEIYAKU
                || hoken[rec].OYA_ID3() == HokenDefined.TOKUYAKU_KYU);
            // TOKUTEIYAKU and TOKUYAKU_KYU are settled with point 0 through SBL_SANTEI.
            // SET_NUM_HOKEN then writes 0 into item 30 of rec.
            SBL_SANTEI(rec, rec, logic, 0, 1);
            SET_NUM_HOKEN(rec, 30, 0);
            HOKEN_ELSE_IF(HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 983, 6)));
            SBL_SANTEI(rec, rec, logic, 0, 1);
            // SONOTAZAITAKU and the literal id 28 follow the pattern repeated by most ranges
            // below. The SAMEPARENT value replaces the working sum when bLastShohou is set, and a
            // total is built only when the sum is above 1.5, after R5SHA6NYU rounding. For
            // example, 1.5 builds nothing and 1.6 builds a total.
            HOKEN_ELSE_IF(hoken[rec].OYA_ID3() == HokenDefined.SONOTAZAITAKU
                || hoken[rec].OYA_ID3() == 28);

            HOKEN_IF((HokenDefined.GS.SBL_YAKUZAI_TOTAL_SAMEPARENT == 1) && bLastShohou);
            SET_NUM(ref TENsum_decimal, dsumAdjusted);
            HOKEN_END_IF();

            HOKEN_IF(TENsum_decimal > 1.5m);
            MAKE_TOTAL_INT(HokenDefined.R_1SHOHOU, new uint[] { 134, 135, 137, 139, 140, 144, 145, 0 },
                                  HokenDefined.CM_KASAN, HokenDefined.TOTAL_ZAITAKU_YAKU, cnt, R5SHA6NYU(TENsum_decimal));
            HOKEN_END_IF();

            // NAIHUKUMIN..GAIYOUMAX is the longest branch. It books the CM_MA_ KASAN records,
            // checks the zaiCnt threshold and applies Genkaritsu before building
            // TOTAL_TOYAKU_YAKU.
            HOKEN_ELSE_IF(HokenDefined.NAIHUKUMIN <= hoken[rec].OYA_ID3() && !(hoken[rec].OYA_ID3() > HokenDefined.GAIYOUMAX));
            // Searches for 1510 at level 5. When MI_SBL_IS_VALID fails for rec, R_MUKOU_MUSHI_REC
            // is added to the search. The result gates isMayakuTaishou below.
            HOKEN_IF(HokenDefined.SBLF.MI_SBL_IS_VALID(PHALGO_STRUCT(), rec));
            SET_NUM(ref SIsuCode, SBL_SEARCH_1_BY_LC(rec, 1510, 5));
            HOKEN_ELSE();
            SET_NUM(ref SIsuCode, SBL_SEARCH_1_BY_LC(rec, 1510, 5, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC));
            HOKEN_END_IF();

            // Plain C#, so it runs whenever reached, not only inside this branch. It requires all
            // of the following: no 4620; either none of 2908/4622/4623/4624, or one of 5947,
            // GB_G_DPCDataMode equal to 2, or 14820; none of the listed visit codes; and a found
            // SIsuCode. Only then is LOCATE_KUSURI asked for a hit under rec's OYA_ID3 carrying
            // any of the four flags.
            bool isMayakuTaishou = false;
            if (HOKEN_NOT_EXIST(SBL_SEARCH_1_BY_LC(rec, 4620, 5))
                && ((HOKEN_NOT_EXIST(SBL_SEARCH_1_BY_LC(rec, 2908, 5))
                    && HOKEN_NOT_EXIST(SBL_SEARCH_1_BY_LC(rec, 4622, 5))
                    && HOKEN_NOT_EXIST(SBL_SEARCH_1_BY_LC(rec, 4623, 5))
                    && HOKEN_NOT_EXIST(SBL_SEARCH_1_BY_LC(rec, 4624, 5)))
                   || (HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 5947, 5))
                    || HokenDefined.GB01.GB_G_DPCDataMode == 2
                    || HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 14820, 6))))
                && HOKEN_NOT_EXIST(LOCATE_LC_ID3NCODE_ARREY(HokenDefined.R_1RAIIN, new UInt32[] { 1812, 1813, 1814, 1892, 1924, 1927, 4064, 4081, 4089, 4097, 4712, 4716, 4722, 4724, 4729, 0 }, null, null))
                && HOKEN_EXIST(SIsuCode))
            {
                isMayakuTaishou = HOKEN_EXIST(LOCATE_KUSURI(HokenDefined.R_1SHOHOU, new uint[] { hoken[rec].GET_OYA_ID3(), 0 },
                    HokenDefined.MA_YAKU | HokenDefined.KAKUSEIZAI | HokenDefined.DOKUYAKU | HokenDefined.KOU_SEISHIN, new uint[] { 5851, 0 }));
            }

            HOKEN_IF(isMayakuTaishou);
            // pastStr is handed to each KASAN_*_STR call in this block.
            string pastStr = HokenDefined.halgo8_tmpstr0;
            // A found 14046 record suppresses the CM_MA_SHO KASAN in the IS_GAIRAI path.
            int tmpRec = SBL_SEARCH_1_BY_LC(rec, 14046, 5);

            // IS_GAIRAI path: with a level-6 5907 record, CM_MA_CHO is booked, and CM_MA_SHO too
            // when tmpRec is absent. Each gets GETTEN_CODE(...) times cnt; for example, cnt 2 with
            // a code worth 5 gives 10. COUNT is then set to cnt on the record left in SIsuCode.
            HOKEN_IF(hoken[rec].IS_GAIRAI());
            // These are plain assignments and run even when the enclosing HOKEN_IF did not match.
            // The two searches differ only in level, 6 against 4.
            SIsuCode = SBL_SEARCH_1_BY_LC(rec, 5907, 6, 0, 0, 0, 0, 0, 0, 0, 42, 42);
            KASAN = SBL_SEARCH_1_BY_LC(rec, 5907, 4, 0, 0, 0, 0, 0, 0, 0, 42, 42);

            HOKEN_IF(HOKEN_EXIST(SIsuCode));
            SET_NUM(ref cnt, COUNT_MAYAKU_SHOHOU_KAISUU());
            KASAN_AND_SETLOC_STR(HokenDefined.CM_KASAN, HokenDefined.CM_MA_CHO, GETTEN_CODE(HokenDefined.CM_KASAN, HokenDefined.CM_MA_CHO) * cnt, ref SIsuCode, pastStr);
            HOKEN_IF(HOKEN_EXIST(SIsuCode));
            SET_NUM_HOKEN(SIsuCode, hokenLab.COUNT, cnt);
            HOKEN_END_IF();
            HOKEN_IF(HOKEN_NOT_EXIST(tmpRec));
            // SIsuCode is passed by ref again, so this call receives the record left by the
            // CM_MA_CHO call and overwrites it.
            KASAN_AND_SETLOC_STR(HokenDefined.CM_KASAN, HokenDefined.CM_MA_SHO, GETTEN_CODE(HokenDefined.CM_KASAN, HokenDefined.CM_MA_SHO) * cnt, ref SIsuCode, pastStr);
            HOKEN_IF(HOKEN_EXIST(SIsuCode));
            SET_NUM_HOKEN(SIsuCode, hokenLab.COUNT, cnt);
            HOKEN_END_IF();
            HOKEN_END_IF();

            HOKEN_ELSE_IF(HOKEN_NOT_EXIST(KASAN));

            // Used only when no 5907 record exists at level 6 or level 4. It checks CM_MA_CHO
            // under R_1RAIIN | R_SAME_DOCTOR | R_SAME_SHINRYOUKA with count 1. rec is re-read from
            // REC() after each check, so later searches use the record REC() reports.
            KASAN_CK_STR(HokenDefined.R_1RAIIN | HokenDefined.R_SAME_DOCTOR | HokenDefined.R_SAME_SHINRYOUKA, 1,
                            HokenDefined.CM_KASAN, HokenDefined.CM_MA_CHO, pastStr, GETTEN_CODE(HokenDefined.CM_KASAN, HokenDefined.CM_MA_CHO));


            if (HO_FLAG()) rec = REC();
            HOKEN_IF(HOKEN_NOT_EXIST(tmpRec));


            KASAN_CK(HokenDefined.R_1RAIIN | HokenDefined.R_SAME_DOCTOR | HokenDefined.R_SAME_SHINRYOUKA, 1,
                            HokenDefined.CM_KASAN, HokenDefined.CM_MA_SHO, GETTEN_CODE(HokenDefined.CM_KASAN, HokenDefined.CM_MA_SHO));
            if (HO_FLAG()) rec = REC();
            HOKEN_END_IF();

            HOKEN_END_IF();

            // Path where IS_GAIRAI fails: only CM_MA_CHO is booked, never CM_MA_SHO, and
            // SETDENCD_LOC marks the booked record with 1.
            HOKEN_ELSE();
            SIsuCode = SBL_SEARCH_1_BY_LC(rec, 5907, 6, 0, 0, 0, 0, 0, 0, 0, 42, 42);
            KASAN = SBL_SEARCH_1_BY_LC(rec, 5907, 4, 0, 0, 0, 0, 0, 0, 0, 42, 42);
            HOKEN_IF(HOKEN_EXIST(SIsuCode));
            SET_NUM(ref cnt, COUNT_MAYAKU_SHOHOU_KAISUU());
            KASAN_AND_SETLOC_STR(HokenDefined.CM_KASAN, HokenDefined.CM_MA_CHO, (GETTEN_CODE(HokenDefined.CM_KASAN, HokenDefined.CM_MA_CHO) * cnt), ref SIsuCode, pastStr);
            if (HO_FLAG()) rec = REC();
            HOKEN_IF(HOKEN_EXIST(SIsuCode));
            SET_NUM_HOKEN(SIsuCode, hokenLab.COUNT, cnt);
            SETDENCD_LOC(SIsuCode, 1);
            HOKEN_END_IF();
            HOKEN_ELSE_IF(HOKEN_NOT_EXIST(KASAN));

            // This per-day variant returns its record through SIsuCode. The extra >= 0 test keeps
            // the hoken[] index valid before IS_NYUIN is read.
            KASAN_CK_STR_AND_SETLOC(HokenDefined.R_1DAY, 1,
                            HokenDefined.CM_KASAN, HokenDefined.CM_MA_CHO, pastStr,
                            GETTEN_CODE(HokenDefined.CM_KASAN, HokenDefined.CM_MA_CHO),
                            ref SIsuCode);

            if (HO_FLAG()) rec = REC();
            HOKEN_IF(HOKEN_EXIST(SIsuCode) && SIsuCode >= 0 && hoken[SIsuCode].IS_NYUIN());
            SETDENCD_LOC(SIsuCode, 1);
            HOKEN_END_IF();
            HOKEN_END_IF();

            HOKEN_END_IF();
            HOKEN_END_IF();

            // Counts logic 134 over the visit, with 5806 and 990 in the second list. zaiCnt,
            // yakuzaiTen and result come back as outputs.
            COUNT_SUM_LC_YAKUZAI(HokenDefined.R_1RAIIN, new UInt32[] { 134, 0 }, new UInt32[] { 5806, 990, 0 }, 32,
                            out zaiCnt, out yakuzaiTen, HokenDefined.SANZAI_KONGOU,
                            new uint[] { 2, 4, 5, 0 }, new uint[] { 5809, 0 }, new uint[] { 5836, 5837, 0 }, out result, 20.5, new uint[] { (UInt32)HokenDefined.NAIYAKU, 0 }, null);

            // teikyouDays is the count that zaiCnt must reach: 10 before H8_START_DATE and 8 from
            // it, when result also replaces zaiCnt. The H12_START_DATE check runs second, so when
            // it passes the value becomes 7.
            HOKEN_IF(CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), HokenDefined.H8_START_DATE, HokenDefined.KEISAN_END_DATE));
            SET_NUM(ref zaiCnt, result);
            SET_NUM(ref teikyouDays, 8);
            HOKEN_ELSE();
            SET_NUM(ref teikyouDays, 10);
            HOKEN_END_IF();

            HOKEN_IF(CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), HokenDefined.H12_START_DATE, HokenDefined.KEISAN_END_DATE));
            SET_NUM(ref teikyouDays, 7);
            HOKEN_END_IF();

            decimal Kousei_KouShikkan_Shika_Tensuu = 0;
            bool Kousei_KouShikkan_Shika_IsWarikomi = false;
            // HOKEN_IF is an ordinary call, so its argument is evaluated even when the outer date
            // check fails; only the SET_NUM writes depend on both. Kousei_KouShikkan_Shika_Tensuu
            // is therefore filled for the 1510 records whenever this line runs.
            HOKEN_IF(CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), HokenDefined.H2610_START_DATE, HokenDefined.KEISAN_END_DATE));
            HOKEN_IF(KouseishinyakuTazaiTouyo(rec, SearchPeriod.TishikiZoufukuKanenZouKensaTokutei, 1510, KouseishinOption.KouShikkan_Shika_Taisyou, out Kousei_KouShikkan_Shika_IsWarikomi, out Kousei_KouShikkan_Shika_Tensuu)
                    && hoken[rec].IS_GAIRAI());
            SET_NUM(ref IsKouseishinTazai, true);
            SET_NUM(ref Genkaritsu, 0.8);
            HOKEN_END_IF();
            HOKEN_END_IF();

            // Runs after the previous block, so when both apply Genkaritsu ends at 0.4, not 0.8.
            // It needs 6349 at level 6, TOUYAKU_DAYS of 30 or more, and IS_GAIRAI.
            HOKEN_IF(CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), HokenDefined.H2704_START_DATE, HokenDefined.KEISAN_END_DATE));
            HOKEN_IF(HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 6349, 6)) && TOUYAKU_DAYS(rec) >= 30
                    && hoken[rec].IS_GAIRAI());
            SET_NUM(ref IsYakuzai40, true);
            SET_NUM(ref Genkaritsu, 0.4);
            HOKEN_END_IF();
            HOKEN_END_IF();

            // Value handed to MAKE_TOTAL_ORIGINAL as TENsum_org. The int cast truncates after
            // multiplying: 12.37 × 14 = 173.18 gives 173.
            SET_NUM(ref TENsum_org, (int)(tensum2_decimal * hoken[rec].TOUYAKU_DAYS()));
            // A 14889 record counts only if it differs from the record the 14790 search found.
            // When none remains, 16341 or 16342 at level 5 is tried. A found SIsuCode blocks
            // IsPharmacistKanri from H2604 on.
            SIsuCode = SBL_SEARCH_1_BY_LC(rec, 14889, 2, 0, 80, 0, 96);
            KASAN = SBL_SEARCH_1_BY_LC(rec, 14790, 2, 0, 80, 0, 96);
            HOKEN_IF(HOKEN_EXIST(SIsuCode) && SIsuCode == KASAN);
            SET_NUM(ref SIsuCode, HokenDefined.NOT_EXIST);
            HOKEN_END_IF();
            HOKEN_IF(HOKEN_NOT_EXIST(SIsuCode));
            SET_NUM(ref SIsuCode, SBL_SEARCH_1_BY_LC_ARRAY(rec, new UInt32[] { 16341, 16342, 0 }, 5));
            HOKEN_END_IF();

            bool IsPharmacistKanri = false;
            bool IskakaruArea = false;
            if (CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), HokenDefined.H2604_START_DATE, HokenDefined.KEISAN_END_DATE))
            {
                // From H2604, the count rule needs zaiCnt of at least teikyouDays, IS_GAIRAI,
                // NAIYAKU on the OYA_REC record, no 5837, and also no SIsuCode. IsKouseishinTazai
                // or IsYakuzai40 alone is enough instead. For example, zaiCnt 7 against
                // teikyouDays 7 qualifies.
                HOKEN_IF((zaiCnt >= teikyouDays && hoken[rec].IS_GAIRAI() && (hoken[hoken[rec].OYA_REC()].OYA_ID3() == HokenDefined.NAIYAKU)
                        && HOKEN_NOT_EXIST(SBL_SEARCH_1_BY_LC(rec, 5837, 6)) && HOKEN_NOT_EXIST(SIsuCode))
                      || IsKouseishinTazai
                      || IsYakuzai40);
                SET_NUM(ref IsPharmacistKanri, true);
                HOKEN_END_IF();
            }
            else
            {
                // Before H2604 only the count rule applies, without the SIsuCode,
                // IsKouseishinTazai and IsYakuzai40 terms.
                HOKEN_IF((zaiCnt >= teikyouDays && hoken[rec].IS_GAIRAI() && (hoken[hoken[rec].OYA_REC()].OYA_ID3() == HokenDefined.NAIYAKU)
                        && HOKEN_NOT_EXIST(SBL_SEARCH_1_BY_LC(rec, 5837, 6))));
                SET_NUM(ref IsPharmacistKanri, true);
                HOKEN_END_IF();
            }

            HOKEN_IF((IsPharmacistKanri));

            HOKEN_IF(CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), HokenDefined.H2804_START_DATE, HokenDefined.KEISAN_END_DATE));
            HOKEN_IF(IsKouseishinTazai);

            // Splits the total multiplied by TOUYAKU_DAYS into the 1510 part (KouseishinTen) and
            // the rest (OtherTen). With 14 days and TOUCH_TOUYAKU_RYOU values of 20 and 8, zenTen
            // is 280 and KouseishinTen is 112, so OtherTen is 168.
            if (HO_FLAG())
            {
                int zenTen = (int)(TOUCH_TOUYAKU_RYOU(TENsum_decimal) * hoken[rec].TOUYAKU_DAYS());
                int KouseishinTen = (int)(TOUCH_TOUYAKU_RYOU(Kousei_KouShikkan_Shika_Tensuu) * hoken[rec].TOUYAKU_DAYS());
                int OtherTen = 0;
                // Recounts with 16712 to 16715 added to the second list. Only result decides
                // IskakaruArea here, but zaiCnt and yakuzaiTen are overwritten as well.
                COUNT_SUM_LC_YAKUZAI(HokenDefined.R_1RAIIN, new UInt32[] { 134, 0 }, new UInt32[] { 5806, 990, 16712, 16713, 16714, 16715, 0 }, 32,
                                out zaiCnt, out yakuzaiTen, HokenDefined.SANZAI_KONGOU,
                                new uint[] { 2, 4, 5, 0 }, new uint[] { 5809, 0 }, new uint[] { 5836, 5837, 0 }, out result, 20.5, new uint[] { (UInt32)HokenDefined.NAIYAKU, 0 }, null);

                if (result >= teikyouDays)
                {
                    IskakaruArea = true;
                }

                // When SBL_KOUSEISHIN_CALCTOKYO is set and IskakaruArea holds, OtherTen is instead
                // taken from the decimal difference before multiplying. TENsum_org is then rebuilt
                // from the two parts.
                if (SBLBaseHP_HKS201804.GS201804.SBL_KOUSEISHIN_CALCTOKYO == 0 || !IskakaruArea)
                {
                    OtherTen = (zenTen - KouseishinTen);
                }
                else
                {
                    OtherTen = (int)(TOUCH_TOUYAKU_RYOU(TENsum_decimal - Kousei_KouShikkan_Shika_Tensuu) * hoken[rec].TOUYAKU_DAYS());
                    SET_NUM(ref TENsum_org, OtherTen + KouseishinTen);
                }

                int OtherTenBefore = OtherTen;

                // OtherTen is scaled by 0.9 only under IskakaruArea with NAIYAKU on the OYA_REC
                // record. KouseishinTen is scaled by Genkaritsu in every case; for example, 112 ×
                // 0.8 = 89.6 before r45.
                if (IskakaruArea && hoken[hoken[rec].OYA_REC()].OYA_ID3() == HokenDefined.NAIYAKU)
                {
                    //集計値*0.9
                    OtherTen = r45(OtherTen * 0.9);
                }

                int KouseishinTenAfter = r45(KouseishinTen * Genkaritsu);
                TENsum = OtherTen + KouseishinTenAfter;
                // Outside Hoken7Mode, each part that changed gets its own MAKE_TOTAL_ORIGINAL info
                // record holding the after and before values. TENsum and cnt are then zeroed, so
                // the later TOTAL_TOYAKU_YAKU step builds nothing. If both parts changed, the
                // second info record receives cnt 0.
                if (IskakaruArea && !HokenDefined.Hoken7Mode)
                {
                    // 薬剤分に差が出た場合
                    if (KouseishinTen != KouseishinTenAfter)
                    {
                        MAKE_TOTAL_ORIGINAL(HokenDefined.R_1SHOHOU, new UInt32[] { 134, 135, 137, 139, 140, 144, 145, 0 }, HokenDefined.CM_KASAN, HokenDefined.TOTAL_KOUSEISHIN_TAZAI_INFO, cnt, KouseishinTenAfter, KouseishinTen);

                        TENsum = 0;
                        cnt = 0;
                    }

                    // 調剤料分に差が出た場合
                    if (OtherTen != OtherTenBefore)
                    {
                        MAKE_TOTAL_ORIGINAL(HokenDefined.R_1SHOHOU, new UInt32[] { 134, 135, 137, 139, 140, 144, 145, 0 }, HokenDefined.CM_KASAN, HokenDefined.TOTAL_7_TAZAI_INFO, cnt, OtherTen, OtherTenBefore);

                        TENsum = 0;
                        cnt = 0;

                        // Under SBL_KOUSEISHIN_CALCTOKYO, the TOTAL_7_TAZAI_INFO totals are
                        // corrected with factor 0.9. The scope is R_CAL_1M when
                        // SBL_YAKUZAI_TOTAL_MONTH is 1, otherwise R_1RAIIN.
                        HOKEN_IF(SBLBaseHP_HKS201804.GS201804.SBL_KOUSEISHIN_CALCTOKYO == 1);
                        int rectype7 = (HokenDefined.GS.SBL_YAKUZAI_TOTAL_MONTH == 1) ? HokenDefined.R_CAL_1M : HokenDefined.R_1RAIIN;
                        GENGAKU_TOTALREC_HOSEI(rectype7, new UInt32[] { (UInt32)HokenDefined.CM_KASAN, 0 }, new UInt32[] { (UInt32)HokenDefined.TOTAL_7_TAZAI_INFO, 0 }, 0.9);

                        HOKEN_END_IF();

                    }
                }
                else if (IskakaruArea && HokenDefined.Hoken7Mode && SBLBaseHP_HKS201804.GS201804.SBL_KOUSEISHIN_CALCTOKYO == 1 && (OtherTen != OtherTenBefore))
                {
                    // In Hoken7Mode, existing TOTAL_7_TAZAI_INFO records hold the before value in
                    // genka and the after value in id_14. Adding the current pair lets OtherTen
                    // absorb rounding, so r45(sumBefore × 0.9) equals sumAfter. For example, if
                    // r45 gives 135 while sumAfter is 136, OtherTen drops by 1.
                    Array lcArray = new int[10];
                    int cntTotal7info = SBL_SEARCH_BY_CODE(rec, HokenDefined.CM_KASAN, HokenDefined.TOTAL_7_TAZAI_INFO, -1, 5, 0, 0, 0, 208, 0, 0, 0, 0, 0, ref lcArray);
                    int sumBefore = 0, sumAfter = 0;
                    for (int i = 0; i < cntTotal7info; i++)
                    {
                        SIsuCode = Convert.ToInt32(lcArray.GetValue(i));
                        sumBefore += (int)hoken[SIsuCode].genka;
                        sumAfter += (int)hoken[SIsuCode].id_14;
                    }

                    sumBefore += OtherTenBefore;
                    sumAfter += OtherTen;

                    int jouzai_Hosei = r45(sumBefore * 0.9);
                    if (jouzai_Hosei != sumAfter)
                    {
                        OtherTen = OtherTen + (jouzai_Hosei - sumAfter);
                        TENsum = OtherTen + KouseishinTenAfter;
                    }
                    // The new info record is created with 0 and 0, then receives the before value
                    // and the adjusted after value directly, so the next call can include it in
                    // its sums.
                    int totalRec = MAKE_TOTAL_ORIGINAL(HokenDefined.R_1SHOHOU, new UInt32[] { 134, 135, 137, 139, 140, 144, 145, 0 }, HokenDefined.CM_KASAN, HokenDefined.TOTAL_7_TAZAI_INFO, cnt, 0, 0);
                    hoken[totalRec].genka = OtherTenBefore;
                    hoken[totalRec].id_14 = OtherTen;
                }

                // Debug output only; it writes into the item for rec and changes no totals.
                // otherTenBefore stays 0 unless OtherTen changed, and genzanTen is the amount
                // KouseishinTen lost.
                var dbgInfo = GetKouseishinDbgInfo(rec, 1510);
                if (HokenDefined.GB01.GB_HOKENDISKOUT_SWITCH == 1 && dbgInfo != null && KouseishinTen != 0)
                {
                    var dbgItem = dbgInfo.GetItem(rec);
                    dbgItem.kouseishinTenBefore = KouseishinTen;
                    dbgItem.kouseishinTen = KouseishinTenAfter;
                    dbgItem.otherTen = OtherTen;
                    dbgItem.otherTenBefore = 0;
                    if (OtherTen != OtherTenBefore)
                        dbgItem.otherTenBefore = OtherTenBefore;
                    dbgItem.genzanTen = KouseishinTen - KouseishinTenAfter;
                    dbgItem.nisuu = hoken[rec].TOUYAKU_DAYS();
                }
            }
            HOKEN_ELSE();
            // Without the 1510 split, Genkaritsu applies to the whole sum. The int cast drops the
            // fraction of tensum2_decimal before multiplying: 12.7 becomes 12, and 12 × 14 × 0.9 =
            // 151.2 goes to r45.
            SET_NUM(ref TENsum, r45((int)tensum2_decimal * hoken[rec].TOUYAKU_DAYS() * Genkaritsu));
            HOKEN_END_IF();
            HOKEN_ELSE();
            SET_NUM(ref TENsum, r45((int)tensum2_decimal * hoken[rec].TOUYAKU_DAYS() * Genkaritsu));
            HOKEN_END_IF();

            // Tells the booking step to use MAKE_TOTAL_ORIGINAL with TENsum_org.
            SET_NUM(ref totalFlag, HokenDefined.TRUE);
            HOKEN_ELSE();
            // Without IsPharmacistKanri no multiplier applies, and truncation comes after
            // multiplying: 12.7 × 14 = 177.8 gives 177.
            SET_NUM(ref TENsum, (int)(tensum2_decimal * hoken[rec].TOUYAKU_DAYS()));
            HOKEN_END_IF();

            // When TEN is nonzero, the monthly cap is TEN times the day count, limited to 30 days.
            // With TEN 102 and 20 days the cap is 2040. If GAZO_MAX, the month's sum of the three
            // TOTAL_ codes, is 1900 and TENsum is 300, TENsum becomes 140; at a GAZO_MAX of 2040
            // or more it becomes 0.
            HOKEN_IF(!(TEN == 0));
            SET_NUM(ref SUBYAKU, System.Math.Min(COUNT_SHINRYOU_DAYS(), 30));
            COUNT_SUM_CODE(HokenDefined.R_CAL_1M, new uint[] { (uint)HokenDefined.CM_KASAN, (uint)HokenDefined.CM_KASAN, (uint)HokenDefined.CM_KASAN, 0 },
                new uint[] { (uint)HokenDefined.TOTAL_TOYAKU_YAKU, (uint)HokenDefined.TOTAL_CHUSHA_YAKU, (uint)HokenDefined.TOTAL_CHUSHA_YAKU2, 0 }, out sumCnt, out GAZO_MAX);
            HOKEN_IF(GAZO_MAX >= TEN * SUBYAKU);
            SET_NUM(ref TENsum, 0);
            HOKEN_ELSE_IF((GAZO_MAX + TENsum >= TEN * SUBYAKU));
            SET_NUM(ref TENsum, TEN * SUBYAKU - GAZO_MAX);
            HOKEN_END_IF();
            HOKEN_END_IF();

            // A zero total gets a zero count.
            HOKEN_IF(TENsum == 0);
            SET_NUM(ref cnt, 0);
            HOKEN_END_IF();

            // IskakaruArea outside Hoken7Mode falls to the MAKE_TOTAL_INT branch, where TENsum is
            // often already 0 from the info records. For the 1510 split from H2804 no GENGAKU
            // correction runs, because the split already applied the factors. Otherwise the total
            // is corrected with Genkaritsu.
            HOKEN_IF(totalFlag != 0 && TENsum != 0 && (!IskakaruArea || HokenDefined.Hoken7Mode));
            MAKE_TOTAL_ORIGINAL(HokenDefined.R_1SHOHOU, new UInt32[] { 134, 135, 137, 139, 140, 144, 145, 0 },
                HokenDefined.CM_KASAN, HokenDefined.TOTAL_TOYAKU_YAKU, cnt, TENsum, TENsum_org);
            HOKEN_IF(CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), HokenDefined.H2804_START_DATE, HokenDefined.KEISAN_END_DATE) && IsKouseishinTazai);
            HOKEN_ELSE();
            int rectype = (HokenDefined.GS.SBL_YAKUZAI_TOTAL_MONTH == 1) ? HokenDefined.R_CAL_1M : HokenDefined.R_1RAIIN;    // 月集計が有効なら R_CAL_1M を、無効なら R_1RAIIN
            GENGAKU_TOTALREC_HOSEI(rectype, new UInt32[] { (UInt32)HokenDefined.CM_KASAN, 0 }, new UInt32[] { (UInt32)HokenDefined.TOTAL_TOYAKU_YAKU, 0 }, Genkaritsu);
            HOKEN_END_IF();
            HOKEN_ELSE();
            HOKEN_IF(!(TENsum == 0));
            MAKE_TOTAL_INT(HokenDefined.R_1SHOHOU, new UInt32[] { 134, 135, 137, 139, 140, 144, 145, 0 },
                HokenDefined.CM_KASAN, HokenDefined.TOTAL_TOYAKU_YAKU, cnt, TENsum);
            HOKEN_END_IF();
            HOKEN_END_IF();

            // Same pattern as the SONOTAZAITAKU branch, booked as TOTAL_KENSA3_YAKU.
            HOKEN_ELSE_IF(HokenDefined.KENSAMIN <= hoken[rec].OYA_ID3() && !(hoken[rec].OYA_ID3() > HokenDefined.KENSAMAX));
            HOKEN_IF((HokenDefined.GS.SBL_YAKUZAI_TOTAL_SAMEPARENT == 1) && bLastShohou);
            SET_NUM(ref TENsum_decimal, dsumAdjusted);
            HOKEN_END_IF();
            HOKEN_IF(TENsum_decimal > 1.5m);
            MAKE_TOTAL_INT(HokenDefined.R_1SHOHOU, new UInt32[] { 134, 135, 137, 139, 140, 144, 145, 0 },
                HokenDefined.CM_KASAN, HokenDefined.TOTAL_KENSA3_YAKU, cnt, R5SHA6NYU(TENsum_decimal));
            HOKEN_END_IF();

            // Same pattern, booked as TOTAL_GA_YAKU.
            HOKEN_ELSE_IF(HokenDefined.GAZOUMIN <= hoken[rec].OYA_ID3() && !(hoken[rec].OYA_ID3() > HokenDefined.GAZOUMAX));
            HOKEN_IF((HokenDefined.GS.SBL_YAKUZAI_TOTAL_SAMEPARENT == 1) && bLastShohou);
            SET_NUM(ref TENsum_decimal, dsumAdjusted);
            HOKEN_END_IF();
            HOKEN_IF(TENsum_decimal > 1.5m);
            MAKE_TOTAL_INT(HokenDefined.R_1SHOHOU, new UInt32[] { 134, 135, 137, 139, 140, 144, 145, 0 },
                HokenDefined.CM_KASAN, HokenDefined.TOTAL_GA_YAKU, cnt, R5SHA6NYU(TENsum_decimal));
            HOKEN_END_IF();

            // Plain C#, evaluated before the next HOKEN_ELSE_IF whichever branch matched; it can
            // also overwrite yakuzaiTen and chushaSum. It requires TENTEKI or ZYOUMYAKU, 7001 or
            // 7003, and 8001. The SUM_CHUSHA_YAKU_CC_ROUJIN result must also exceed 500.
            bool isRoujinChusha = false;
            if ((hoken[rec].OYA_ID3() == HokenDefined.TENTEKI
                    || hoken[rec].OYA_ID3() == HokenDefined.ZYOUMYAKU)
                && (HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 7001, 6, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC))
                    || HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 7003, 6, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC)))
                && HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 8001, 6, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC)))
            {
                isRoujinChusha = (chushaSum = SUM_CHUSHA_YAKU_CC_ROUJIN(new uint[] { 1132, 1133, 0 }, out yakuzaiTen)) > 500;
            }

            HOKEN_ELSE_IF(isRoujinChusha);
            // Scales yakuzaiTen to the share 500/chushaSum: 300 points of a 750 sum give 200
            // before TOUCH_TOUYAKU_RYOU. The > 500 test keeps the divisor nonzero.
            SET_NUM(ref TENsum, TOUCH_TOUYAKU_RYOU(yakuzaiTen * 500.0 / chushaSum));
            HOKEN_IF(TENsum == 0);
            SET_NUM(ref cnt, 0);
            HOKEN_END_IF();

            HOKEN_IF((TENsum != 0));
            // Built per day under TOTAL_CHUSHA_YAKU2, with 1132 and 1133 as the second list. The
            // cap sums include this code too.
            MAKE_TOTAL_LOGIC(HokenDefined.R_1DAY, new UInt32[] { 134, 135, 137, 139, 140, 144, 145, 0 },
            new UInt32[] { 1132, 1133, 0 },
            HokenDefined.CM_KASAN, HokenDefined.TOTAL_CHUSHA_YAKU2, cnt, TENsum);
            HOKEN_END_IF();

            HOKEN_ELSE_IF(HokenDefined.CHUSHAMIN <= hoken[rec].OYA_ID3() && !(hoken[rec].OYA_ID3() > HokenDefined.CHUSHAMAX));
            // Starts from the truncated tensum2_decimal. rtype sets the scope of the SAMEPARENT
            // sum and stays 0 when no rule applies.
            SET_NUM(ref TENsum, (int)tensum2_decimal);
            SET_NUM(ref rtype, 0);
            // With 1133, 1135 or 1138, rtype is R_NYUIN_REC or R_GAIRAI_REC. R_SAME_HOKEN2 or
            // R_SAME_HOKEN3 is ORed in when CheckHokenChigai returns 1 or 2. With only 1131 or
            // 1132 under IS_NYUIN, rtype is R_NYUIN_REC unless SBL_CHUSYA_YAKUZAI_NOMATOME is
            // nonzero.
            HOKEN_IF((HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 1133, 6, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC))
            || HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 1135, 6, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC))
            || HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 1138, 6, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC))));
            HOKEN_IF(hoken[rec].IS_NYUIN());

            SET_NUM(ref rtype, HokenDefined.R_NYUIN_REC);
            HOKEN_ELSE();
            SET_NUM(ref rtype, HokenDefined.R_GAIRAI_REC);
            HOKEN_END_IF();

            HOKEN_IF(CheckHokenChigai(rec) == 1);
            SET_NUM(ref rtype, rtype | HokenDefined.R_SAME_HOKEN2);
            HOKEN_ELSE_IF(CheckHokenChigai(rec) == 2);
            SET_NUM(ref rtype, rtype | HokenDefined.R_SAME_HOKEN3);
            HOKEN_END_IF();
            HOKEN_ELSE_IF(hoken[rec].IS_NYUIN()
                    && ((HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 1131, 6, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC))
                    || HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 1132, 6, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC)))));
            HOKEN_IF(HokenDefined.GS.SBL_CHUSYA_YAKUZAI_NOMATOME == 0);
            SET_NUM(ref rtype, HokenDefined.R_NYUIN_REC);
            HOKEN_END_IF();
            HOKEN_END_IF();

            // Dates up to H10_START_DATE disable the grouping by clearing rtype.
            HOKEN_IF(CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), 0, HokenDefined.H10_START_DATE));
            SET_NUM(ref rtype, 0);
            HOKEN_END_IF();

            HOKEN_IF(rtype);
            if (HO_FLAG())
            {
                // Sums the records sharing rec's OYA_ID3 and OYA_NCODE within rtype into
                // sameParent_decimal. The outputs also overwrite sumCnt and tensum2_decimal.
                SBL_COUNT_SUM_LC_DECIMAL_SAMEPARENT(rec, new uint[] { 134, 135, 137, 139, 140, 144, 145, 0 },
                            new int[] { hoken[rec].GET_OYA_ID3(), 0 }, new int[] { (int)hoken[rec].GET_OYA_NCODE(), 0 },
                            2, 4, 0, 0, 0, 208, rtype, out sumCnt, out sameParent_decimal, out tensum2_decimal);
            }

            // Books only the increase this record adds to the rounded group total. With 3.2
            // already in the group and 1.6 here, TENsum is TOUCH_TOUYAKU_RYOU(4.8) minus
            // TOUCH_TOUYAKU_RYOU(3.2).
            SET_NUM(ref TENsum, TOUCH_TOUYAKU_RYOU(TENsum_decimal + sameParent_decimal) - TOUCH_TOUYAKU_RYOU(sameParent_decimal));


            HOKEN_END_IF();

            // Same monthly cap as in the NAIHUKUMIN branch, applied to this TENsum.
            HOKEN_IF(!(TEN == 0));
            SET_NUM(ref SUBYAKU, System.Math.Min(COUNT_SHINRYOU_DAYS(), 30));
            COUNT_SUM_CODE(HokenDefined.R_CAL_1M, new uint[] { (uint)HokenDefined.CM_KASAN, (uint)HokenDefined.CM_KASAN, (uint)HokenDefined.CM_KASAN, 0 },
                new uint[] { (uint)HokenDefined.TOTAL_TOYAKU_YAKU, (uint)HokenDefined.TOTAL_CHUSHA_YAKU, (uint)HokenDefined.TOTAL_CHUSHA_YAKU2, 0 }, out sumCnt, out GAZO_MAX);
            HOKEN_IF(GAZO_MAX >= TEN * SUBYAKU);
            SET_NUM(ref TENsum, 0);
            HOKEN_ELSE_IF((GAZO_MAX + TENsum >= TEN * SUBYAKU));
            SET_NUM(ref TENsum, TEN * SUBYAKU - GAZO_MAX);
            HOKEN_END_IF();
            HOKEN_END_IF();

            HOKEN_IF(TENsum == 0);
            SET_NUM(ref cnt, 0);
            HOKEN_END_IF();

            HOKEN_IF(!(TENsum == 0));
            MAKE_TOTAL_INT(HokenDefined.R_1SHOHOU, new UInt32[] { 134, 135, 137, 139, 140, 144, 145, 0 },
                HokenDefined.CM_KASAN, HokenDefined.TOTAL_CHUSHA_YAKU, cnt, TENsum);
            HOKEN_ELSE();
            // With nothing to book, rec is flagged total_no_taishou directly under HO_FLAG().
            if (HO_FLAG()) hoken[rec].status.total_no_taishou = 1;
            HOKEN_END_IF();

            // When rec's status has HO_MUKOU, later records are redirected. Each found record
            // after rec in CHUSHAMIN..CHUSHAMAX that is not a CM_KASAN record is passed to
            // RedirectLogicHP once for each logic whose result has HO_HYOUKA.
            HOKEN_IF(!((CK_HOKEN_REC_STATUS(rec) & HokenDefined.HO_MUKOU) == 0));
            if (HO_FLAG())
            {
                // foundRecs starts with 10 slots and is passed by ref.
                Array foundRecs = new int[10];
                uint[] lcs = { 134, 135, 137, 139, 140, 144, 145, 0 };

                for (int foundCount = SBL_SEARCH_BY_LC_ARRAY(rec, lcs, 5, 0, 0, 0, 0, 0, 0, 0, 0, 0, ref foundRecs), SbI = 0; SbI < foundCount; SbI++)
                {
                    SIsuCode = Convert.ToInt32(foundRecs.GetValue(SbI));
                    if (SIsuCode > rec
                            && (HokenDefined.CHUSHAMIN <= hoken[SIsuCode].OYA_ID3() && hoken[SIsuCode].OYA_ID3() <= HokenDefined.CHUSHAMAX)
                            && SHOCHI_ID3(SIsuCode) != HokenDefined.CM_KASAN)
                    {
                        // The bound GetLength(0) - 1 skips the trailing 0 of lcs.
                        for (int SbK = 0; SbK < lcs.GetLength(0) - 1; SbK++)
                        {
                            uint SbJ = (uint)lcs.GetValue(SbK);
                            if (HOKEN_EXIST(SBL_SEARCH_1_BY_LC(SIsuCode, SbJ, 8)) && (GETRONRIKEKKA(SIsuCode, SbJ) & HokenDefined.HO_HYOUKA) != 0)
                            {
                                RedirectLogicHP(PHALGO_STRUCT(), SIsuCode, (int)logic, (int)SbJ);
                            }
                        }
                    }
                }
            }
            HOKEN_END_IF();

            HOKEN_ELSE_IF(HokenDefined.SHOCHIMIN <= hoken[rec].OYA_ID3() && !(hoken[rec].OYA_ID3() > HokenDefined.SHOCHIMAX));
            HOKEN_IF((HokenDefined.GS.SBL_YAKUZAI_TOTAL_SAMEPARENT == 1) && bLastShohou);
            SET_NUM(ref TENsum_decimal, dsumAdjusted);
            HOKEN_END_IF();
            HOKEN_IF(TENsum_decimal > 1.5m);
            MAKE_TOTAL_INT(HokenDefined.R_1SHOHOU, new UInt32[] { 134, 135, 137, 139, 140, 144, 145, 0 },
                HokenDefined.CM_KASAN, HokenDefined.TOTAL_SHOCHI_YAKU, cnt, R5SHA6NYU(TENsum_decimal));
            HOKEN_END_IF();

            HOKEN_ELSE_IF(HokenDefined.RIGAKUMIN <= hoken[rec].OYA_ID3() && !(hoken[rec].OYA_ID3() > HokenDefined.RIGAKUMAX));
            HOKEN_IF((HokenDefined.GS.SBL_YAKUZAI_TOTAL_SAMEPARENT == 1) && bLastShohou);
            SET_NUM(ref TENsum_decimal, dsumAdjusted);
            HOKEN_END_IF();
            HOKEN_IF(TENsum_decimal > 1.5m);
            MAKE_TOTAL_INT(HokenDefined.R_1SHOHOU, new UInt32[] { 134, 135, 137, 139, 140, 144, 145, 0 },
                HokenDefined.CM_KASAN, HokenDefined.TOTAL_RI_YAKU, cnt, R5SHA6NYU(TENsum_decimal));
            HOKEN_END_IF();

            HOKEN_ELSE_IF(HokenDefined.SEISHINMIN <= hoken[rec].OYA_ID3() && !(hoken[rec].OYA_ID3() > HokenDefined.SEISHINMAX));
            HOKEN_IF((HokenDefined.GS.SBL_YAKUZAI_TOTAL_SAMEPARENT == 1) && bLastShohou);
            SET_NUM(ref TENsum_decimal, dsumAdjusted);
            HOKEN_END_IF();
            HOKEN_IF(TENsum_decimal > 1.5m);
            MAKE_TOTAL_INT(HokenDefined.R_1SHOHOU, new UInt32[] { 134, 135, 137, 139, 140, 144, 145, 0 },
                HokenDefined.CM_KASAN, HokenDefined.TOTAL_SEISHIN_YAKU, cnt, R5SHA6NYU(TENsum_decimal));
            HOKEN_END_IF();

            HOKEN_ELSE_IF(HokenDefined.SHUJYUTUMIN <= hoken[rec].OYA_ID3() && !(hoken[rec].OYA_ID3() > HokenDefined.SHUJYUTUMAX));
            HOKEN_IF((HokenDefined.GS.SBL_YAKUZAI_TOTAL_SAMEPARENT == 1) && bLastShohou);
            SET_NUM(ref TENsum_decimal, dsumAdjusted);
            HOKEN_END_IF();
            HOKEN_IF(TENsum_decimal > 1.5m);
            // MAKE_TOTAL takes a double, hence the cast of the rounded decimal.
            MAKE_TOTAL(HokenDefined.R_1SHOHOU, new UInt32[] { 134, 135, 137, 139, 140, 144, 145, 0 },
                HokenDefined.CM_KASAN, HokenDefined.TOTAL_OPE_YAKU, cnt, (double)R5SHA6NYU(TENsum_decimal));
            HOKEN_END_IF();

            HOKEN_ELSE_IF(HokenDefined.YUKETUMIN <= hoken[rec].OYA_ID3() && !(hoken[rec].OYA_ID3() > HokenDefined.YUKETUMAX));
            HOKEN_IF((HokenDefined.GS.SBL_YAKUZAI_TOTAL_SAMEPARENT == 1) && bLastShohou);
            SET_NUM(ref TENsum_decimal, dsumAdjusted);
            HOKEN_END_IF();
            HOKEN_IF(TENsum_decimal > 1.5m);
            MAKE_TOTAL_INT(HokenDefined.R_1SHOHOU, new UInt32[] { 134, 135, 137, 139, 140, 144, 145, 0 },
                HokenDefined.CM_KASAN, HokenDefined.TOTAL_YU_YAKU, cnt, R5SHA6NYU(TENsum_decimal));
            // For YUKETU at or below 1.5, a level-6 140 record whose SHOCHI_NCODE is 1000 is
            // settled through SBL_SANTEI with point 0 instead of a total.
            HOKEN_ELSE();
            SIsuCode = SBL_SEARCH_1_BY_LC(rec, 140, 6);
            HOKEN_IF(HOKEN_EXIST(SIsuCode) && hoken[SIsuCode].SHOCHI_NCODE() == 1000);
            SBL_SANTEI(SIsuCode, rec, 140, 0, 1);
            HOKEN_END_IF();
            HOKEN_END_IF();

            HOKEN_ELSE_IF(HokenDefined.GIBUSUMIN <= hoken[rec].OYA_ID3() && !(hoken[rec].OYA_ID3() > HokenDefined.GIBUSUMAX));
            HOKEN_IF((HokenDefined.GS.SBL_YAKUZAI_TOTAL_SAMEPARENT == 1) && bLastShohou);
            SET_NUM(ref TENsum_decimal, dsumAdjusted);
            HOKEN_END_IF();
            HOKEN_IF(TENsum_decimal > 1.5m);
            MAKE_TOTAL_INT(HokenDefined.R_1SHOHOU, new UInt32[] { 134, 135, 137, 139, 140, 144, 145, 0 },
                HokenDefined.CM_KASAN, HokenDefined.TOTAL_GIB_YAKU, cnt, R5SHA6NYU(TENsum_decimal));
            HOKEN_END_IF();

            HOKEN_ELSE_IF(HokenDefined.MASUIMIN <= hoken[rec].OYA_ID3() && !(hoken[rec].OYA_ID3() > HokenDefined.MASUIMAX));
            HOKEN_IF((HokenDefined.GS.SBL_YAKUZAI_TOTAL_SAMEPARENT == 1) && bLastShohou);
            SET_NUM(ref TENsum_decimal, dsumAdjusted);
            HOKEN_END_IF();
            HOKEN_IF(TENsum_decimal > 1.5m);
            MAKE_TOTAL_INT(HokenDefined.R_1SHOHOU, new UInt32[] { 134, 135, 137, 139, 140, 144, 145, 0 },
                HokenDefined.CM_KASAN, HokenDefined.TOTAL_MASUI_YAKU, cnt, R5SHA6NYU(TENsum_decimal));
            HOKEN_END_IF();

            // HOUSHARYO builds its total without the 1.5 threshold, whatever TENsum_decimal is.
            HOKEN_ELSE_IF(hoken[rec].OYA_ID3() == HokenDefined.HOUSHARYO);
            HOKEN_IF((HokenDefined.GS.SBL_YAKUZAI_TOTAL_SAMEPARENT == 1) && bLastShohou);
            SET_NUM(ref TENsum_decimal, dsumAdjusted);
            HOKEN_END_IF();
            MAKE_TOTAL_INT(HokenDefined.R_1SHOHOU, new UInt32[] { 134, 135, 137, 139, 140, 144, 145, 0 },
                HokenDefined.CM_KASAN, HokenDefined.TOTAL_HOUSHA_YAKU, cnt, R5SHA6NYU(TENsum_decimal));

            HOKEN_ELSE();
            // Any OYA_ID3 not matched above is settled through SBL_SANTEI, using rec's
            // MASTER_TEN_D rounded by R4SHA5NYU.
            SBL_SANTEI(rec, rec, logic, R4SHA5NYU(hoken[rec].MASTER_TEN_D()), 1);
            HOKEN_END_IF();
        }

        /// <summary>
        /// Returns id_13 of the record that LOCATE_KUSURI finds with the same query isMayakuTaishou
        /// uses. It returns 0 when HO_FLAG() is false or nothing is found. The result becomes cnt,
        /// which multiplies GETTEN_CODE and is stored as COUNT.
        /// </summary>
        private int COUNT_MAYAKU_SHOHOU_KAISUU()
        {
            int ret = 0;

            if (!HO_FLAG()) return ret;

            int SIsuCode = LOCATE_KUSURI(HokenDefined.R_1SHOHOU, new UInt32[] { hoken[rec].GET_OYA_ID3(), 0 }
                                    , HokenDefined.MA_YAKU | HokenDefined.KAKUSEIZAI | HokenDefined.DOKUYAKU | HokenDefined.KOU_SEISHIN, new uint[] { 5851, 0 });
            if (HOKEN_NOT_EXIST(SIsuCode)) return 0;

            return (int)hoken[SIsuCode].id_13;

        }

        /// <summary>
        /// Walks the records sharing SHOCHI_ID3 and SHOCHI_NCODE with to, the record OYA_REC()
        /// returns. Sums above 1.5 go into tensum, and every record's TOTALREC value goes into
        /// tensum2. bLastShohou ends true only if to qualified and no qualifying larger index
        /// followed it in search order. dsumAdjusted is then corrected so the rounded parts match
        /// R5SHA6NYU(tensum): for example, 7 + 4 against 10 gives 3.
        /// </summary>
        private decimal SBL_COUNT_SUM_LC_SAMEPARENT(int rec, out bool bLastShohou, out decimal dsumAdjusted)
        {
            // lca starts with 5 slots and is passed by ref to the search.
            Array lca = new int[5];
            int to = hoken[rec].OYA_REC();

            decimal dsum;
            decimal tensum = 0;
            decimal tensum2 = 0;

            // Outputs are reset first, so with no found record the caller sees false and 0.
            bLastShohou = false;
            dsumAdjusted = 0;

            int cnt = SBL_SEARCH_BY_CODE(to, hoken[to].SHOCHI_ID3(), hoken[to].SHOCHI_NCODE(),
                    -1, 5, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0, ref lca);

            for (int index = 0; index < cnt; index++)
            {
                int konnyu = Convert.ToInt32(lca.GetValue(index));
                int konnyuCnt;
                decimal dsum1, dsum2;

                SBL_COUNT_SUM_LC_DECIMAL2(konnyu, new uint[] { 134, 135, 137, 139, 140, 144, 145, 0 }, 2, 6, 0, 0, 0, 0, 0, out konnyuCnt, out dsum1, out dsum2);
                // tensum2 gathers the value for every found record, not only those above 1.5.
                tensum2 += SBL_COUNT_SUM_LC_TOTALREC(konnyu);
                dsum = dsum1;

                if (dsum > 1.5m)
                {
                    tensum += dsum;
                    if (to == konnyu)
                    {
                        bLastShohou = true;
                        dsumAdjusted = dsum;
                    }
                    // A qualifying record after to cancels the flag again.
                    if (to < konnyu)
                    {
                        bLastShohou = false;
                    }
                }
            }

            if (bLastShohou && R5SHA6NYU(tensum2) + R5SHA6NYU(dsumAdjusted) != R5SHA6NYU(tensum))
            {
                dsumAdjusted = R5SHA6NYU(tensum) - R5SHA6NYU(tensum2);
            }
            return tensum;
        }

        /// <summary>
        /// グループでの小の集計      
        /// </summary>
        private decimal SBL_COUNT_SUM_LC_TOTALREC(int loc)
        {
            // Sums id_sum, through CovDecimal, over the level-6 records under loc for the logic
            // group. Only CM_KASAN records with SHOCHI_NCODE of 30000 or more count. With none
            // found it returns 0.
            Array lca = new int[5];
            int cnt = SBL_SEARCH_BY_LC_ARRAY(loc, new UInt32[] { 134, 135, 137, 139, 140, 144, 145, 0 }, 6, 0, 0, 0, 0, 0, 0, 0, 0, 0, ref lca);

            decimal total = 0;

            for (int index = 0; index < cnt; index++)
            {
                int lc = Convert.ToInt32(lca.GetValue(index));
                if (hoken[lc].SHOCHI_ID3() == HokenDefined.CM_KASAN
                    && hoken[lc].SHOCHI_NCODE() >= 30000)
                {
                    total += CovDecimal(hoken[lc].id_sum);
                }
            }
            return total;
        }
    }
}
