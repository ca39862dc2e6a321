/*
 * Works out, for the record at this.rec, which CM_KASAN entries to register under logic 1510
 * (CM_SHOHOU, CM_SHOHOU_NYUYOUJI, CM_CHOUKI and CM_GAIRAI_KOUHATSU_TAISEI1–3), with point values
 * from GETTEN_CODE chosen by calculation-date ranges. The class gives its identifying data (logic
 * list, past-read entries, start date, phase) through overrides and hands Init and CalcHP to its
 * base; the rules themselves are in CalcHP_Core. CalcHP_Core searches related records by LC or
 * code, keeps the hits in locals, and writes results into the shared hoken array and this.rec. Its
 * HOKEN_IF/HOKEN_ELSE_IF/HOKEN_ELSE/HOKEN_END_IF calls are plain method calls matched by call
 * order, so C# runs every statement between them; writes go through SET_NUM or are guarded by
 * HO_FLAG().
 */
using System.Windows.Forms;

using SailBoatLib;
using SBLBase;

namespace SBLogic
{
    /// <summary>
    /// The per-record state read and written here (this.rec, this.logic, hoken) comes from the base
    /// class, not from fields declared in this class.
    /// </summary>
    public class SBL1510HP_HKS202410 : SBLBase.SBLBaseHP_HKS202406, SBLBase.ISBLogicHP
    {
        /// <summary>
        /// Code number for the third CM_GAIRAI_KOUHATSU_TAISEI entry; the first two come from
        /// HokenDefined, while this one is supplied in this class.
        /// </summary>
        const int CM_GAIRAI_KOUHATSU_TAISEI3 = 355;

        /// <summary>
        /// Parsed by ParseMyLogic in GetLogicsHP; the 1510 here matches the logic number passed to
        /// the last CM_CHOUKI search in CalcHP_Core.
        /// </summary>
        string[] MyLogic = new string[] { "0-1510" };

        /// <summary>
        /// ReadPast returns this same array, not a copy; the six entries differ only in their fifth
        /// comma-separated field.
        /// </summary>
        string[] MyReadPast = new string[] { "1510,月,0,1,1510,0,0,0,1",
                "1510,月,0,1,1948,0,0,0,1",
                "1510,月,0,1,1058,0,0,0,1",
                "1510,月,0,1,1814,0,0,0,1",
                "1510,月,0,1,4136,0,0,0,1",
                "1510,月,0,1,4070,0,0,0,1" };

        short MySBPhase = SBLBase.HokenDefined.SBPHASE_DEFAULT;

        // コンストラクタ
        public SBL1510HP_HKS202410() { }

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
            return STARTDATE_202410;
        }

        public override short SBPhase()
        {
            return MySBPhase;
        }

        /// <summary>
        /// Only forwards to the base; the per-record rules of this class are in the CalcHP_Core
        /// override.
        /// </summary>
        public override void CalcHP(int AlgoHandle, int AlgoRec, int Algologic, int Algo_Hoken_if_buf)
        {
            base.CalcHP(AlgoHandle, AlgoRec, Algologic, Algo_Hoken_if_buf);
        }

        /// <summary>
        /// Results are not returned: they land in hoken entries through KASAN_CK,
        /// KASAN_CK_AND_SETLOC, SET_HOKEN_SEQ3 and SBL_SANTEI. Each registration is followed by
        /// this.rec = REC() under HO_FLAG(), so every later search starts from whatever record that
        /// call left current.
        /// </summary>
        protected override void CalcHP_Core()
        {
            // r and r2 change role several times: r is first a count threshold (7 or 8) and later
            // a record index, and r2 holds successive search hits and the location written back by
            // KASAN_CK_AND_SETLOC, so read each one against its latest assignment.
            int r = 0, r2 = 0, r_tougai = 0, r_tyoki = 0, r_mono = 0, r_m = 0, r_tensu = 0, r_if = 0, r_kousin_kasan = 0, r_high_cost = 0, r_kekkou_rikou = 0;
            float t_tougai_day;
            int tougai_days;
            bool no_ge_shou_flg = false, no_ge_shou_flg_m = false, kouseishin_flg = false, santei_flg = false;
            int kaikeihi_keijyou, gairai_kyukyu_flg;
            int kensabui = 0;
            uint lc_tougai = 0;
            int r_shohou;

            // r_tensu is filled only while HO_FLAG() is set and stays 0 otherwise; later only its
            // HO_HYOUKA bit is tested, and 0 makes that part of the gate pass.
            SET_NUM(ref r_tensu, (HO_FLAG() ? HokenDefined.SBLF.MI_SBL_GET_RONRI_KEKKA(PHALGO_STRUCT(), this.rec, this.logic) : 0));

            // Used only in the R_NYUIN_REC CM_CHOUKI path, where it adds R_SAME_HOKEN3 to the LC
            // 1948 search when the global check switch is 1 and CheckHokenChigai returns nonzero.
            bool hoken_kanri_flg = (HokenDefined.GS.SBL_CYOUZAIKIHON_KANRI_HOKEN_CHECK == 1 && CheckHokenChigai(this.rec) != 0);

            // ＨＰコードがあれば加算１は不要
            int hp_code_existence = SBL_SEARCH_1_BY_LC(this.rec, 14046, 5, 0, 0, 0, 0, 0, 0, 0, 0, 0);

            // 外来患者の場合のみ加算する
            HOKEN_IF(hoken[this.rec].IS_GAIRAI());

            HOKEN_IF(CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), HokenDefined.H9_START_DATE, HokenDefined.KEISAN_END_DATE));

            // If COUNT_SUM_LC_YAKUZAI2 throws, the catch repeats the count through
            // COUNT_SUM_LC_YAKUZAI with the same arguments, so kensabui is set by one or the other
            // before the threshold test.
            try
            {
                COUNT_SUM_LC_YAKUZAI2(HokenDefined.R_1RAIIN, new uint[] { 134, 0 }, new uint[] { 5806, 990, 0 },
                                      32, out tougai_days, out t_tougai_day, HokenDefined.SANZAI_KONGOU,
                                      new uint[] { 2, 4, 5, 0 },
                                      new uint[] { 5809, 0 },
                                      new uint[] { 5836, 5837, 0 },
                                      out kensabui, 20.5, new uint[] { (uint)HokenDefined.NAIYAKU, 0 }, null);
            }
            catch
            {
                COUNT_SUM_LC_YAKUZAI(HokenDefined.R_1RAIIN, new uint[] { 134, 0 }, new uint[] { 5806, 990, 0 },
                                      32, out tougai_days, out t_tougai_day, HokenDefined.SANZAI_KONGOU,
                                      new uint[] { 2, 4, 5, 0 },
                                      new uint[] { 5809, 0 },
                                      new uint[] { 5836, 5837, 0 },
                                      out kensabui, 20.5, new uint[] { (uint)HokenDefined.NAIYAKU, 0 }, (uint[])null);
            }

            HOKEN_IF(CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), HokenDefined.H12_START_DATE, HokenDefined.KEISAN_END_DATE));
            // Threshold that kensabui must reach for code 4: 7 from H12_START_DATE on, 8 before,
            // so a kensabui of 7 qualifies only in the later range.
            SET_NUM(ref r, 7);
            HOKEN_ELSE();
            SET_NUM(ref r, 8);
            HOKEN_END_IF();

            // Looks for LC 16708 and, if absent, for the
            // SAISHINMIN/NCODE_CHIIKIHOUKATU_SHINRYOU_KASAN code; from H2604_START_DATE on, a hit
            // from either search rules out code 4.
            r2 = SBL_SEARCH_1_BY_LC(this.rec, 16708, 5, 0, 0, 0, 0, 0, 0, 0, 0, 0);
            HOKEN_IF(HOKEN_NOT_EXIST(r2));
            SET_NUM(ref r2, SBL_SEARCH_1_BY_CODE(this.rec,
                                                     HokenDefined.SAISHINMIN, HokenDefined.NCODE_CHIIKIHOUKATU_SHINRYOU_KASAN, -1,
                                                     5, 0, 0, 0, 0, 0, 0, 0, 0, 0));
            HOKEN_END_IF();

            r_mono = SBL_SEARCH_1_BY_LC_SAME_DOCTOR(this.rec, 19128, 5, 0, 0, 0, 0, 0, 0, 0, 0, 0);

            // Picks the CM_SHOHOU code for r_if: code 4 (TEN_SHOHOU2) when kensabui reaches r and
            // either the date is before H2604_START_DATE or r2 found nothing; otherwise code 8
            // (TEN_SHOHOU2) when r_mono found LC 19128 for the same doctor; otherwise code 5. The
            // flags record the winner so the same code is written back after registration.
            HOKEN_IF(
                kensabui >= r && (CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), 0, HokenDefined.H2604_START_DATE) || HOKEN_NOT_EXIST(r2))
            );
            SET_NUM(ref r_if, (double)GETTEN_CODE(HokenDefined.CM_KASAN, HokenDefined.CM_SHOHOU, 4, (double)HokenDefined.TEN_SHOHOU2()));
            SET_NUM(ref no_ge_shou_flg, true);
            HOKEN_ELSE_IF(HOKEN_EXIST(r_mono));
            SET_NUM(ref r_if, (double)GETTEN_CODE(HokenDefined.CM_KASAN, HokenDefined.CM_SHOHOU, 8, (double)HokenDefined.TEN_SHOHOU2()));
            SET_NUM(ref no_ge_shou_flg, true);
            SET_NUM(ref no_ge_shou_flg_m, true);
            HOKEN_ELSE();
            SET_NUM(ref r_if, (double)GETTEN_CODE(HokenDefined.CM_KASAN, HokenDefined.CM_SHOHOU, 5, (double)HokenDefined.TEN_SHOHOU()));
            HOKEN_END_IF();
            // This HOKEN_ELSE pairs with the H9_START_DATE range test, not with the code-4/8/5
            // choice, so outside that range r_if comes from code 1.
            HOKEN_ELSE();
            SET_NUM(ref r_if, (double)GETTEN_CODE(HokenDefined.CM_KASAN, HokenDefined.CM_SHOHOU, 1, (double)HokenDefined.TEN_SHOHOU()));
            HOKEN_END_IF();

            // From H2610_START_DATE, a KouseishinyakuTazaiTouyo hit replaces whichever code was
            // chosen above with code 6, and kouseishin_flg makes code 6 the one written back.
            HOKEN_IF(CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), HokenDefined.H2610_START_DATE, HokenDefined.KEISAN_END_DATE));
            HOKEN_IF(KouseishinyakuTazaiTouyo(this.rec, SearchPeriod.Line, this.logic, KouseishinOption.c_2_1));
            SET_NUM(ref r_if, (double)GETTEN_CODE(HokenDefined.CM_KASAN, HokenDefined.CM_SHOHOU, 6, 20));
            SET_NUM(ref kouseishin_flg, true);
            HOKEN_END_IF();
            HOKEN_ELSE_IF(CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), HokenDefined.H2604_START_DATE, HokenDefined.H2610_START_DATE));

            HOKEN_END_IF();
            // From H2704_START_DATE, when LC 6349 is found and the first hit of the LC array has
            // TOUYAKU_DAYS of 30 or more, r_if is scaled by 0.4: for example 42 becomes
            // R4SHA5NYU(16.8).
            HOKEN_IF(CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), HokenDefined.H2704_START_DATE, HokenDefined.KEISAN_END_DATE));
            r2 = SBL_SEARCH_1_BY_LC_ARRAY(this.rec, new uint[] { 134, 135, 137, 139, 140, 144, 145, 0 },
                6, 0, 0, 0, 0, 0, 0, 0, 0, 0);
            HOKEN_IF(HOKEN_EXIST(SBL_SEARCH_1_BY_LC(this.rec, 6349, 6, 0, 0, 0, 0, 0, 0, 0, 0, 0)) && HOKEN_EXIST(r2) && TOUYAKU_DAYS(r2) >= 30);
            SET_NUM(ref r_if, R4SHA5NYU(r_if * 0.4));
            HOKEN_END_IF();
            HOKEN_END_IF();

            // Runs after the scaling, so from H2604_START_DATE an IS_GAIRAI record for which
            // UGAI_ONLY holds gets r_if 0 whatever was computed before.
            HOKEN_IF(CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), HokenDefined.H2604_START_DATE, HokenDefined.KEISAN_END_DATE));

            HOKEN_IF(IS_GAIRAI(this.rec) && UGAI_ONLY(this.rec));
            SET_NUM(ref r_if, 0);
            HOKEN_END_IF();
            HOKEN_END_IF();

            // These searches overwrite r and r2 for the registration gate: r2 is an existing
            // CM_SHOHOU entry in the R_SAME_SHINRYOUKA scope, r an LC 4112 hit, and r_kekkou_rikou
            // an LC 5907 hit.
            r2 = SBL_SEARCH_1_BY_CODE(this.rec, HokenDefined.CM_KASAN, HokenDefined.CM_SHOHOU, -1,
                5, 0, 0, 0, 0, HokenDefined.R_SAME_SHINRYOUKA, 0, 0, 0, 0);
            r = SBL_SEARCH_1_BY_LC(this.rec, 4112, 5,
                0, 0, 0, 0, HokenDefined.R_SAME_SHINRYOUKA | HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0);
            r_kekkou_rikou = SBL_SEARCH_1_BY_LC(this.rec, 5907, 6,
                0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 102, 102);

            // santei_flg records whether the gate below passed, so the write-back block is skipped
            // when nothing was registered.
            santei_flg = false;
            // Registers CM_SHOHOU at r_if when (r_tensu lacks HO_HYOUKA, MI_SBL_IS_VALID fails, or
            // r exists) and (there is no prior entry r2, or it has the same doctor, or its id_sum
            // is 0 or less) and r_kekkou_rikou is absent; KASAN_CK_AND_SETLOC then overwrites r2
            // with the location it used.
            HOKEN_IF(((r_tensu & HokenDefined.HO_HYOUKA) == 0 || !HokenDefined.SBLF.MI_SBL_IS_VALID(PHALGO_STRUCT(), this.rec) || HOKEN_EXIST(r)) && (!HOKEN_EXIST(r2) || hoken[this.rec].doctor == hoken[r2].doctor || hoken[r2].id_sum <= 0) && HOKEN_NOT_EXIST(r_kekkou_rikou));
            KASAN_CK_AND_SETLOC((int)(HokenDefined.R_1RAIIN | HokenDefined.R_SAME_DOCTOR | HokenDefined.R_SAME_SHINRYOUKA), 1,
                                            HokenDefined.CM_KASAN, HokenDefined.CM_SHOHOU, (long)r_if, ref r2);


            SET_NUM(ref santei_flg, true);
            if (HO_FLAG()) this.rec = REC();
            HOKEN_END_IF();

            // Writes back through SET_HOKEN_SEQ3_GETDENCD the code that produced r_if: 6 for the
            // KouseishinyakuTazaiTouyo case, 8 or 4 for the two no_ge_shou branches (only inside
            // the H9 range), else 5. r2 must still be the location from the registration above.
            HOKEN_IF(santei_flg);
            HOKEN_IF(kouseishin_flg);
            SET_HOKEN_SEQ3_GETDENCD(r2, 6);
            HOKEN_ELSE_IF(CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), HokenDefined.H9_START_DATE, HokenDefined.KEISAN_END_DATE) && no_ge_shou_flg);
            HOKEN_IF(no_ge_shou_flg_m);
            SET_HOKEN_SEQ3_GETDENCD(r2, 8);
            HOKEN_ELSE();
            SET_HOKEN_SEQ3_GETDENCD(r2, 4);
            HOKEN_END_IF();
            HOKEN_ELSE();
            SET_HOKEN_SEQ3_GETDENCD(r2, 5);
            HOKEN_END_IF();
            HOKEN_END_IF();

            // From H8_START_DATE, CM_SHOHOU_NYUYOUJI is registered only when neither
            // hp_code_existence nor LC 14793 was found and NENREI() is below 3; a value of 2
            // qualifies, 3 does not.
            r2 = SBL_SEARCH_1_BY_LC(this.rec, 14793, 4, 0, 0, 0, 0, 0, 0, 0, 0, 0);
            HOKEN_IF(CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), HokenDefined.H8_START_DATE, HokenDefined.KEISAN_END_DATE));
            HOKEN_IF(HOKEN_NOT_EXIST(hp_code_existence) && HOKEN_NOT_EXIST(r2));

            HOKEN_IF(hoken[this.rec].NENREI() < 3);

            KASAN_CK((int)(HokenDefined.R_1RAIIN | HokenDefined.R_SAME_DOCTOR | HokenDefined.R_SAME_SHINRYOUKA | HokenDefined.R_GAIRAI_REC), 1, HokenDefined.CM_KASAN, HokenDefined.CM_SHOHOU_NYUYOUJI,
                                                        (double)GETTEN_CODE(HokenDefined.CM_KASAN, HokenDefined.CM_SHOHOU_NYUYOUJI, 1, (double)HokenDefined.TEN_SHOHOU_NYUYOUJI()));
            if (HO_FLAG()) this.rec = REC();
            HOKEN_END_IF();

            HOKEN_END_IF();
            HOKEN_END_IF();

            r2 = LOCATE_KUSURI(HokenDefined.R_1RAIIN,
                               new uint[]{(uint)HokenDefined.NAIYAKU, (uint)HokenDefined.TONYAKU,
                                          (uint)HokenDefined.GAIYAKU, (uint)HokenDefined.CHUSHAYAKU, 0 },
                               (int)(HokenDefined.MA_YAKU | HokenDefined.KAKUSEIZAI | HokenDefined.DOKUYAKU | HokenDefined.KOU_SEISHIN),
                               new uint[] { 5851, 0 });
            HOKEN_IF(HOKEN_EXIST(r2));
            HOKEN_END_IF();

            // Chooses the LC for the first CM_CHOUKI exclusion search: 4117 from H12_START_DATE,
            // 1948 before.
            HOKEN_IF(CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), HokenDefined.H12_START_DATE, HokenDefined.KEISAN_END_DATE));
            SET_NUM(ref lc_tougai, 4117);
            HOKEN_ELSE();
            SET_NUM(ref lc_tougai, 1948);
            HOKEN_END_IF();

            // CM_CHOUKI for R_GAIRAI_REC is registered only when none of the five LC searches
            // (lc_tougai, 1058 with R_SAME_HOKEN3, 5883, 1814, 14793) hits and no CM_CHOUKI entry
            // tied to this.logic is found.
            HOKEN_IF(G_CHOUKIKASAN());
            HOKEN_IF(
                HOKEN_NOT_EXIST(SBL_SEARCH_1_BY_LC(this.rec, lc_tougai, 2, 0, 80, 0, 96, 0, 0, 0, 0, 0)) &&
                HOKEN_NOT_EXIST(SBL_SEARCH_1_BY_LC(this.rec, 1058, 2, 0, 80, 0, 96, HokenDefined.R_SAME_HOKEN3, 0, 0, 0, 0)) &&
                HOKEN_NOT_EXIST(SBL_SEARCH_1_BY_LC(this.rec, 5883, 5, 0, 0, 0, 0, 0, 0, 0, 0, 0)) &&
                HOKEN_NOT_EXIST(SBL_SEARCH_1_BY_LC(this.rec, 1814, 2, 0, 80, 0, 96, 0, 0, 0, 0, 0)) &&
                HOKEN_NOT_EXIST(SBL_SEARCH_1_BY_LC(this.rec, 14793, 5, 0, 0, 0, 0, 0, 0, 0, 0, 0))
            );
            HOKEN_IF(HOKEN_NOT_EXIST(SBL_SEARCH_1_BY_CODE_AND_LC(this.rec,
                                                        HokenDefined.CM_KASAN, HokenDefined.CM_CHOUKI,
                                                        -1, this.logic,
                                                        2, 0, 80, 0, 208, 0, 0, 0, 0, 0)));
            KASAN_CK((int)(HokenDefined.R_CAL_1M | HokenDefined.R_GAIRAI_REC), 1, HokenDefined.CM_KASAN, HokenDefined.CM_CHOUKI,
                                 (double)GETTEN_CODE(HokenDefined.CM_KASAN, HokenDefined.CM_CHOUKI, 1, (double)HokenDefined.TEN_CHOUKI()));
            if (HO_FLAG()) this.rec = REC();
            HOKEN_END_IF();
            HOKEN_END_IF();
            HOKEN_END_IF();

            // Finds the CM_SHOHOU entry in scope 6 and, under HO_FLAG(), resets its id_14 to the
            // code-1 value whichever code was registered above.
            r_shohou = SBL_SEARCH_1_BY_CODE(this.rec, HokenDefined.CM_KASAN, HokenDefined.CM_SHOHOU, -1,
                                      6, 0, 0, 0, 0, 0, 0, 0, 0, 0);
            HOKEN_IF(HOKEN_EXIST(r_shohou));
            if (HO_FLAG())
            {
                // デフォルトで再設定
                hoken[r_shohou].id_14 = GETTEN_CODE(HokenDefined.CM_KASAN, HokenDefined.CM_SHOHOU, 1, (double)HokenDefined.TEN_SHOHOU());


                // For example, id_14 of 42 against id_sum of 40 sets genten_sareta, while 40
                // against 40 leaves it unchanged.
                if (hoken[r_shohou].id_14 > hoken[r_shohou].id_sum)
                    hoken[r_shohou].status.genten_sareta = 1;         // 減点有
            }
            HOKEN_END_IF();

            // Searches run again after the registrations; r, r_tougai and r_high_cost use the
            // R_SAME_SHINRYOUKA scope, while the last three are plain LC lookups that serve as
            // conditions below.
            r = SBL_SEARCH_1_BY_LC(this.rec, 4112, 5,
                0, 0, 0, 0, HokenDefined.R_SAME_SHINRYOUKA | HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0);
            r_tyoki = SBL_SEARCH_1_BY_LC(this.rec, 2600, 4,
                0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0);
            r_tougai = SBL_SEARCH_1_BY_LC(this.rec, 1875, 5,
                0, 0, 0, 0, HokenDefined.R_SAME_SHINRYOUKA | HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0);
            r_high_cost = SBL_SEARCH_1_BY_LC(this.rec, 14793, 5,
                0, 0, 0, 0, HokenDefined.R_SAME_SHINRYOUKA | HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0);
            kaikeihi_keijyou = SBL_SEARCH_1_BY_LC(this.rec, 6414, 5, 0, 0, 0, 0, 0, 0, 0, 0, 0);
            gairai_kyukyu_flg = SBL_SEARCH_1_BY_LC(this.rec, 5900, 5, 0, 0, 0, 0, 0, 0, 0, 0, 0);
            r_kousin_kasan = SBL_SEARCH_1_BY_LC(this.rec, 6504, 5, 0, 0, 0, 0, 0, 0, 0, 0, 0);

            // A plain C# if, so it applies whatever the HOKEN_IF state: outside 20230401–20240101,
            // r_kousin_kasan becomes NOT_EXIST and every TAISEI registration takes its code-0
            // branch without SET_HOKEN_SEQ3.
            if (!CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), 20230401L, 20240101L))
            { r_kousin_kasan = HokenDefined.NOT_EXIST; }

            // The TAISEI block needs a CM_SHOHOU entry and none of r, r_tougai or
            // hp_code_existence; r_tyoki is allowed when gairai_kyukyu_flg is found, and
            // r_high_cost blocks only when kaikeihi_keijyou is also found.
            HOKEN_IF(
                    HOKEN_EXIST(r_shohou) &&
                    HOKEN_NOT_EXIST(r) &&
                    (HOKEN_NOT_EXIST(r_tyoki) || HOKEN_EXIST(gairai_kyukyu_flg)) &&
                    HOKEN_NOT_EXIST(r_tougai) &&
                    (!HOKEN_EXIST(r_high_cost) || !HOKEN_EXIST(kaikeihi_keijyou)) &&
                    HOKEN_NOT_EXIST(hp_code_existence)
                );

            // LC 6406, 6407 and 6438 are tried in that order and only the first hit registers,
            // choosing TAISEI1, TAISEI2 or the class's own TAISEI3 code.
            HOKEN_IF(HOKEN_EXIST(SBL_SEARCH_1_BY_LC(this.rec, 6406, 6, 0, 0, 0, 0, 0, 0, 0, 0, 0)));

            HOKEN_IF(HOKEN_EXIST(r_kousin_kasan));
            // With r_kousin_kasan, code 1 is used and the registered location r2 is marked with
            // SET_HOKEN_SEQ3 value 1; the code-0 branch leaves it unmarked.
            KASAN_CK_AND_SETLOC((int)(HokenDefined.R_1RAIIN | HokenDefined.R_SAME_DOCTOR | HokenDefined.R_SAME_SHINRYOUKA), 1,
                                                        HokenDefined.CM_KASAN, HokenDefined.CM_GAIRAI_KOUHATSU_TAISEI1, (long)GETTEN_CODE(HokenDefined.CM_KASAN, HokenDefined.CM_GAIRAI_KOUHATSU_TAISEI1, 1, 0), ref r2);
            SET_HOKEN_SEQ3(r2, 1);
            HOKEN_ELSE();
            KASAN_CK_AND_SETLOC((int)(HokenDefined.R_1RAIIN | HokenDefined.R_SAME_DOCTOR | HokenDefined.R_SAME_SHINRYOUKA), 1,
                                                        HokenDefined.CM_KASAN, HokenDefined.CM_GAIRAI_KOUHATSU_TAISEI1, (long)GETTEN_CODE(HokenDefined.CM_KASAN, HokenDefined.CM_GAIRAI_KOUHATSU_TAISEI1, 0, 0), ref r2);
            HOKEN_END_IF();
            if (HO_FLAG()) rec = REC();


            HOKEN_ELSE_IF(HOKEN_EXIST(SBL_SEARCH_1_BY_LC(this.rec, 6407, 6, 0, 0, 0, 0, 0, 0, 0, 0, 0)));

            HOKEN_IF(HOKEN_EXIST(r_kousin_kasan));
            KASAN_CK_AND_SETLOC((int)(HokenDefined.R_1RAIIN | HokenDefined.R_SAME_DOCTOR | HokenDefined.R_SAME_SHINRYOUKA), 1,
                             HokenDefined.CM_KASAN, HokenDefined.CM_GAIRAI_KOUHATSU_TAISEI2, (long)GETTEN_CODE(HokenDefined.CM_KASAN, HokenDefined.CM_GAIRAI_KOUHATSU_TAISEI2, 1, 0), ref r2);
            SET_HOKEN_SEQ3(r2, 1);
            HOKEN_ELSE();
            KASAN_CK_AND_SETLOC((int)(HokenDefined.R_1RAIIN | HokenDefined.R_SAME_DOCTOR | HokenDefined.R_SAME_SHINRYOUKA), 1,
                             HokenDefined.CM_KASAN, HokenDefined.CM_GAIRAI_KOUHATSU_TAISEI2, (long)GETTEN_CODE(HokenDefined.CM_KASAN, HokenDefined.CM_GAIRAI_KOUHATSU_TAISEI2, 0, 0), ref r2);
            HOKEN_END_IF();
            if (HO_FLAG()) rec = REC();

            HOKEN_ELSE_IF(HOKEN_EXIST(SBL_SEARCH_1_BY_LC(this.rec, 6438, 6, 0, 0, 0, 0, 0, 0, 0, 0, 0)));

            HOKEN_IF(HOKEN_EXIST(r_kousin_kasan));
            KASAN_CK_AND_SETLOC((int)(HokenDefined.R_1RAIIN | HokenDefined.R_SAME_DOCTOR | HokenDefined.R_SAME_SHINRYOUKA), 1,
                             HokenDefined.CM_KASAN, CM_GAIRAI_KOUHATSU_TAISEI3, (long)GETTEN_CODE(HokenDefined.CM_KASAN, CM_GAIRAI_KOUHATSU_TAISEI3, 1, 0), ref r2);
            SET_HOKEN_SEQ3(r2, 1);
            HOKEN_ELSE();
            KASAN_CK_AND_SETLOC((int)(HokenDefined.R_1RAIIN | HokenDefined.R_SAME_DOCTOR | HokenDefined.R_SAME_SHINRYOUKA), 1,
                             HokenDefined.CM_KASAN, CM_GAIRAI_KOUHATSU_TAISEI3, (long)GETTEN_CODE(HokenDefined.CM_KASAN, CM_GAIRAI_KOUHATSU_TAISEI3, 0, 0), ref r2);
            HOKEN_END_IF();
            if (HO_FLAG()) rec = REC();
            HOKEN_END_IF();

            HOKEN_END_IF();
            // This HOKEN_ELSE belongs to the outermost IS_GAIRAI test, so the CM_CHOUKI
            // registration below uses R_NYUIN_REC.
            HOKEN_ELSE();

            HOKEN_IF(G_CHOUKIKASAN());

            // A shorter exclusion list than the R_GAIRAI_REC path: 1948 (with R_SAME_HOKEN3 only
            // when hoken_kanri_flg), 5883, and 1058.
            HOKEN_IF(HOKEN_NOT_EXIST(SBL_SEARCH_1_BY_LC(this.rec, 1948, 2, 0, 80, 0, 96, hoken_kanri_flg ? HokenDefined.R_SAME_HOKEN3 : 0, 0, 0, 0, 0)) &&
                              HOKEN_NOT_EXIST(SBL_SEARCH_1_BY_LC(this.rec, 5883, 5, 0, 0, 0, 0, 0, 0, 0, 0, 0)) &&
                              HOKEN_NOT_EXIST(SBL_SEARCH_1_BY_LC(this.rec, 1058, 2, 0, 80, 0, 96, HokenDefined.R_SAME_HOKEN3, 0, 0, 0, 0)));

            HOKEN_IF(HOKEN_NOT_EXIST(SBL_SEARCH_1_BY_CODE_AND_LC(this.rec,
                                                    HokenDefined.CM_KASAN, HokenDefined.CM_CHOUKI,
                                                    -1, this.logic,
                                                    2, 0, 80, 0, 208, 0, 0, 0, 0, 0)));
            // r_m starts as code 2 (TEN_CHOUKI_N) when BYOUIN_OR_SHINRYOU equals HALGO_BYOUIN and
            // as code 1 (TEN_CHOUKI) otherwise; from H1604_START_DATE on, it is code 2 in every
            // case.
            r_m = (int)(HokenDefined.BYOUIN_OR_SHINRYOU == HokenDefined.HALGO_BYOUIN ? GETTEN_CODE(HokenDefined.CM_KASAN, HokenDefined.CM_CHOUKI, 2, (double)HokenDefined.TEN_CHOUKI_N()) :
                                                                             GETTEN_CODE(HokenDefined.CM_KASAN, HokenDefined.CM_CHOUKI, 1, (double)HokenDefined.TEN_CHOUKI()));

            HOKEN_IF(CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), HokenDefined.H1604_START_DATE, HokenDefined.KEISAN_END_DATE));
            SET_NUM(ref r_m, (double)GETTEN_CODE(HokenDefined.CM_KASAN, HokenDefined.CM_CHOUKI, 2, (double)HokenDefined.TEN_CHOUKI_N()));
            HOKEN_END_IF();

            KASAN_CK_AND_SETLOC((int)(HokenDefined.R_CAL_1M | HokenDefined.R_NYUIN_REC), 1,
                                                    HokenDefined.CM_KASAN, HokenDefined.CM_CHOUKI, (long)r_m, ref r2);
            if (HO_FLAG()) rec = REC();

            // Marks the location with code 2 when r_m equals the code-2 value; the test compares
            // point values, so it also holds when codes 1 and 2 give the same number.
            HOKEN_IF(HOKEN_EXIST(r2) && r_m == GETTEN_CODE(HokenDefined.CM_KASAN, HokenDefined.CM_CHOUKI, 2, (double)HokenDefined.TEN_CHOUKI_N()));
            SETDENCD_LOC(r2, 2);
            HOKEN_END_IF();

            HOKEN_END_IF();
            HOKEN_END_IF();

            // The last step runs when KIJUN_CHOUKI() is nonzero, or the HALGO_BYOUIN setting holds
            // and no LC 6001 record is found, or the date is from H1604_START_DATE on.
            HOKEN_IF(KIJUN_CHOUKI() != 0 ||
                     (HokenDefined.BYOUIN_OR_SHINRYOU == HokenDefined.HALGO_BYOUIN &&
                      HOKEN_NOT_EXIST(SBL_SEARCH_1_BY_LC(this.rec, 6001, 6, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0))) ||
                      CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), HokenDefined.H1604_START_DATE, HokenDefined.KEISAN_END_DATE));

            // When LC 5236 is found and a CM_CHOUKI entry tied to logic 1510 exists, SBL_SANTEI is
            // called for that 5236 record with its MASTER_TEN() value.
            r2 = SBL_SEARCH_1_BY_LC(this.rec, 5236, 6, 0, 0, 0, 0, 0, 0, 0, 0, 0);
            HOKEN_IF(HOKEN_EXIST(r2) && HOKEN_EXIST(SBL_SEARCH_1_BY_CODE_AND_LC(this.rec,
                                                    HokenDefined.CM_KASAN, HokenDefined.CM_CHOUKI,
                                                    -1, 1510,
                                                    6, 0, 0, 0, 0, 0, 0, 0, 0, 0)));
            SBL_SANTEI(r2, this.rec, 5236, hoken[r2].MASTER_TEN(), 1);
            HOKEN_END_IF();

            HOKEN_END_IF();
            HOKEN_END_IF();
            // Closes the outermost IS_GAIRAI HOKEN_IF; adding or dropping any HOKEN_IF or
            // HOKEN_END_IF call shifts the nesting of every branch after it.
            HOKEN_END_IF();
        }
    }
}
