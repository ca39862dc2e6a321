/*
 * Prepares records for later logics under logic 0-998 in the SBPHASE_BEFORE10 phase, rather than
 * booking points. Only the record that LOCATE_LC returns for this logic runs the body, and that
 * body walks the whole record range in several passes. For patients with insurance logic 10075 or
 * 10076, one pass adds logic 14959 to qualifying records. When a setting is on, another pass
 * replaces start-date entries with selection comments. Outside Hoken7Mode, a pass inserts dated
 * 194/0 records parsed from option strings. Further passes spread logic 5981 by hobetu and
 * comeh_no and add logics 16461 and 16462 based on pairs of existing logics.
 */
using System;
using System.Collections.Generic;
using SBLBase;
using SailBoatLib;
using System.Collections.Concurrent;

namespace SBLogic
{
    /// <summary>
    /// SBLogic for HP0202404 (ID:998 epoch before 2024/ 4/10 SBPHASE_BEFORE10)
    /// Revised:2024/06/28
    /// ・2024/06/28 新規作成
    /// </summary>
	[System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)]
	[System.Runtime.InteropServices.AutomationProxy(false)]
    public class SBL998BeforeHP_HKS202406 : SBLBaseHP_HKS202406, ISBLogicHP
    {

        /// <summary>
        /// Single logic entry parsed by GetLogicsHP. No past records are requested.
        /// </summary>
        private string[] MyLogic = { "0-998" };
        private string[] MyReadPast = { };

        /// <summary>
        /// This class uses the SBPHASE_BEFORE10 phase instead of the default.
        /// </summary>
        private short MySBPhase = HokenDefined.SBPHASE_BEFORE10;

        public SBL998BeforeHP_HKS202406()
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
        /// <summary>
        /// Init, ENDDATE and CalcHP only forward to the base class.
        /// </summary>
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

        /// <summary>
        /// Code prefixes matched with StartsWith against each medicine record's code. A short entry
        /// matches every code that begins with it, so a single entry can cover many codes.
        /// </summary>
        private static string[] YJList = new string[] { "421", "422", "423", "424", "429", "3999412","3999413","3999427","3999425","6399407","6399402", "6399408","6399406", "6399422","6399416", "6399420","6399419", "6250" };

        /// <summary>
        /// The dictionary is static, so all instances share it. Once InitAppendYJList has added its
        /// entry, the Count check stops later calls from adding again.
        /// </summary>
        private static Dictionary<string, int> AppendYJList = new Dictionary<string, int>();

        private void InitAppendYJList()
        {
            if (AppendYJList.Count > 0)
            {
                return;
            }
            AppendYJList["6250404"] = 16716;
        }

        protected override void CalcHP_Core()
        {
            // Several records may carry logic 998. Only the one that LOCATE_LC finds in R_ALL runs
            // the passes below, and those passes cover the whole range themselves.
            if (LOCATE_LC(HokenDefined.R_ALL, logic) != rec)
            {
                return;
            }

            bool bIsKaigoRoukenHeisetsu = false;
            // The first pass runs only when the patient has insurance logic 10075 or 10076, and
            // bIsKaigoRoukenHeisetsu starts true only for 10075.
            if (IsKaigoRoukenHeisetsu() || IsKaigoRoukenSonota())
            {
                bIsKaigoRoukenHeisetsu = IsKaigoRoukenHeisetsu();

                int iParentRec;
                for (int i = 0; i < HokenDefined.SBLF.MI_SBL_GET_RANGE(PHALGO_STRUCT()); i++)
                {
                    bool bKazan = false;
                    // The parent is looked up for every record because a parent whose id_3 is 71
                    // also qualifies the record.
                    iParentRec = OYA_REC(i);
                    // Only records in these id_1 groups, or whose parent has id_3 71, can get
                    // logic 14959. For all other records bKazan stays false.
                    if (hoken[i].id_1 == HokenDefined.SHOSHIN || hoken[i].id_1 == HokenDefined.SAISHIN || hoken[i].id_1 == HokenDefined.SHIDOU || hoken[i].id_1 == 9
                        || (hoken[i].id_1 >= HokenDefined.NAIHUKU && hoken[i].id_1 <= 13) || hoken[i].id_1 == HokenDefined.CHUSHA
                        || hoken[iParentRec].id_3 == 71)

                    {
                        // Base rule: when the flag is set or no logic 16202 record exists, bKazan
                        // is set if there is also no logic 16203 record.
                        if (bIsKaigoRoukenHeisetsu || HOKEN_NOT_EXIST(SBL_SEARCH_1_BY_LC(i, 16202, 8)))
                        {
                            if (HOKEN_NOT_EXIST(SBL_SEARCH_1_BY_LC(i, 16203, 8)))
                            {
                                bKazan = true;
                            }
                        }

                        // Injection records without a logic 5449 record get bKazan regardless of
                        // the base rule.
                        if (hoken[i].id_1 == HokenDefined.CHUSHA && HOKEN_NOT_EXIST(SBL_SEARCH_1_BY_LC(i, 5449, 6)))
                        {
                            bKazan = true;
                        }

                        // This prefix check runs last, so a code matching any YJList entry clears
                        // bKazan whatever the earlier rules decided.
                        if (hoken[i].id_1 >= HokenDefined.NAIHUKU && hoken[i].id_1 <= 13) //内服外用湿布頓服院内院外
                        {
                            // The code is built from the record's id3, ncode and seq through
                            // HC07.GetKuKcode.
                            string sKuCode = HokenDefined.HC07.GetKuKcode(hoken[i].SHOCHI_ID3(), hoken[i].SHOCHI_NCODE(), hoken[i].SHOCHI_SEQ());

                            foreach (string sKeikoKuYj in YJList)
                            {
                                if (sKuCode.StartsWith(sKeikoKuYj))
                                {
                                    bKazan = false;
                                    break;
                                }
                            }
                        }
                    }

                    // The flag carries over to later records. A logic 16205 record turns it on,
                    // while a logic 16204 record only keeps it on. Once on, it relaxes the base
                    // rule from the next record onward. Example: with only 10076, records before
                    // the first 16205 record qualify only without a 16202 record, but records
                    // after it qualify even with one.
                    if ((bIsKaigoRoukenHeisetsu && HOKEN_EXIST(SBL_SEARCH_1_BY_LC(i, 16204, 8)))
                       || HOKEN_EXIST(SBL_SEARCH_1_BY_LC(i, 16205, 8)))
                    {
                        bIsKaigoRoukenHeisetsu = true;
                    }

                    if (bKazan)
                    {
                        ADD_LOGIC_TO_HOKEN_STRUCT(i, 14959); //照射の薬剤
                    }
                }
            }

            //追加漏れチェック
            InitAppendYJList();
            // InitAppendYJList is called here each time, but it fills the dictionary only on the
            // first call.
            int iShoChi1Idx;
            int iNameComment;
            int iKaishiIdx;
            {
                {
                    if (HokenDefined.GS.SBL_REPLACE_KAISHIBI_TO_SENTAKUCOMMENT == 1)
                    {
                        for (iShoChi1Idx = 0; iShoChi1Idx < HokenDefined.SBLF.MI_SBL_GET_RANGE(PHALGO_STRUCT()); iShoChi1Idx++)
                        {
                            // Candidates are records with id3 194 and ncode 0 whose id_hogai is
                            // not 1 and that HasKaishibiSentakuComment accepts. Its out values
                            // give the comment and start index used by the next two calls.
                            if (hoken[iShoChi1Idx].id_hogai != 1 && SHOCHI_ID3(iShoChi1Idx) == 194 &&
                                    SHOCHI_NCODE(iShoChi1Idx) == 0 && HasKaishibiSentakuComment(iShoChi1Idx, out iNameComment, out iKaishiIdx))
                            {
                                // The replacement under logic 992 happens only when no matching
                                // selection comment is already in the prescription. The original
                                // record is then flagged delete_sareta.
                                if (HOKEN_NOT_EXIST(SearchSentakuCommentInShohou(iShoChi1Idx, iNameComment, iKaishiIdx)))
                                {
                                    ReplaceKaishibiToSentakuComment(iShoChi1Idx, 992, iNameComment, iKaishiIdx);
                                    hoken[iShoChi1Idx].status.delete_sareta = 1;
                                }
                            }
                        }
                    }
                    {
                        {
                            {
                                {
                                    {
                                        {
                                            {
                                                {
                                                    {
                                                        {
                                                            int iShoChi1;

                                                            // Outside Hoken7Mode, each record that has logic
                                                            // 19151 but no 194/0 code record gets a new dated
                                                            // 194/0 record inserted after it, provided its
                                                            // option string matches the start-date comment in
                                                            // the prescription.
                                                            if (!HokenDefined.Hoken7Mode)
                                                            {
                                                                for (iShoChi1 = 0; iShoChi1 < HokenDefined.SBLF.MI_SBL_GET_RANGE(PHALGO_STRUCT()); iShoChi1++)
                                                                {
                                                                    if (HOKEN_EXIST(SBL_SEARCH_1_BY_LC(iShoChi1, 19151, 8, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC)) &&
                                                                            HOKEN_NOT_EXIST(SBL_SEARCH_1_BY_CODE(iShoChi1, 194, 0, 0, 6, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC)))
                                                                    {
                                                                        // The id= field runs from just after its
                                                                        // three-character key to the next comma. Example:
                                                                        // for text containing id=12,nc=3, the substring
                                                                        // starts three characters after iComIdx and has
                                                                        // length iDelIdx − iComIdx − 3, which gives 12. A
                                                                        // missing key or comma skips the record.
                                                                        string sOptString = hoken[iShoChi1].id_6_c_str;
                                                                        int iComIdx = sOptString.IndexOf("id=");
                                                                        int iDelIdx = iComIdx != -1 ? sOptString.IndexOf(",", iComIdx) : -1;
                                                                        if (iComIdx != -1 && iDelIdx != -1)
                                                                        {
                                                                            int iCommentId = 0;
                                                                            string sNameComment = sOptString.Substring(iComIdx + 3, iDelIdx - iComIdx - 3);
                                                                            if (int.TryParse(sNameComment, out iCommentId))
                                                                            {
                                                                                // The nc= search starts again from the beginning of
                                                                                // the string and is cut the same way, so this field
                                                                                // also needs a trailing comma.
                                                                                iComIdx = sOptString.IndexOf("nc=");
                                                                                iDelIdx = iComIdx != -1 ? sOptString.IndexOf(",", iComIdx) : -1;
                                                                                if (iComIdx != -1 && iDelIdx != -1)
                                                                                {
                                                                                    int iNameCode = 0;
                                                                                    string sNameCode = sOptString.Substring(iComIdx + 3, iDelIdx - iComIdx - 3);
                                                                                    // Both parsed numbers must equal the comment id and
                                                                                    // start index that HasKaishibiSentakuCommentInShohou
                                                                                    // reports for this record. Otherwise nothing is
                                                                                    // inserted.
                                                                                    if (int.TryParse(sNameCode, out iNameCode) && HasKaishibiSentakuCommentInShohou(iShoChi1, out int iNamecom, out int iKaishiIndex) &&
                                                                                            iNamecom == iCommentId && iKaishiIndex == iNameCode)
                                                                                    {
                                                                                        // With fewer than four '<' pieces, dt keeps the
                                                                                        // default DateTime value, and that value is what
                                                                                        // gets written to the new record.
                                                                                        DateTime dt = new DateTime();
                                                                                        sOptString = hoken[iShoChi1].id_6_c_str;
                                                                                        // The date comes from the text after the first,
                                                                                        // second and third '<', each cut at its first '>'
                                                                                        // and read as year, month and day in that order. A
                                                                                        // piece that does not parse leaves its part at 0.
                                                                                        string[] aDateItems = sOptString.Split('<');
                                                                                        if (aDateItems.GetLength(0) >= 4)
                                                                                        {
                                                                                            string sYearString = aDateItems[1].Substring(0, aDateItems[1].IndexOf(">"));
                                                                                            string sMonthString = aDateItems[2].Substring(0, aDateItems[2].IndexOf(">"));
                                                                                            string sShonthString = aDateItems[3].Substring(0, aDateItems[3].IndexOf(">"));
                                                                                            int iSYear, iSMonth, iSDay;
                                                                                            int.TryParse(sYearString, out iSYear);
                                                                                            int.TryParse(sMonthString, out iSMonth);
                                                                                            int.TryParse(sShonthString, out iSDay);
                                                                                            dt = new DateTime(iSYear, iSMonth, iSDay);
                                                                                        }
                                                                                        // The new record is inserted at iShoChi1 + 1 under
                                                                                        // the same parent, taking the parent's id3 and ncode
                                                                                        // plus code 194/0 under logic 992. Both indexes are
                                                                                        // passed by reference, and iMushiRec is then used as
                                                                                        // the index of the inserted record.
                                                                                        int iOyaRec = OYA_REC(iShoChi1);
                                                                                        int iMushiRec = iShoChi1 + 1;
                                                                                        HokenDefined.SBLF.MI_SBL_INSERT_NOREDO(PHALGO_STRUCT(), ref iOyaRec, 992, ref iMushiRec, SHOCHI_ID3(iOyaRec), SHOCHI_NCODE(iOyaRec), 194, 0, 0);
                                                                                        // The flags and the date are set right after the
                                                                                        // insert, on the index the insert returned.
                                                                                        hoken[iMushiRec].status.make_de_tukurareta = 0;
                                                                                        hoken[iMushiRec].status.delete_sareta = 1;
                                                                                        hoken[iMushiRec].id_10_seikyu = (byte)(HokenDefined.TANNI_JIKOKU);
                                                                                        HokenDefined.HC07.SetDate(PHALGO_STRUCT(), iMushiRec, dt.Year, dt.Month, dt.Day, 1);
                                                                                    }
                                                                                }
                                                                            }
                                                                        }
                                                                    }
                                                                }
                                                            }

                                                            {
                                                                {
                                                                    {
                                                                        {
                                                                            {
                                                                                int iHoken;

                                                                                // Logic 5981 pass: a record with hobetu 628 gets the
                                                                                // logic itself, and a record with hobetu 728 spreads
                                                                                // it to every record that shares its comeh_no.
                                                                                for (iHoken = 0; iHoken < HokenDefined.SBLF.MI_SBL_GET_RANGE(PHALGO_STRUCT()); iHoken++)
                                                                                {
                                                                                    if (GET_HOBETU(iHoken) == 628) //Ｈ２１.１０.０１～
                                                                                    {
                                                                                        ADD_LOGIC_TO_HOKEN_STRUCT(iHoken, 5981);
                                                                                    }
                                                                                    else if (GET_HOBETU(iHoken) == 728) //Ｈ２１.１０.０１～
                                                                                    {
                                                                                        // The inner scan includes the 728 record itself. It
                                                                                        // skips records with id3 120 and records where the
                                                                                        // search already finds logic 5981.
                                                                                        UInt32 uICOMEH_NO = hoken[iHoken].comeh_no;    //Ｈ２１．１０．０１～
                                                                                        for (int i = 0; i < HokenDefined.SBLF.MI_SBL_GET_RANGE(PHALGO_STRUCT()); i++)
                                                                                        {
                                                                                            if (hoken[i].comeh_no == uICOMEH_NO && SHOCHI_ID3(i) != 120
                                                                                                 && HOKEN_NOT_EXIST(SBL_SEARCH_1_BY_LC(i, 5981, 8, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC)))
                                                                                            {
                                                                                                ADD_LOGIC_TO_HOKEN_STRUCT(i, 5981);
                                                                                            }
                                                                                        }
                                                                                    }
                                                                                }
                                                                                {
                                                                                    {
                                                                                        {
                                                                                            {
                                                                                                {
                                                                                                    int iShoChi2;
                                                                                                    {
                                                                                                        for (iShoChi2 = 0; iShoChi2 < HokenDefined.SBLF.MI_SBL_GET_RANGE(PHALGO_STRUCT()); iShoChi2++)
                                                                                                        {
                                                                                                            // Only records that already hold logic 16458 are
                                                                                                            // checked against the pairs below.
                                                                                                            if (HOKEN_EXIST(SBL_SEARCH_1_BY_LC(iShoChi2, 16458, 8, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC)))
                                                                                                            {
                                                                                                                // Only LogicNum is read from each pair. pair3 and
                                                                                                                // pair4 share LogicNum 2051, so the last test asks
                                                                                                                // for 2051 at search level 8 but not at level 5.
                                                                                                                LogicPair pair1 = new LogicPair(2047, 14943);
                                                                                                                LogicPair pair2 = new LogicPair(2044, 14943);
                                                                                                                LogicPair pair3 = new LogicPair(2051, 18543);
                                                                                                                LogicPair pair4 = new LogicPair(2051, 18544);

                                                                                                                //レジメンが計上さない時2.0-16461(見せかけ)
                                                                                                                if (HOKEN_EXIST(SBL_SEARCH_1_BY_LC(iShoChi2, pair1.LogicNum, 8, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC))
                                                                                                                      && HOKEN_EXIST(SBL_SEARCH_1_BY_LC(iShoChi2, pair1.LogicNum, 4, 0, 0, 0, 208, HokenDefined.R_MUKOU_MUSHI_REC)))
                                                                                                                {
                                                                                                                    ADD_LOGIC_TO_HOKEN_STRUCT(iShoChi2, 16461);
                                                                                                                }

                                                                                                                // The same test for logic 2044 also adds 16461, so a
                                                                                                                // record that meets both tests gets the add call
                                                                                                                // twice.
                                                                                                                if (HOKEN_EXIST(SBL_SEARCH_1_BY_LC(iShoChi2, pair2.LogicNum, 8, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC))
                                                                                                                     && HOKEN_EXIST(SBL_SEARCH_1_BY_LC(iShoChi2, pair2.LogicNum, 4, 0, 0, 0, 208, HokenDefined.R_MUKOU_MUSHI_REC)))
                                                                                                                {
                                                                                                                    ADD_LOGIC_TO_HOKEN_STRUCT(iShoChi2, 16461);
                                                                                                                }

                                                                                                                if (HOKEN_EXIST(SBL_SEARCH_1_BY_LC(iShoChi2, pair4.LogicNum, 8, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC))
                                                                                                                     && HOKEN_NOT_EXIST(SBL_SEARCH_1_BY_LC(iShoChi2, pair3.LogicNum, 5, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC)))
                                                                                                                {
                                                                                                                    ADD_LOGIC_TO_HOKEN_STRUCT(iShoChi2, 16462);
                                                                                                                }
                                                                                                            }
                                                                                                        }
                                                                                                    }
                                                                                                }
                                                                                            }
                                                                                        }
                                                                                    }
                                                                                }
                                                                            }
                                                                        }
                                                                    }
                                                                }
                                                            }
                                                        }
                                                    }
                                                }
                                            }
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
            }
        }

        //介護老人保健施設療養費
        private bool IsKaigoRoukenHeisetsu()
        {
            // Creates a fresh CPerson and walks its ho_ct insurance entries, fetching each entry's
            // ten logic numbers into Name10. It returns true at the first value of 10075 and gives
            // false when ho_ct is 0 or no entry matches.
            CPerson person = new CPerson();
            Array Name10 = new UInt32[10];
            for (int i = 0; i < person.ho_ct; i++)
            {
                HokenDefined.HC07.FI_GET_NUM_PERSON_HONAME_HOLOGIC(PHALGO_STRUCT(), i, ref Name10);
                for (int j = 0; j < 10; j++)
                {
                    if ((uint)Name10.GetValue(j) == 10075)
                    {
                        return true;
                    }
                }
            }
            return false;
        }

        //介護老人保健施設その他
        private bool IsKaigoRoukenSonota()
        {
            // Same scan as IsKaigoRoukenHeisetsu, but looking for 10076.
            CPerson person = new CPerson();
            Array Name10 = new UInt32[10];
            for (int i = 0; i < person.ho_ct; i++)
            {
                HokenDefined.HC07.FI_GET_NUM_PERSON_HONAME_HOLOGIC(PHALGO_STRUCT(), i, ref Name10);
                for (int j = 0; j < 10; j++)
                {
                    if ((uint)Name10.GetValue(j) == 10076)
                    {
                        return true;
                    }
                }
            }
            return false;
        }
    }
}
