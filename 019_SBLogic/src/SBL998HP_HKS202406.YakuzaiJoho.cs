/*
 * Decides, for the record hoken[rec], whether further entries should be proposed or inserted next
 * to it, and does this in three public checks that share the rec index and the hoken array. Each
 * check returns at once when HO_FLAG() is false. It then builds a chain of HOKEN_IF / HOKEN_ELSE /
 * HOKEN_END_IF calls whose conditions come from SBL_SEARCH_1_BY_LC, SBL_SEARCH_1_BY_CODE and
 * SBL_COUNT_SUM_LC lookups, and offsets found early feed later conditions. Candidates are raised
 * through QUERYMAKE2, or, in CheckYakuzaiJoho, confirmed in a dialog and then searched for or
 * inserted after an anchor record.
 */
using SBLBase;
using SailBoatLib;    //MANS,SB関数宣言重複のため

namespace SBLogic
{
    public partial class SBL998HP_HKS202406 : SBLBase.SBLBaseHP_HKS202406, SBLBase.ISBLogicHP
    {

        //********************************
        // 療養担当手当等 確認
        // ※入院(外来含む)の診療報酬
        //********************************
        public void CheckRyouyouTantou()
        {
            // Nothing is evaluated unless the condition state is already true on entry, so a
            // caller inside a false HOKEN_IF block gets no queries from this check.
            if (HO_FLAG() != true) return;

            int kyouka_off = 0;
            int fukkou_off = 0;
            int niinshi_off = 0;
            int kyokutou_off = 0;
            // The outer gate needs all of the following: rec's combination number lies within
            // sta_comeh..end_comeh, and the record is not self-pay unless Hoken7Mode is set. Code
            // 6168 must be present and 3028 absent. The visit month must be November through April
            // (11, 12, 1..4). For example, month 12 passes and month 5 fails.
            HOKEN_IF(HokenDefined.sta_comeh <= (int)hoken[rec].HOK_COMEH_NO() && (int)hoken[rec].HOK_COMEH_NO() <= HokenDefined.end_comeh            // 組合せ
                && (HOKEN_HOUBETSU_IsJihi(rec) == 0 || HokenDefined.Hoken7Mode)                                                                  // 自費保険以外、或いは、健保法対象外
                && HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 6168, 5, 0, 0, 0, 0, 0, 0, 0, 0, 0))                                                      // 入院(診療科)
                && HOKEN_NOT_EXIST(SBL_SEARCH_1_BY_LC(rec, 3028, 5, 0, 0, 0, 0, 0, 0, 0, 0, 0))                                                  // 精神科特例過算定申告(外保)
                && (hoken[rec].RAIIN_MONTH() >= 11 || hoken[rec].RAIIN_MONTH() <= 4));
            // Splits into an outpatient path, which proposes SAISHIN 1019 with R_CAL_1M, and an
            // inpatient path after HOKEN_ELSE, which proposes 1020 with R_1RAIIN.
            HOKEN_IF(hoken[rec].IS_GAIRAI());
            // 1019 is looked up twice with different search arguments (mode 5, and mode 2 with
            // 80/208). A hit in either one suppresses the outpatient proposal.
            SET_NUM(ref kyouka_off, SBL_SEARCH_1_BY_CODE(rec, HokenDefined.SAISHIN, 1019, -1, 5, 0, 0, 0, 0, 0, 0, 0, 0, 0));
            SET_NUM(ref fukkou_off, SBL_SEARCH_1_BY_CODE(rec, HokenDefined.SAISHIN, 1019, -1, 2, 0, 80, 0, 208, 0, 0, 0, 0, 0));
            HOKEN_IF(HOKEN_NOT_EXIST(kyouka_off) && HOKEN_NOT_EXIST(fukkou_off));
            // The "SBLogic:998:13 " prefix is added only when SBL_NUM_MESSAGEBOX is on, so
            // message-numbered builds can trace which check raised the query.
            QUERYMAKE2(HokenDefined.R_CAL_1M, 
                    HokenDefined.SAISHIN, 1019, 
                    (HokenDefined.GS.SBL_NUM_MESSAGEBOX ? ("SBLogic:998:13 "):"") + "療養担当手当 入院外一般診療",
                    GETTEN_CODE(HokenDefined.SAISHIN, 1019, 0, 0));
            HOKEN_END_IF();
            HOKEN_ELSE();
            // On the inpatient path, any one of four existing entries (1020 by code, or 1308, 1309
            // or 4656 by LC) blocks the proposal of 1020.
            SET_NUM(ref kyouka_off, SBL_SEARCH_1_BY_CODE(rec, HokenDefined.SAISHIN, 1020, -1, 4, 0, 0, 0, 0, 0, 0, 0, 0, 0));
            SET_NUM(ref fukkou_off, SBL_SEARCH_1_BY_LC(rec, 1308, 4, 0, 0, 0, 0, 0, 0, 0, 0, 0));
            SET_NUM(ref niinshi_off, SBL_SEARCH_1_BY_LC(rec, 1309, 4, 0, 0, 0, 0, 0, 0, 0, 0, 0));
            SET_NUM(ref kyokutou_off, SBL_SEARCH_1_BY_LC(rec, 4656, 4, 0, 0, 0, 0, 0, 0, 0, 0, 0));
            HOKEN_IF(HOKEN_NOT_EXIST(kyouka_off) &&
                    HOKEN_NOT_EXIST(fukkou_off) &&
                    HOKEN_NOT_EXIST(niinshi_off) &&
                    HOKEN_NOT_EXIST(kyokutou_off));
            QUERYMAKE2(HokenDefined.R_1RAIIN, 
                    HokenDefined.SAISHIN, 1020,
                    (HokenDefined.GS.SBL_NUM_MESSAGEBOX ? ("SBLogic:998:14 "):"") + "療養担当手当 入院診療", 
                    GETTEN_CODE(HokenDefined.SAISHIN, 1020, 0, 0));
            // These three closings pair, in order, with the HOKEN_IF at 41, the IS_GAIRAI split at
            // 27 and the outer gate at 22. Removing one would unbalance the condition stack for
            // every later check.
            HOKEN_END_IF();
            HOKEN_END_IF();
            HOKEN_END_IF();
        }


        //********************************
        // 汎用防止:皮膚科特定疾患処置
        //********************************
        public void CheckHifukaShikkan(int ShounikaGairai_loc, int sick_flag)
        {
            // ShounikaGairai_loc is an offset found by the caller, and any existing one blocks the
            // outpatient proposals below. sick_flag is OR-ed into both disease masks.
            if (HO_FLAG() != true) return;

            int gairai_off = 0;      // 皮膚科特定疾患処置外来モード
            int nyuuin_off = 0;
            int kyukan_off = 0;
            float left;

            // gairai_off receives a count here, not an offset, which is why it is later tested
            // with < 1 rather than HOKEN_EXIST.
            SBL_COUNT_SUM_LC(rec, new uint[2] { 1012, 0 }, 7, 2, 0, 80, 0, 208, 0, out gairai_off, out left);

            // 入院
            nyuuin_off = SBL_SEARCH_1_BY_LC(rec, 2006, 2, -1, 144, 0, 0, 0, 0, 0, 0, 0);  // 入院料
            HOKEN_IF(HOKEN_EXIST(nyuuin_off));
            // The 5924 search starts from the found admission record rather than from rec. If that
            // entry exists but its department differs from rec's, the admission is treated as
            // absent for this check.
            SET_NUM(ref kyukan_off, SBL_SEARCH_1_BY_LC(nyuuin_off, 5924, 6, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0));   // 急性期等早期退院体制加算
            HOKEN_IF(HOKEN_EXIST(kyukan_off) && (hoken[nyuuin_off].shinryouka != hoken[rec].shinryouka));
            //入院日と急性期等早期退院体制加算の病棟
            SET_NUM(ref nyuuin_off, HokenDefined.NOT_EXIST);
            HOKEN_END_IF();
            HOKEN_END_IF();
            // HOKEN_IF is an ordinary call and the braces are a plain block, so the statements
            // inside always run. Whether they take effect depends on SET_NUM honouring the
            // condition state.
            HOKEN_IF(HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 6164, 5, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0)));
            {
                // When 6164 is present, both the count and the admission are cleared. When only
                // 6166 is present, only the count is reset, so an admission found above still
                // blocks the proposals.
                SET_NUM(ref gairai_off, 0);
                SET_NUM(ref nyuuin_off, HokenDefined.NOT_EXIST);
            }
            HOKEN_ELSE_IF(HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 6166, 5, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0)));    // 特別入院時医学管理料1
            {
                SET_NUM(ref gairai_off, 0);
            }
            HOKEN_END_IF();

            // 外来
            int gairai_on = SBL_SEARCH_1_BY_LC(rec, 2006, 5, 0, 0, 0, 0, 0, 0, 0, 0, 0);                   // 初診料
            int shoni_on = SBL_SEARCH_1_BY_LC(rec, 2756, 5, 0, 0, 0, 0, 0, 0, 0, 0, 0);                   // 小児科・小児歯科特例対象加算
            // The outpatient gate needs all of these: a count below 1, no admission, no 2006 in
            // mode 5, no 2756, no 6117 and no caller-supplied ShounikaGairai_loc.
            HOKEN_IF(gairai_off < 1 &&
                     !HOKEN_EXIST(nyuuin_off) && !HOKEN_EXIST(gairai_on) && HOKEN_NOT_EXIST(shoni_on) &&
                     HOKEN_NOT_EXIST(SBL_SEARCH_1_BY_LC(rec, 6117, 5, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0)) &&  // 歯科医療機関連携加算
                     HOKEN_NOT_EXIST(ShounikaGairai_loc));
            // The first procedure, HIHUKATOKU 0, is proposed when a disease matching SICK_HIFUKA_1
            // or sick_flag exists for rec's combination.
            HOKEN_IF(HokenDefined.SBLF.MI_SBL_HAS_DISEASE(PHALGO_STRUCT(), hoken[rec].HOK_COMEH_NO(), HokenDefined.SICK_HIFUKA_1 | sick_flag));
            QUERYMAKE2(HokenDefined.R_1RAIIN, HokenDefined.HIHUKATOKU, 0, HokenDefined.halgo15_tmpstr11, GETTEN_CODE(HokenDefined.HIHUKATOKU, 0, 0, HokenDefined.TEN_HIFUKA_TOKUTEI1()));
            HOKEN_END_IF();

            HOKEN_IF(HokenDefined.SBLF.MI_SBL_HAS_DISEASE(PHALGO_STRUCT(), hoken[rec].HOK_COMEH_NO(), HokenDefined.SICK_HIFUKA_2 | sick_flag));
            // cnt1 counts every SICK_HIFUKA_2 disease, and cnt2 counts only those matched with
            // 8011.
            int cnt1 = COUNT_SICK_KIND(HokenDefined.SICK_HIFUKA_2, 0, 0, (int)hoken[rec].HOK_COMEH_NO());
            int cnt2 = COUNT_SICK_KIND(HokenDefined.SICK_HIFUKA_2, 8011, 0, (int)hoken[rec].HOK_COMEH_NO());
            // && binds tighter than ||, so age matters only when every counted disease is of the
            // 8011 kind. For example, cnt1=2, cnt2=2 at age 10 fails, cnt1=2, cnt2=2 at age 16
            // passes, and cnt1=3, cnt2=2 passes at any age. An existing HIHUKATOKU 0 found in mode
            // 5 also blocks HIHUKATOKU 1.
            HOKEN_IF((cnt1 == cnt2 && hoken[rec].NENREI() >= 16 || cnt1 != cnt2) &&
                     HOKEN_NOT_EXIST(SBL_SEARCH_1_BY_CODE(rec, HokenDefined.HIHUKATOKU, 0, -1, 5, 0, 0, 0, 0, 0, 0, 0, 0, 0)));
            QUERYMAKE2(HokenDefined.R_1RAIIN, HokenDefined.HIHUKATOKU, 1, HokenDefined.halgo15_tmpstr12, GETTEN_CODE(HokenDefined.HIHUKATOKU, 1, 0, HokenDefined.TEN_HIFUKA_TOKUTEI2()));
            HOKEN_END_IF();
            HOKEN_END_IF();
            // This closes the outpatient gate opened at 92. The two closings above it end the
            // disease tests at 103 and 100.
            HOKEN_END_IF();
        }


        //********************************
        // 指導その他_薬剤情報提供料 
        //********************************		
        public void CheckYakuzaiJoho(int ShounikaGairai_loc)
        {
            // All further work sits inside the Hoken7Mode branch, so with that mode off the method
            // does nothing.
            if (HO_FLAG() != true) return;

            int last2_off = 0;
            int last3_off = 0;
            int last4_off = 0;
            int tmp = 0;
            int sum_cnt;
            int dlgcknum;
            float left;
            string tmpstr = ""; 
            string tmpstr2 = "";
            string tmpstr11 = "";
            string tmpstr12 = "";
            string msgstr = "";
            int[] tmparray1 = new int[6];
            int[] tmparray2 = new int[2];
            if (HokenDefined.Hoken7Mode)
            {   // レセ電算記載要領7.0対応(健康手帳記載の薬剤情報提供料)
                SET_NUM(ref last2_off, SBL_SEARCH_1_BY_LC(rec, 1000, 5, 0, 0, 0, 0, 0, 0, 0, 0, 0));    // 服薬情報等提供料
                SET_NUM(ref tmp, 1000); // 服薬情報等提供料

                SET_NUM(ref last3_off, SBL_SEARCH_1_BY_CODE(rec, HokenDefined.SHOSHIN, 1001, -1, 5, 0, 0, 0, 0, 0, 0, 0, 0, 0));         // C001、C001-2、F400
                SET_NUM(ref last4_off, SBL_SEARCH_1_BY_CODE(rec, HokenDefined.SHIDOU_SONOTA, 1068, -1, 5, 0, 0, 0, 0, 0, 0, 0, 0, 0));   // B006
                HOKEN_IF(HOKEN_EXIST(last4_off));
                SET_NUM(ref last2_off, last4_off);
                SET_NUM(ref tmp, HOK_LOGIC(last2_off, 0));
                HOKEN_END_IF();
                SET_NUM(ref last4_off, SBL_SEARCH_1_BY_CODE(rec, HokenDefined.SHIDOU_SONOTA, 1057, -1, 5, 0, 0, 0, 0, 0, 0, 0, 0, 0));   // B002,B003
                HOKEN_IF(HOKEN_EXIST(last4_off));
                SET_NUM(ref last2_off, last4_off);
                SET_NUM(ref tmp, HOK_LOGIC(last2_off, 0));
                HOKEN_END_IF();

                // These direct assignments set the offsets used from here on, independent of the
                // condition state.
                last2_off = SBL_SEARCH_1_BY_LC(rec, 1510, 5, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0);        // 薬剤服用歴管理指導料(初回)
                last3_off = SBL_SEARCH_1_BY_LC(rec, 1058, 5, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0);        // 薬剤服用歴管理指導料(２回目以降)
                // When entry 1058 exists, last2_off is cleared, so 1058 is preferred over 1510 as
                // the anchor below.
                HOKEN_IF(HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 1058, 5, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0))); // 薬剤服用歴管理指導料(２回目以降)
                {
                    SET_NUM(ref last2_off, -1);
                }
                HOKEN_END_IF();
                // rec is the default anchor. It is replaced by the 1510 or 1058 entry when one was
                // found, and new entries are later searched for and inserted after this anchor.
                last4_off = rec;

                HOKEN_IF(HOKEN_EXIST(last2_off));
                SET_NUM(ref last4_off, last2_off);
                SET_NUM(ref tmp, 1510);
                HOKEN_ELSE_IF(HOKEN_EXIST(last3_off));
                SET_NUM(ref last4_off, last3_off);
                SET_NUM(ref tmp, 1058);
                HOKEN_END_IF();

                // The proposal also needs ho_kidou_mode(7) to be 0, no 4136 in mode 5 and no
                // ShounikaGairai_loc. When 4136 is found by the mode-2 search, it further needs
                // ExistSameShohouNaiyou(rec, 1510, false) to be false.
                HOKEN_IF((GET_NUM_ho_kidou_mode(7) == 0) &&
                        HOKEN_NOT_EXIST(SBL_SEARCH_1_BY_LC(rec, 4136, 5, 0, 0, 0, 0, 0, 0, 0, 0, 0)) &&
                        HOKEN_NOT_EXIST(ShounikaGairai_loc) &&
                        (HOKEN_EXIST(last2_off) || HOKEN_EXIST(last3_off)) &&
                        (!HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 4136, 2, 0, 80, 0, 176, 0, 0, 0, 0, 0)) ||
                         !ExistSameShohouNaiyou(rec, 1510, false)));    // 薬剤服用歴管理指導料(初回)と同一日
                // sum_cnt is non-zero when 4136 entries are counted, and then the message is
                // wrapped in halgo15_tmpstr22 instead of being used as is.
                SBL_COUNT_SUM_LC(rec, new uint[2] { 4136, 0 }, 7, 2, 0, 80, 0, 208, 0, out sum_cnt, out left);
                tmpstr = HokenDefined.GS.SBL_NUM_MESSAGEBOX ? ("SBLogic:998:10 " + "老人薬剤情報提供料(健康手帳記載)") : "老人薬剤情報提供料(健康手帳記載)";
                // The label in tmpstr is replaced only when the calculation date falls in
                // H2204_START_DATE..KEISAN_END_DATE. The plain if(HO_FLAG()) applies the HOKEN_IF
                // to an ordinary assignment.
                HOKEN_IF(CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), HokenDefined.H2204_START_DATE, HokenDefined.KEISAN_END_DATE));
                if (HO_FLAG()) tmpstr = HokenDefined.GS.SBL_NUM_MESSAGEBOX ? ("SBLogic:998:10 " + "薬剤情報提供料(健康手帳記載)") : "薬剤情報提供料(健康手帳記載)";
                HOKEN_END_IF();
                tmpstr2 = HokenDefined.GS.SBL_NUM_MESSAGEBOX ? ("SBLogic:998:11 " + "薬剤情報提供料") : "薬剤情報提供料";
                // The two-choice dialog is used when the anchor record passes ROUJIN_HOKEN_REC or
                // SEIHO_AGE70OVER_REC, or when the calculation date is in that range. Otherwise
                // the HOKEN_ELSE at 296 asks a yes/no question for 1071 only.
                HOKEN_IF(ROUJIN_HOKEN_REC(last4_off) || SEIHO_AGE70OVER_REC(last4_off) || CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), HokenDefined.H2204_START_DATE, HokenDefined.KEISAN_END_DATE));
                tmpstr11 = "";
                tmpstr12 = "";
                // Index 0 of tmparray1/tmparray2 is the entry offered first, and index 1 is the
                // one chosen with the switch button. When ho_kidou_mode(14) is 1, 1072 comes first
                // and 1071 second; otherwise the order is reversed. tmparray2 holds the point
                // value from GETTEN_CODE for each.
                HOKEN_IF(GET_NUM_ho_kidou_mode(14) == 1);
                SET_NUM(ref tmparray1[0], 1072);
                SET_NUM(ref tmparray2[0], (int)GETTEN_CODE(HokenDefined.SHIDOU_SONOTA, tmparray1[0], 0, HokenDefined.TEN_CHO_DAYS_KISAI()));
                SET_NUM(ref tmpstr11, tmpstr);
                SET_NUM(ref tmparray1[1], 1071);
                SET_NUM(ref tmparray2[1], (int)GETTEN_CODE(HokenDefined.SHIDOU_SONOTA, tmparray1[1], 0, HokenDefined.TEN_CHO_DAYS()));
                SET_NUM(ref tmpstr12, tmpstr2);
                HOKEN_ELSE();
                SET_NUM(ref tmparray1[0], 1071);
                SET_NUM(ref tmparray2[0], (int)GETTEN_CODE(HokenDefined.SHIDOU_SONOTA, tmparray1[0], 0, HokenDefined.TEN_CHO_DAYS()));
                SET_NUM(ref tmpstr11, tmpstr2);
                SET_NUM(ref tmparray1[1], 1072);
                SET_NUM(ref tmparray2[1], (int)GETTEN_CODE(HokenDefined.SHIDOU_SONOTA, tmparray1[1], 0, HokenDefined.TEN_CHO_DAYS_KISAI()));
                SET_NUM(ref tmpstr12, tmpstr);
                HOKEN_END_IF();
                
                // 判断式が複雑化したので分離
                if (HO_FLAG())
                {
                    // If GETTEN_CODE gives 5 for the first entry and 3 for the second, the text
                    // reads "<label11>(5)を入力しますか？", then a line break, then
                    // "<label12>(3)を入力する場合は", then the switch-button sentence.
                    string tmp1str = tmpstr11 + "(" + tmparray2[0].ToString() + ")";
                    if (sum_cnt != 0)
                    {
                        msgstr = string.Format(HokenDefined.halgo15_tmpstr22, tmp1str);
                    }
                    else
                    {
                        msgstr = string.Copy(tmp1str);
                    }
                    tmp1str = "を入力しますか？\n" + tmpstr12 + "(" + tmparray2[1].ToString() + ")を入力する場合は\n「切替え」ボタンを押してください。";
                    msgstr = msgstr + tmp1str;
                }

                // The dialog result is both stored in dlgcknum and passed as the condition, and
                // the branches below compare it against IDYES and IDRETRY.
                HOKEN_IF(dlgcknum = CHECK_USER_KIRIKAE2(msgstr));
                HOKEN_IF(dlgcknum == HokenDefined.IDYES);
                // An IDYES answer sets this flag and then also reaches the HOKEN_ELSE at 256, so
                // it inserts the first-offered entry as well. Any other result that passes 214 and
                // is not IDRETRY does the same insertion without setting the flag.
                if (HO_FLAG()) HokenDefined.GB01.MI_set_GB_G_YakujoRoujinKenkou(1);
                HOKEN_END_IF();

                HOKEN_IF(dlgcknum == HokenDefined.IDRETRY); // 老人薬剤情報提供料(健康手帳記載)が存在していなかったら作る(処方箋)＝＞老人薬剤情報提供料とする
                if (HO_FLAG())
                {
                    last3_off = -1;
                    // The scan walks forward from the anchor while comeh_no and id_4 stay equal,
                    // and stops at the first record of another group. It records an existing
                    // SHIDOU_SONOTA entry with the wanted id_3_5, so a duplicate is never
                    // inserted.
                    for (int i = last4_off + 1; i < HokenDefined.SBLF.MI_SBL_GET_RANGE(PHALGO_STRUCT()); i++)
                    {
                        if (hoken[i].comeh_no != hoken[last4_off].comeh_no ||
                            hoken[i].id_4 != hoken[last4_off].id_4)
                        {
                            break;
                        }

                        // 「入力」（指導その他）で既に老人薬剤情報提供料(170039100)が存在していたら
                        if (hoken[i].id_3 == HokenDefined.SHIDOU_SONOTA && hoken[i].id_3_5 == tmparray1[1])
                        {
                            last3_off = i;
                            break;
                        }
                    }

                    // An insertion is attempted only when the scan found nothing and the anchor's
                    // id_hogai is 0. MI_cm_search_abs computes the position, and InsertOya runs
                    // only when it leaves dmy at 0. last4_off and last3_off are passed by ref to
                    // InsertOya.
                    if (last3_off == -1 && hoken[last4_off].id_hogai == 0)
                    {
                        int dmy = 0;
                        last3_off = HokenDefined.HC01.MI_cm_search_abs(PHALGO_STRUCT(), last4_off, HokenDefined.SBLF.MI_SBL_GET_RANGE(PHALGO_STRUCT()),
                                                                ref dmy,
                                                                HokenDefined.SHIDOU_SONOTA,
                                                                tmparray1[1],
                                                                hoken[last4_off].comeh_no,
                                                                (int)hoken[last4_off].id_4,
                                                                HokenDefined.COME,
                                                                hoken[last4_off].id_ko);
                        if (dmy == 0)
                        {
                            HokenDefined.HC07.InsertOya(PHALGO_STRUCT(), ref last4_off, ref last3_off, logic, HokenDefined.SHIDOU_SONOTA, tmparray1[1], 0);
                        }
                    }
                }
                // This branch mirrors the IDRETRY one but targets tmparray1[0], the entry offered
                // first.
                HOKEN_ELSE();   // 薬剤情報提供料が存在していなかったら作る(処方箋)
                if (HO_FLAG())
                {
                    last3_off = -1;
                    for (int i = last4_off + 1; i < HokenDefined.SBLF.MI_SBL_GET_RANGE(PHALGO_STRUCT()); i++)
                    {
                        if (hoken[i].comeh_no != hoken[last4_off].comeh_no ||
                            hoken[i].id_4 != hoken[last4_off].id_4)
                        {
                            break;
                        }

                        // 「入力」（指導その他）で既に薬剤情報提供料(170039000)が存在していたら
                        if (hoken[i].id_3 == HokenDefined.SHIDOU_SONOTA && hoken[i].id_3_5 == tmparray1[0])
                        {
                            last3_off = i;
                            break;
                        }
                    }

                    if (last3_off == -1 && hoken[last4_off].id_hogai == 0)
                    {
                        int dmy = 0;
                        last3_off = HokenDefined.HC01.MI_cm_search_abs(PHALGO_STRUCT(), last4_off, HokenDefined.SBLF.MI_SBL_GET_RANGE(PHALGO_STRUCT()),
                                                                ref dmy,
                                                                HokenDefined.SHIDOU_SONOTA,
                                                                tmparray1[0],
                                                                hoken[last4_off].comeh_no,
                                                                (int)hoken[last4_off].id_4,
                                                                HokenDefined.COME,
                                                                hoken[last4_off].id_ko);
                        if (dmy == 0)
                        {
                            HokenDefined.HC07.InsertOya(PHALGO_STRUCT(), ref last4_off, ref last3_off, logic, HokenDefined.SHIDOU_SONOTA, tmparray1[0], 0);
                        }
                    }
                }
                HOKEN_END_IF();

                HOKEN_END_IF();
                HOKEN_ELSE();
                // In this branch the message always names 1071 with its TEN_CHO_DAYS point value,
                // and it has no switch option.
                if (HO_FLAG())
                {
                    string tmp1str = tmpstr2 + "(" + ((int)GETTEN_CODE(HokenDefined.SHIDOU_SONOTA, 1071, 0, HokenDefined.TEN_CHO_DAYS())).ToString() + ")";
                    if (sum_cnt != 0)
                    {
                        msgstr = string.Format(HokenDefined.halgo15_tmpstr22, tmp1str);
                    }
                    else
                    {
                        msgstr = string.Copy(tmp1str);
                    }
                }
                // CHECK_USER gates the insertion, so a negative answer leaves the records
                // unchanged.
                HOKEN_IF(CHECK_USER(msgstr));

                if (HO_FLAG())
                {
                    last3_off = -1;
                    // The scan and insertion repeat the two-choice branches with the fixed code
                    // 1071.
                    for (int i = last4_off + 1; i < HokenDefined.SBLF.MI_SBL_GET_RANGE(PHALGO_STRUCT()); i++)
                    {
                        if (hoken[i].comeh_no != hoken[last4_off].comeh_no ||
                            hoken[i].id_4 != hoken[last4_off].id_4)
                        {
                            break;
                        }

                        // 「入力」（指導その他）で既に薬剤情報提供料(170039011)が存在していたら
                        if (hoken[i].id_3 == HokenDefined.SHIDOU_SONOTA && hoken[i].id_3_5 == 1071)
                        {
                            last3_off = i;
                            break;
                        }
                    }

                    if (last3_off == -1 && hoken[last4_off].id_hogai == 0)
                    {
                        int dmy = 0;
                        last3_off = HokenDefined.HC01.MI_cm_search_abs(PHALGO_STRUCT(), last4_off, HokenDefined.SBLF.MI_SBL_GET_RANGE(PHALGO_STRUCT()),
                                                                ref dmy,
                                                                HokenDefined.SHIDOU_SONOTA,
                                                                1071,
                                                                hoken[last4_off].comeh_no,
                                                                (int)hoken[last4_off].id_4,
                                                                HokenDefined.COME,
                                                                hoken[last4_off].id_ko);
                        // As in the two branches above, the insertion is made under last4_off,
                        // the same anchor the search used.
                        if (dmy == 0)
                        {
                            HokenDefined.HC07.InsertOya(PHALGO_STRUCT(), ref last4_off, ref last3_off, logic, HokenDefined.SHIDOU_SONOTA, 1071, 0);
                        }
                    }
                }
                // These closings pair with CHECK_USER at 309, the two-choice split at 179 and the
                // proposal gate at 167.
                HOKEN_END_IF();
                HOKEN_END_IF();
                HOKEN_END_IF();
            }
        }
    }
}
