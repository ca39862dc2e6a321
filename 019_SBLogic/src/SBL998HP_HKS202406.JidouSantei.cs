/*
 * Adds automatic charging checks to the SBL998HP_HKS202406 logic. Each method looks up records
 * tied to the current record rec by code through SBL_SEARCH_1_BY_LC and similar searches, and
 * tests GS settings and patient data in hoken. It then either returns early or requests a new
 * record through QUERYMAKE2, QUERYMAKE_SETLOC2 or the CHECKANDMAKE calls. Search results are locs,
 * tested with HOKEN_EXIST and HOKEN_NOT_EXIST. Most conditions are HOKEN_IF, HOKEN_ELSE_IF,
 * HOKEN_ELSE and HOKEN_END_IF calls opened and closed in nested pairs, so their order matters as
 * much as their arguments.
 */
using System;
using System.Windows.Forms;
using SBLBase;
using SBLogicdefined;

namespace SBLogic
{
    /// <summary>
    /// SBL998HP_HKS202406Logicクラス
    /// </summary>
    public partial class SBL998HP_HKS202406 : SBLBaseHP_HKS202406, ISBLogicHP
    {
        /// <summary>
        /// Offers the user a choice among the five codes in TenArray. Every early return must be
        /// passed first: Hoken7Mode on, an 8213 record present, NOMSG_SEIKATSUSHUKAN not 1, no 4113
        /// or 1000 record, not an inpatient, and none of the five codes already recorded.
        /// </summary>
        private void JidouSanteiSeikatsuShuukan()
        {
            if (!HokenDefined.Hoken7Mode)
            {
                return;
            }

            if (HOKEN_NOT_EXIST(this.SBL_SEARCH_1_BY_LC(rec, 8213, PtKiteKbn: 5, HosyuKbn: 0, Hks: 0, KouhiKbn: 0, SinKbn: 0, Kikan: R_MUKOU_MUSHI_REC, SikibetuRange: 0, ListCount: 0, fukagetu: 0, nisugetu: 0)))
            {
                return;
            }

            // A setting of 1 suppresses the prompt; any other value lets the checks go on.
            if (SBLBaseHP_HKS202406.GS202406.NOMSG_SEIKATSUSHUKAN == 1)
            {
                return;
            }

            int locKantokusyasyo = this.SBL_SEARCH_1_BY_LC(rec, 4113, PtKiteKbn: 2, HosyuKbn: 0, Hks: 80, KouhiKbn: 0, SinKbn: 176, Kikan: 0, SikibetuRange: 0, ListCount: 0, fukagetu: 0, nisugetu: 0);
            if (this.HOKEN_EXIST(locKantokusyasyo))
            {
                return;
            }

            if (this.IS_NYUIN(rec))
            {
                return;
            }

            int locRousaiSyoui = this.SBL_SEARCH_1_BY_LC(rec, 1000, PtKiteKbn: 2, HosyuKbn: 0, Hks: 80, KouhiKbn: 0, SinKbn: 0, Kikan: 0, SikibetuRange: 0, ListCount: 0, fukagetu: 0, nisugetu: 0);
            if (this.HOKEN_EXIST(locRousaiSyoui))
            {
                return;
            }

            // The same array feeds the duplicate search, the list box and the final lookup, so its
            // order decides which code each list index stands for.
            int[] TenArray = { 1081, 1055, 20261, 20359, 20360 };

            // Returns when one of the five codes is already present, so the prompt is not shown
            // again once one has been recorded.
            if (this.HOKEN_EXIST(this.SBL_SEARCH_1_BY_CODE_ARRAY(this.rec, new int[] { 4, 4, 4, 4, 4, 0 }, TenArray, new int[6], 5, 0, 0, 0, 0, R_MUKOU_MUSHI_REC, 0, 0, 0, 0)))
            {
                return;
            }

            int returnCode = this.CheckUserListBox(new int[] { 4, 4, 4, 4, 4 }, TenArray, new int[5],
                "生活習慣病管理料", "生活習慣病管理料を算定しますか？算定する場合は下記の中から選んで「OK」を押してください。いずれも算定しない場合は「キャンセル」を押してください。", 0);
            // A result of -1 adds nothing, which matches the Cancel path the prompt text offers.
            // Any other value indexes TenArray and must be 0 to 4; for example, 2 records code
            // 20261 with GETTEN_CODE(4, 20261, 0, 0).
            switch (returnCode)
            {
                case -1:
                    break;
                default:
                    this.CHECKANDMAKE_2(R_1RAIIN, 4, TenArray[returnCode], "", GETTEN_CODE(4, TenArray[returnCode], 0, 0));
                    break;
            }
        }

        /// <summary>
        /// 労災電自加算希望の確認
        /// </summary>
        private void JidouSanteiRousaiDenshikaKasan()
        {
            CHokenPtr Hoken;
            Hoken = new CHokenPtr();
            // Starts as NOT_EXIST, so when the loop finds no match, HOKEN_EXIST fails and no popup
            // is shown.
            int rousaiHoken = HokenDefined.NOT_EXIST;


            uint comeh = Hoken[rec].comeh_no;

            // The range is read again on every pass, and break keeps the lowest index that has the
            // same comeh_no as rec and that HOKEN_HOUBETSU_isRousai accepts.
            for (int i = 0; i < SBLF.MI_SBL_GET_RANGE(this.PHALGO_STRUCT()); i++)
            {
                if (Hoken[i].comeh_no == comeh &&
                    this.HOKEN_HOUBETSU_isRousai(i))
                {
                    rousaiHoken = i;
                    break;
                }
            }

            if (this.HOKEN_EXIST(rousaiHoken))
            {
                // Only a true popup answer goes on. CHECK_USER is then asked under the name for
                // 3/1002, and its result is the HOKEN_IF condition closed by the HOKEN_END_IF
                // below.
                if (PopupRousaiDenshikaKasan(rousaiHoken))
                {
                    HOKEN_IF(CHECK_USER(HC07.GetKUName(3, 1002)));
                    HC04.MI_CHECKANDMAKE_HOKEN_CHIGAI_MUSHI_2(PHALGO_STRUCT(), rec, logic, RET_HO_FLAG(),
                        HokenDefined.R_CAL_1M | HokenDefined.R_MUKOU_MUSHI_REC, 3, 1002, HC07.GetKUName(3, 1002), GETTEN_CODE(3, 1002, 0, 3));
                    HOKEN_END_IF();
                }
            }
        }

        /// <summary>
        /// 特定疾患の可否判定
        /// </summary>
        /// <returns>特定疾患をすすめても良いならtrue</returns>
        private bool CanTokuteiShikkanSantei()
        {
            // Filled by SBL_SEARCH_BY_LC through its ref parameter; the loop reads as many leading
            // entries as the count the search returns.
            Array locTmpSinku = new int[5];
            int criticalXray;
            int methadone_list_loc;

            // 特定疾患療養管理料がすでに算定されていたら
            if (this.HOKEN_EXIST(this.SBL_SEARCH_1_BY_LC(this.rec, 2002, PtKiteKbn: 2, HosyuKbn: 0, Hks: 80, KouhiKbn: 0, SinKbn: 96, Kikan: 0, SikibetuRange: 0, ListCount: 0, fukagetu: 0, nisugetu: 0)))
            {
                return false;
            }

            // かかりつけ医歯薬連携加算算定の確認
            criticalXray = this.SBL_SEARCH_BY_LC(this.rec, 2658, 2, 0, 80, 0, 96, 0, 0, 0, 0, 0, ref locTmpSinku);
            // A count of 0 or less skips the loop and gives true. Otherwise each found loc needs
            // its own 1600 record under PtKiteKbn 8, and the first loc without one makes the
            // answer false. For example, with two locs where only the first has a 1600 record, the
            // result is false.
            if (criticalXray > 0)
            {
                for (int i = 0; i < criticalXray; i++)
                {
                    methadone_list_loc = (int)locTmpSinku.GetValue(i);
                    if (this.HOKEN_NOT_EXIST(this.SBL_SEARCH_1_BY_LC(methadone_list_loc, 1600, PtKiteKbn: 8, HosyuKbn: 0, Hks: 0, KouhiKbn: 0, SinKbn: 0, Kikan: 0, SikibetuRange: 0, ListCount: 0, fukagetu: 0, nisugetu: 0)))
                    {
                        return false;
                    }
                }
            }
            // Reached when no 2002 record exists and every 2658 loc found has a 1600 record,
            // including when none was found.
            return true;
        }
        /// <summary>
        /// 乳児育児栄養指導(新生児加算)自動算定
        /// </summary>
        /// <param name="rec">対象レコード</param>
        /// <returns>新生児加算の登録ができた場合はそのloc、できなかった場合は-1</returns>
        private int JidouSanteiShouniKakaritsuke(int rec)
        {
            // Stays -1 through every early return and when the outpatient branch is not entered;
            // otherwise QUERYMAKE_SETLOC2 writes it through its out parameter.
            int returnValue = -1;
            int kensaHoken_LOC;
            
            if (!this.HO_FLAG())
            {
                return returnValue;
            }

            // Returns when the calculation date falls in the range from 0 to H2804_START_DATE as
            // CHECK_KEISAN_HANNI judges it, so only dates past that range go on.
            if (this.CHECK_KEISAN_HANNI(this.GET_KEISAN_DATE(), START_KEISAN: 0, END_KEISAN: HokenDefined.H2804_START_DATE))
            {
                return returnValue;
            }

            if (!this.CheckPatientAge()) return returnValue;

            // A setting of 0 turns the feature off; 2 and any other nonzero value choose between
            // the two code sets below.
            if (HokenDefined.GS.SBL_SHOUNIKAKARI_AUTOINPUT == 0)
            {
                return returnValue;
            }

            kensaHoken_LOC = this.SBL_SEARCH_1_BY_LC(rec, 14792, PtKiteKbn: 5, HosyuKbn: 0, Hks: 0, KouhiKbn: 0, SinKbn: 0, Kikan: HokenDefined.R_MUKOU_MUSHI_REC, SikibetuRange: 0, ListCount: 0, fukagetu: 0, nisugetu: 0);
            // An existing 14792 record is returned as it is, so no second one is requested.
            if (this.HOKEN_EXIST(kensaHoken_LOC))
            {
                // 乳児育児栄養指導を行った経緯があったら
                return kensaHoken_LOC;
            }

            CHokenPtr Hoken;
            Hoken = new CHokenPtr();

            // Only outpatients with a 6414 record reach the code choice; everyone else gets -1.
            if (Hoken[rec].IS_GAIRAI() && this.HOKEN_EXIST(this.SBL_SEARCH_1_BY_LC(rec, 6414, PtKiteKbn: 5, HosyuKbn: 0, Hks: 0, KouhiKbn: 0, SinKbn: 0, Kikan: HokenDefined.R_MUKOU_MUSHI_REC, SikibetuRange: 0, ListCount: 0, fukagetu: 0, nisugetu: 0)))
            {
                #region 外来、小児科再診料あり、の場合

                // 院内の算定の確認
                int locShouniGaiNai_loc = this.SBL_SEARCH_1_BY_LC(rec, 1510, PtKiteKbn: 5, HosyuKbn: 0, Hks: 0, KouhiKbn: 0, SinKbn: 0, Kikan: HokenDefined.R_MUKOU_MUSHI_REC, SikibetuRange: 0, ListCount: 0, fukagetu: 0, nisugetu: 0);
                // 院外の算定の確認
                int locShouniGaiGai_loc = this.SBL_SEARCH_1_BY_LC(rec, 1058, PtKiteKbn: 5, HosyuKbn: 0, Hks: 0, KouhiKbn: 0, SinKbn: 0, Kikan: HokenDefined.R_MUKOU_MUSHI_REC, SikibetuRange: 0, ListCount: 0, fukagetu: 0, nisugetu: 0);

                // Acts as the in-house flag. A 1510 record sets it TRUE and takes precedence over
                // 1058 because of the ELSE_IF. With neither record it stays FALSE, which selects
                // the out-of-house codes.
                bool naiInput = HokenDefined.FALSE;

                // 院内の算定があったら
                this.HOKEN_IF(this.HOKEN_EXIST(locShouniGaiNai_loc));
                this.SET_NUM(ref naiInput, HokenDefined.TRUE);
                // 院外の算定があったら
                this.HOKEN_ELSE_IF(this.HOKEN_EXIST(locShouniGaiGai_loc));
                this.SET_NUM(ref naiInput, HokenDefined.FALSE);
                this.HOKEN_END_IF();

                // 0 means no code was chosen. The first-visit 1000 branch is tried before the
                // revisit branch, and the revisit branch also needs 2756 to be absent. For
                // example, setting 2 with a first visit in-house gives 20259, and setting 1 with
                // an out-of-house revisit gives 20189.
                int pickCode = 0; //コード

                // 初診
                this.HOKEN_IF(this.HOKEN_EXIST(this.SBL_SEARCH_1_BY_LC(rec, 1000, PtKiteKbn: 5, HosyuKbn: 0, Hks: 0, KouhiKbn: 0, SinKbn: 0, Kikan: HokenDefined.R_MUKOU_MUSHI_REC, SikibetuRange: 0, ListCount: 0, fukagetu: 0, nisugetu: 0)));
                this.HOKEN_IF(naiInput == HokenDefined.TRUE);
                SET_NUM(ref pickCode, GS.SBL_SHOUNIKAKARI_AUTOINPUT == 2 ? 20259 : 20190);
                this.HOKEN_ELSE();
                SET_NUM(ref pickCode, GS.SBL_SHOUNIKAKARI_AUTOINPUT == 2 ? 20257 : 20188);
                this.HOKEN_END_IF();
                // 再診
                this.HOKEN_ELSE_IF(this.HOKEN_EXIST(this.SBL_SEARCH_1_BY_LC(rec, 1001, PtKiteKbn: 5, HosyuKbn: 0, Hks: 0, KouhiKbn: 0, SinKbn: 0, Kikan: HokenDefined.R_MUKOU_MUSHI_REC, SikibetuRange: 0, ListCount: 0, fukagetu: 0, nisugetu: 0)) &&
                    this.HOKEN_NOT_EXIST(this.SBL_SEARCH_1_BY_LC(rec, 2756, PtKiteKbn: 5, HosyuKbn: 0, Hks: 0, KouhiKbn: 0, SinKbn: 0, Kikan: HokenDefined.R_MUKOU_MUSHI_REC, SikibetuRange: 0, ListCount: 0, fukagetu: 0, nisugetu: 0)));
                this.HOKEN_IF(naiInput == HokenDefined.TRUE);
                SET_NUM(ref pickCode, GS.SBL_SHOUNIKAKARI_AUTOINPUT == 2 ? 20260 : 20191);
                this.HOKEN_ELSE();
                SET_NUM(ref pickCode, GS.SBL_SHOUNIKAKARI_AUTOINPUT == 2 ? 20258 : 20189);
                this.HOKEN_END_IF();
                // These two calls close the in-house choice and then the visit-type block,
                // mirroring the order they were opened in.
                this.HOKEN_END_IF();

                this.HOKEN_IF(pickCode > 0);
                // This is an ordinary statement, not inside a C# if.
                string pickName = HC07.GetKUName((short)HokenDefined.SHIDOU_SONOTA, pickCode);
                // When GS.SBL_NUM_MESSAGEBOX is set, a fixed tag is prefixed to the shown name.
                // The new loc comes back in returnValue.
                this.QUERYMAKE_SETLOC2(HokenDefined.R_1RAIIN,
                     HokenDefined.SHIDOU_SONOTA,
                     pickCode,
                     (GS.SBL_NUM_MESSAGEBOX ? "SBLogic:998:01 " : "") + pickName,
                     GETTEN_CODE(HokenDefined.SHIDOU_SONOTA, pickCode, 0, 0), out returnValue);
                this.HOKEN_END_IF();

                #endregion
            }
            return returnValue;
        }
        /// <summary>
        /// 患者の年齢が対象かどうかの判定
        /// </summary>
        public bool CheckPatientAge()
        {
            // The default rule is an age under 6. With a 19072 record the limit becomes 7, and age
            // 7 also passes while hoken[rec].month is below 4. For example, age 7 in month 3 gives
            // true and in month 4 gives false; without 19072, age 6 gives false.
            int ageLimit = 6;
            if (this.HOKEN_EXIST(
                this.SBL_SEARCH_1_BY_LC(rec, 19072, PtKiteKbn: 6, HosyuKbn: 0, Hks: 0, KouhiKbn: 0, SinKbn: 0,
                Kikan: HokenDefined.R_MUKOU_MUSHI_REC, SikibetuRange: 0, ListCount: 0, fukagetu: 0, nisugetu: 0)))
            {
                // 特定乳児の特例算定があった場合の処理
                ageLimit = 7;

                if (NENREI(rec) < ageLimit)
                {
                    return true;
                }
                else if (NENREI(rec) == ageLimit && hoken[rec].month < 4)
                {
                    return true;
                }
            }
            else if (NENREI(rec) < ageLimit)
            {
                return true;
            }

            return false;
        }

        public void CheckNanbyouTenkanJibika()
        {
            // Stays 0 unless a 6292 record exists, in which case it becomes SICK_SHUBYOUMEI; it is
            // the third argument of every COUNT_SICK_KIND call below.
            int Shubyoumei_Nanbyou = 0;

            //医科のみ
            if (!HO_FLAG())
            {
                return;
            }

            this.HOKEN_IF(this.HOKEN_EXIST(this.SBL_SEARCH_1_BY_LC(rec, 6292, PtKiteKbn: 5, HosyuKbn: 0, Hks: 0, KouhiKbn: 0,
                                                SinKbn: 0, Kikan: HokenDefined.R_MUKOU_MUSHI_REC, SikibetuRange: 0, ListCount: 0,
                                                fukagetu: 0, nisugetu: 0)));
            this.SET_NUM(ref Shubyoumei_Nanbyou, HokenDefined.SICK_SHUBYOUMEI);
            this.HOKEN_END_IF();

            int locTK = SBL_SEARCH_1_BY_LC(rec, 2330, 5, 0, 0, 0, 0, 0, 0, 0, 0, 0);//特定疾患
            int locYoteiNai = SBL_SEARCH_1_BY_LC(rec, 1635, 2, 0, 80, 0, 0, 0, 0, 0, 0, 0);//院内処方
            int locYoteiGai = SBL_SEARCH_1_BY_LC(rec, 2332, 2, 0, 80, 0, 0, 0, 0, 0, 0, 0);//院外処方
            bool chushinKenkou;
            // A setting of 0 allows the query, 2 allows it only when neither 1635 nor 2332 is
            // found, and any other value blocks it. For example, setting 2 with a 1635 record
            // gives false.
            switch (GS.NOMSG_NANBYOUGAIRAI)
            {
                case 0:
                    // 抑制しない場合
                    chushinKenkou = true;
                    break;
                case 2:
                    // 処方オーダーがない場合は抑制しない場合
                    if (HOKEN_NOT_EXIST(locYoteiNai) && HOKEN_NOT_EXIST(locYoteiGai))
                    {
                        chushinKenkou = true;
                    }
                    else
                    {
                        chushinKenkou = false;
                    }
                    break;
                default:
                    chushinKenkou = false;
                    break;
            }

            // C# && short-circuits, so no COUNT_SICK_KIND call runs when chushinKenkou is false or
            // a 2330 record exists. Otherwise any positive count for kinds 0 to 3 of 8007 or 8011
            // under this comeh_no is enough.
            bool santei = chushinKenkou == true &&
                HOKEN_NOT_EXIST(locTK) &&
                (COUNT_SICK_KIND(0, 8007, Shubyoumei_Nanbyou, (int)hoken[rec].comeh_no) > 0 ||
                 COUNT_SICK_KIND(1, 8007, Shubyoumei_Nanbyou, (int)hoken[rec].comeh_no) > 0 ||
                 COUNT_SICK_KIND(2, 8007, Shubyoumei_Nanbyou, (int)hoken[rec].comeh_no) > 0 ||
                 COUNT_SICK_KIND(3, 8007, Shubyoumei_Nanbyou, (int)hoken[rec].comeh_no) > 0 ||
                 COUNT_SICK_KIND(0, 8011, Shubyoumei_Nanbyou, (int)hoken[rec].comeh_no) > 0 ||
                 COUNT_SICK_KIND(1, 8011, Shubyoumei_Nanbyou, (int)hoken[rec].comeh_no) > 0 ||
                 COUNT_SICK_KIND(2, 8011, Shubyoumei_Nanbyou, (int)hoken[rec].comeh_no) > 0 ||
                 COUNT_SICK_KIND(3, 8011, Shubyoumei_Nanbyou, (int)hoken[rec].comeh_no) > 0);

            // Only this first query depends on santei; the 1046 and 1091 queries below have their
            // own conditions.
            this.HOKEN_IF(santei);
            this.QUERYMAKE2(HokenDefined.R_1RAIIN, 4, 1047, HokenDefined.halgo15_tmpstr47, GETTEN_CODE(4, 1047, 0, 0));
            this.HOKEN_END_IF();

            //住宅時診療料 4 1046 
            this.HOKEN_IF(this.HOKEN_EXIST(this.SBL_SEARCH_1_BY_LC(rec, 8006, PtKiteKbn: 5, HosyuKbn: 0, Hks: 0, KouhiKbn: 0,
                                                SinKbn: 0, Kikan: HokenDefined.R_MUKOU_MUSHI_REC, SikibetuRange: 0, ListCount: 0,
                                                fukagetu: 0, nisugetu: 0)));
            this.QUERYMAKE2(HokenDefined.R_1RAIIN, 4, 1046, HokenDefined.halgo15_tmpstr56, GETTEN_CODE(4, 1046, 0, 0));
            this.HOKEN_END_IF();

            //在宅移行管理加算 4 1091
            this.HOKEN_IF(hoken[rec].NENREI() < 15 &&
                this.HOKEN_EXIST(this.SBL_SEARCH_1_BY_LC(rec, 8201, PtKiteKbn: 5, HosyuKbn: 0, Hks: 0, KouhiKbn: 0,
                                                SinKbn: 0, Kikan: HokenDefined.R_MUKOU_MUSHI_REC, SikibetuRange: 0, ListCount: 0,
                                                fukagetu: 0, nisugetu: 0)));
            this.QUERYMAKE2(HokenDefined.R_1RAIIN, 4, 1091, HokenDefined.halgo15_tmpstr57, GETTEN_CODE(4, 1091, 0, 0));
            this.HOKEN_END_IF();
        }

        /// <summary>
        /// 小児科外来診療料自動算定処理
        /// </summary>
        /// <param name="locKakaritsuke">乳児育児栄養指導(新生児加算)の算定loc</param>
        /// <param name="ShounikaGairai_loc"></param>
        public void CheckShouniGairai(int locKakaritsuke, ref int ShounikaGairai_loc)
        {
            // First holds the age condition: true under 6, or, for older patients, when a 4128
            // record under PtKiteKbn 2 exists whose own NENREI is under 6. Further down it is
            // reused as the in-house flag.
            bool sinseiji = FALSE;

            // 6才未満、または特別な規定を確認
            HOKEN_IF(hoken[rec].NENREI() < 6);
            SET_NUM(ref sinseiji, TRUE);
            HOKEN_ELSE();
            int kitekbn2_loc = this.SBL_SEARCH_1_BY_LC(rec, 4128, PtKiteKbn: 2, HosyuKbn: 0, Hks: 80, KouhiKbn: 0, SinKbn: 96, Kikan: 0, SikibetuRange: 0, ListCount: 0, fukagetu: 0, nisugetu: 0);
            HOKEN_IF(this.HOKEN_EXIST(kitekbn2_loc) ? hoken[kitekbn2_loc].NENREI() < 6 : HokenDefined.FALSE);
            SET_NUM(ref sinseiji, TRUE);
            HOKEN_END_IF();
            HOKEN_END_IF();

            // 新生児加算算定の確認
            int kitekbn5_loc = this.SBL_SEARCH_1_BY_LC(rec, 4128,
                    PtKiteKbn: 5, HosyuKbn: 0, Hks: 0, KouhiKbn: 0, SinKbn: 0,
                    Kikan: HokenDefined.R_MUKOU_MUSHI_REC, SikibetuRange: 0, ListCount: 0, fukagetu: 0, nisugetu: 0);
            // The main block needs an outpatient, a 6078 record, the age condition and no
            // locKakaritsuke loc; the last HOKEN_END_IF of the method closes it.
            HOKEN_IF(hoken[rec].IS_GAIRAI() &&
                this.HOKEN_EXIST(this.SBL_SEARCH_1_BY_LC(rec, 6078,
                    PtKiteKbn: 5, HosyuKbn: 0, Hks: 0, KouhiKbn: 0, SinKbn: 0,
                    Kikan: R_MUKOU_MUSHI_REC, SikibetuRange: 0, ListCount: 0, fukagetu: 0, nisugetu: 0)) &&
                sinseiji == TRUE && HOKEN_NOT_EXIST(locKakaritsuke));
            // An existing 4128 record under PtKiteKbn 5 becomes ShounikaGairai_loc instead of a
            // new one being requested.
            HOKEN_IF(this.HOKEN_EXIST(kitekbn5_loc));
            SET_NUM(ref ShounikaGairai_loc, kitekbn5_loc);
            HOKEN_ELSE();
            int locShouniGaiNai_loc = this.SBL_SEARCH_1_BY_LC(rec, 1510,
                PtKiteKbn: 5, HosyuKbn: 0, Hks: 0, KouhiKbn: 0, SinKbn: 0,
                Kikan: R_MUKOU_MUSHI_REC, SikibetuRange: 0, ListCount: 0, fukagetu: 0, nisugetu: 0);
            int locShouniGaiGai_loc = this.SBL_SEARCH_1_BY_LC(rec, 1058,
                PtKiteKbn: 5, HosyuKbn: 0, Hks: 0, KouhiKbn: 0, SinKbn: 0,
                Kikan: R_MUKOU_MUSHI_REC, SikibetuRange: 0, ListCount: 0, fukagetu: 0, nisugetu: 0);
            // Reset so the flag now means in-house. A 1510 record sets it TRUE, and a 1058 record,
            // checked inside that block, sets it back to FALSE, so out-of-house wins when both
            // exist.
            sinseiji = FALSE;
            HOKEN_IF(this.HOKEN_EXIST(locShouniGaiNai_loc));
            SET_NUM(ref sinseiji, TRUE);
            HOKEN_IF(this.HOKEN_EXIST(locShouniGaiGai_loc));
            SET_NUM(ref sinseiji, FALSE);
            HOKEN_END_IF();
            // A first visit (1000) picks 1068 when in-house and 1057 otherwise. A revisit (1001
            // without 2756) picks 1062 or 1061 the same way. The chosen loc comes back through
            // ShounikaGairai_loc.
            HOKEN_IF(this.HOKEN_EXIST(this.SBL_SEARCH_1_BY_LC(rec, 1000,
                PtKiteKbn: 5, HosyuKbn: 0, Hks: 0, KouhiKbn: 0, SinKbn: 0,
                Kikan: R_MUKOU_MUSHI_REC, SikibetuRange: 0, ListCount: 0, fukagetu: 0, nisugetu: 0)));
            HOKEN_IF(sinseiji == TRUE);
            this.QUERYMAKE_SETLOC2(HokenDefined.R_1RAIIN,
                 HokenDefined.SHIDOU_SONOTA,
                 1068,
                 (GS.SBL_NUM_MESSAGEBOX ? "SBLogic:998:01 " : "") + "小児科外来診療料<院内処方>初診時",
                 GETTEN_CODE(HokenDefined.SHIDOU_SONOTA, 1068, 0, 0), out ShounikaGairai_loc);
            HOKEN_ELSE();
            this.QUERYMAKE_SETLOC2(HokenDefined.R_1RAIIN,
                 HokenDefined.SHIDOU_SONOTA,
                 1057,
                 (GS.SBL_NUM_MESSAGEBOX ? "SBLogic:998:02 " : "") + "小児科外来診療料<院外処方>初診時",
                 GETTEN_CODE(HokenDefined.SHIDOU_SONOTA, 1057, 0, 0), out ShounikaGairai_loc);
            HOKEN_END_IF();
            HOKEN_ELSE_IF(this.HOKEN_EXIST(this.SBL_SEARCH_1_BY_LC(rec, 1001,
                PtKiteKbn: 5, HosyuKbn: 0, Hks: 0, KouhiKbn: 0, SinKbn: 0,
                Kikan: R_MUKOU_MUSHI_REC, SikibetuRange: 0, ListCount: 0, fukagetu: 0, nisugetu: 0)) &&
                this.HOKEN_NOT_EXIST(this.SBL_SEARCH_1_BY_LC(rec, 2756,
                PtKiteKbn: 5, HosyuKbn: 0, Hks: 0, KouhiKbn: 0, SinKbn: 0,
                Kikan: R_MUKOU_MUSHI_REC, SikibetuRange: 0, ListCount: 0, fukagetu: 0, nisugetu: 0)));
            HOKEN_IF(sinseiji == TRUE);
            this.QUERYMAKE_SETLOC2(HokenDefined.R_1RAIIN,
                 HokenDefined.SHIDOU_SONOTA,
                 1062,
                 (GS.SBL_NUM_MESSAGEBOX ? "SBLogic:998:03 " : "") + "小児科外来診療料<院内処方>再診時",
                 GETTEN_CODE(HokenDefined.SHIDOU_SONOTA, 1062, 0, 0), out ShounikaGairai_loc);
            HOKEN_ELSE();
            this.QUERYMAKE_SETLOC2(HokenDefined.R_1RAIIN,
                 HokenDefined.SHIDOU_SONOTA,
                 1061,
                 (GS.SBL_NUM_MESSAGEBOX ? "SBLogic:998:04 " : "") + "小児科外来診療料<院外処方>再診時",
                 GETTEN_CODE(HokenDefined.SHIDOU_SONOTA, 1061, 0, 0), out ShounikaGairai_loc);
            HOKEN_END_IF();
            // From here the closing calls unwind, in reverse order, the blocks opened for the
            // visit type, the two in-house checks, the existing 4128 record and the main
            // condition, so any new block has to keep this pairing.
            HOKEN_END_IF();
            HOKEN_END_IF();
            HOKEN_END_IF();
            HOKEN_END_IF();
        }
    }
}
