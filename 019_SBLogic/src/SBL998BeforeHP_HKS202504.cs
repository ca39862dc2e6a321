/*
 * Adds a COM-visible calculation step that runs before scoring in the SBPHASE_BEFORE10 phase from
 * STARTDATE_202504, and rewrites the shared hoken record array. CalcHP_Core is the entry point.
 * After a guard on the current record, it runs a fixed sequence of passes. Each pass scans every
 * record up to MI_SBL_GET_RANGE and then tags records with logic numbers, inserts dated comment
 * records, or replaces a record's id3/ncode through ReplaceItem2. The passes share the hoken
 * array, the base-class state rec and logic, and the static tables YJList, AppendYJList and
 * IryoJohoConv, so each pass works on the array as the earlier passes left it.
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using SBLBase;
using SailBoatLib;

namespace SBLogic
{
    // COM に公開するクラス
    [ClassInterface(ClassInterfaceType.None)]
    [AutomationProxy(false)]
    public class SBL998BeforeHP_HKS202504 : SBLBaseHP_HKS202406, ISBLogicHP
    {
        #region この処理に関する情報

        /// <summary>
        /// Logic specification that GetLogicsHP hands to the base ParseMyLogic; the single string
        /// entry is parsed there.
        /// </summary>
        private string[] MyLogic = { "0-998" };
        /// <summary>
        /// Empty, so ReadPast reports no past year-month data for this step.
        /// </summary>
        private string[] MyReadPast = { };      //処理で参照する過去年月情報
        /// <summary>
        /// Returned by SBPhase to place this step in the BEFORE10 phase.
        /// </summary>
        private short MySBPhase = HokenDefined.SBPHASE_BEFORE10;

        #endregion

        /// <summary>
        /// IryoJohoConv is static, so the entries appended here go into one table that every
        /// instance reads.
        /// </summary>
        public SBL998BeforeHP_HKS202504()
        {
            InitIryoJohoConv();
        }

        /// <summary>
        /// Each entry holds two id3/ncode pairs. ReplaceIryoJoho passes a record's id3 and ncode to
        /// IryoJohoConv.Match and, on a hit, gets back the id3 and ncode to write into the record.
        /// </summary>
        private void InitIryoJohoConv()
        {
            IryoJohoConv.Add(new SBLBaseHP_HKS202406.Id3NcodeConvElem(1, 2021, 1, 2022));
            IryoJohoConv.Add(new SBLBaseHP_HKS202406.Id3NcodeConvElem(2, 1054, 2, 1078));
            IryoJohoConv.Add(new SBLBaseHP_HKS202406.Id3NcodeConvElem(2, 1055, 2, 1079));
            IryoJohoConv.Add(new SBLBaseHP_HKS202406.Id3NcodeConvElem(4, 20367, 4, 20368));
            IryoJohoConv.Add(new SBLBaseHP_HKS202406.Id3NcodeConvElem(4, 20369, 4, 20374));
        }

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
            // Only base initialisation; the conversion table is filled in the constructor, not
            // here.
            base.Init(oVT);
        }
        public override long STARTDATE()
        {
            return STARTDATE_202504;    //この処理の適用開始日を指定
        }

        public override long ENDDATE()
        {
            // Has no end date of its own and reports whatever the base class returns.
            return base.ENDDATE();
        }

        public override short SBPhase()
        {
            return MySBPhase;
        }

        public override void CalcHP(int AlgoHandle, int AlgoRec, int Algologic, int Algo_Hoken_if_buf)
        {
            // Forwards unchanged to the base implementation.
            base.CalcHP(AlgoHandle, AlgoRec, Algologic, Algo_Hoken_if_buf);
        }

        /// <summary>
        /// 追記するYJコードリストを作成する
        /// </summary>
        private void InitAppendYJList()
        {
            // Makes the fill happen once per process: after the first call the static dictionary
            // is non-empty, so later calls return at once.
            if (AppendYJList.Count > 0)
            {
                return;
            }

            AppendYJList["6250404"] = 16716;
        }

        protected override void CalcHP_Core()
        {
            #region 前処理

            // In Hoken7Mode the passes are skipped only when the current record rec is flagged
            // id_hogai 1. Otherwise they run only when rec is the record LOCATE_LC finds for this
            // logic over R_ALL, so the whole-array passes below are not rerun for every other
            // record.
            if (HokenDefined.Hoken7Mode)
            {
                if (hoken[rec].id_hogai == 1)
                {
                    return;
                }
            }
            else
            {
                if (LOCATE_LC(HokenDefined.R_ALL, logic) != rec)
                {         //カレントレコード以外は算定前処理不要
                    return;
                }
            }

            // The tagging and comment passes run before the replacement passes. The replacements
            // therefore see records that were inserted or marked delete_sareta here.
            KaigoRouken();

            // append YJList
            InitAppendYJList();

            KaishibiToAndFromSentakuComment();

            Corona628728();
            #endregion

            #region 処理
            // Each pass below scans all records. The three ReplaceIryoDX passes touch only their
            // own id3 (1, 4 and 35), so their order among themselves does not change which records
            // qualify.
            BaseupKasan();
            ReplaceIryoJoho();
            ReplaceIryoDX();
            ReplaceIryoDXIgakukanri();
            ReplaceIryoDXZaitaku();
            ProcessSenteiRyoyou_AddComment(true);
            #endregion
        }

        private void KaigoRouken()
        {
            // Runs only when some insurer of the person carries hologic 10075 or 10076. For
            // records of the listed id_1 kinds, or whose parent record has id_3 71, it decides
            // whether to tag the record with logic 14959.
            if (IsKaigoRoukenHeisetsu() || IsKaigoRoukenSonota())
            {
                // Starts on in the 10075 case and can be switched on later in the loop by the
                // check after the marking rules. Once on, it stays on for every later record.
                bool teienbuPrint = IsKaigoRoukenHeisetsu();

                for (int index = 0; index < HokenDefined.SBLF.MI_SBL_GET_RANGE(PHALGO_STRUCT()); ++index)
                {
                    bool deleteReseComment = false;
                    // Parent record of index; only its id_3 is tested, for the value 71 in the
                    // condition below.
                    int oyaRec = OYA_REC(index);

                    if ((hoken[index].id_1 == HokenDefined.SHOSHIN
                        || hoken[index].id_1 == HokenDefined.SAISHIN
                        || hoken[index].id_1 == HokenDefined.SHIDOU
                        || hoken[index].id_1 == 9
                        || hoken[index].id_1 >= HokenDefined.NAIHUKU && hoken[index].id_1 <= 13
                        || hoken[index].id_1 == HokenDefined.CHUSHA
                        || hoken[oyaRec].id_3 == 71))
                    {
                        // With teienbuPrint on, the 16202 test is bypassed. Either way, the record
                        // is marked only when logic 16203 is also absent.
                        if (teienbuPrint
                            || HOKEN_NOT_EXIST(SBL_SEARCH_1_BY_LC(index,
                                16202u, 8,
                                0, 0, 0, 0, 0, 0, 0, 0, 0)))
                        {
                            if (HOKEN_NOT_EXIST(SBL_SEARCH_1_BY_LC(index,
                                16203u, 8, 0,
                                0, 0, 0, 0, 0, 0, 0, 0)))
                            {
                                deleteReseComment = true;
                            }
                        }

                        // CHUSHA records are also marked when logic 5449 is absent, whatever the
                        // 16202/16203 result was.
                        if (hoken[index].id_1 == HokenDefined.CHUSHA
                            && HOKEN_NOT_EXIST(SBL_SEARCH_1_BY_LC(index,
                            5449u, 6, 0, 0, 0, 0, 0, 0, 0, 0, 0)))
                        {
                            deleteReseComment = true;
                        }

                        // For id_1 from NAIHUKU through 13 the YJList prefix test decides last: a
                        // kukcode starting with any prefix clears the mark set above. For example,
                        // a kukcode beginning 4219 matches prefix 421, so the record is left
                        // untagged.
                        if (hoken[index].id_1 >= HokenDefined.NAIHUKU && hoken[index].id_1 <= 13)
                        {
                            var kukcode = HokenDefined.HC07.GetKuKcode(hoken[index].SHOCHI_ID3(), hoken[index].SHOCHI_NCODE(),
                                hoken[index].SHOCHI_SEQ());

                            foreach (var yjcode in YJList)
                            {
                                if (kukcode.StartsWith(yjcode))
                                {
                                    deleteReseComment = false;
                                    break;
                                }
                            }
                        }
                    }

                    // Evaluated after this record's decision, so a match here changes the outcome
                    // only for records with a higher index.
                    if ((teienbuPrint && HOKEN_EXIST(SBL_SEARCH_1_BY_LC(index,
                            16204u, 8,
                            0, 0, 0, 0, 0, 0, 0, 0, 0)))
                        || HOKEN_EXIST(SBL_SEARCH_1_BY_LC(index,
                            16205u, 8,
                            0, 0, 0, 0, 0, 0, 0, 0, 0)))
                    {
                        teienbuPrint = true;
                    }

                    // Logic 14959 is added only to records still marked after every rule above.
                    if (deleteReseComment)
                    {
                        ADD_LOGIC_TO_HOKEN_STRUCT(index, 14959);
                    }
                }
            }
        }

        private void KaishibiToAndFromSentakuComment()
        {
            // First part, only when the global setting equals 1. Each record with id3 194 and
            // ncode 0 that is not id_hogai 1 and that HasKaishibiSentakuComment reports on is
            // replaced under logic 992 through ReplaceKaishibiToSentakuComment. This happens only
            // when SearchSentakuCommentInShohou finds nothing, and the record is then excluded
            // from calculation.
            var kaishibiToSenteiComment = HokenDefined.GS.SBL_REPLACE_KAISHIBI_TO_SENTAKUCOMMENT == 1;

            if (kaishibiToSenteiComment)
            {
                for (int i = 0; i < HokenDefined.SBLF.MI_SBL_GET_RANGE(PHALGO_STRUCT()); ++i)
                {
                    int index_sc, index_ku;
                    if (hoken[i].id_hogai != 1
                        && SHOCHI_ID3(i) == 194
                        && SHOCHI_NCODE(i) == 0
                        && HasKaishibiSentakuComment(i, out index_sc, out index_ku))
                    {
                        if (HOKEN_NOT_EXIST(SearchSentakuCommentInShohou(i, index_sc, index_ku)))
                        {
                            ReplaceKaishibiToSentakuComment(i, 992u, index_sc, index_ku);
                            hoken[i].status.delete_sareta = 1; // 算定対象外
                        }
                    }
                }
            }

            // Second part, only outside Hoken7Mode. A record tagged 19151 that has no 194/0 code
            // record gets a new dated record built from the id, nc and date held in its comment
            // text.
            if (!HokenDefined.Hoken7Mode)
            {
                for (int i = 0; i < HokenDefined.SBLF.MI_SBL_GET_RANGE(PHALGO_STRUCT()); ++i)
                {
                    if (HOKEN_EXIST(SBL_SEARCH_1_BY_LC(i, 19151u,
                        8, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0)))
                    {
                        if (HOKEN_NOT_EXIST(SBL_SEARCH_1_BY_CODE(i, 194, 0, 0,
                            6, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0)))
                        {
                            // The text must contain "id=" and "nc=", each followed by an integer
                            // and a comma. For "id=12,nc=34," the substrings start at index 3 and
                            // index 9 with length 2, giving ID 12 and NCODE 34. A missing marker
                            // or comma, or a non-integer, ends the work for this record.
                            string comment = hoken[i].id_6_c_str;

                            int id_pos = comment.IndexOf("id=");
                            if (id_pos != -1)
                            {
                                int id_pos2 = comment.IndexOf(",", id_pos);
                                if (id_pos2 != -1)
                                {
                                    int ID = 0;
                                    string SubStr = comment.Substring(id_pos + 3, id_pos2 - id_pos - 3);
                                    if (int.TryParse(SubStr, out ID))
                                    {
                                        // Searched from the start of the text, not from after the
                                        // id field.
                                        id_pos = comment.IndexOf("nc=");
                                        if (id_pos != -1)
                                        {
                                            id_pos2 = comment.IndexOf(",", id_pos);
                                            if (id_pos2 != -1)
                                            {
                                                int NCODE = 0;
                                                SubStr = comment.Substring(id_pos + 3, id_pos2 - id_pos - 3);

                                                if (int.TryParse(SubStr, out NCODE))
                                                {
                                                    // An exception raised before the insert, such as
                                                    // Substring getting a negative length when '>' is
                                                    // missing or DateTime rejecting a zero field, is
                                                    // swallowed. In that case no record is inserted for
                                                    // this row.
                                                    try
                                                    {
                                                        int index_sc, index_ku;
                                                        if (HasKaishibiSentakuCommentInShohou(i, out index_sc, out index_ku))
                                                        {
                                                            // The comment's id and nc must equal the two indexes
                                                            // HasKaishibiSentakuCommentInShohou returns;
                                                            // otherwise nothing is inserted.
                                                            if (index_sc == ID && index_ku == NCODE)
                                                            {
                                                                // Stays at the default DateTime value when the text
                                                                // splits into fewer than four '<' pieces.
                                                                DateTime startDate = new DateTime();

                                                                comment = hoken[i].id_6_c_str;

                                                                // Pieces 1 to 3 hold year, month and day, each read
                                                                // up to its '>'. For text x<Y>a<M>b<D>, sp1[1] is
                                                                // "Y>a" and its part before '>' is Y. A failed
                                                                // TryParse leaves 0, which makes the DateTime
                                                                // constructor throw into the catch below.
                                                                string[] sp1 = comment.Split('<');
                                                                if (sp1.GetLength(0) >= 4)
                                                                {
                                                                    string startYear = sp1[1].Substring(0, sp1[1].IndexOf(">"));
                                                                    string startMonth = sp1[2].Substring(0, sp1[2].IndexOf(">"));
                                                                    string startDay = sp1[3].Substring(0, sp1[3].IndexOf(">"));

                                                                    int year, month, day;
                                                                    int.TryParse(startYear, out year);
                                                                    int.TryParse(startMonth, out month);
                                                                    int.TryParse(startDay, out day);

                                                                    startDate = new DateTime(year, month, day);
                                                                }

                                                                // The new record goes right after record i under
                                                                // logic 992, with the parent record's id3 and ncode
                                                                // given to MI_SBL_INSERT_NOREDO. index is passed by
                                                                // ref, and the code then uses it to set up the
                                                                // inserted row.
                                                                int Orec = OYA_REC(i);
                                                                int index = i + 1;

                                                                HokenDefined.SBLF.MI_SBL_INSERT_NOREDO(PHALGO_STRUCT(), ref Orec, 992u,
                                                                    ref index, SHOCHI_ID3(Orec), SHOCHI_NCODE(Orec), 194, 0, 0);

                                                                hoken[index].status.make_de_tukurareta = 0; // 自動生成データでない
                                                                hoken[index].status.delete_sareta = 1; // 算定対象外

                                                                // The inserted row gets id_10_seikyu TANNI_JIKOKU
                                                                // and the parsed date through SetDate.
                                                                hoken[index].id_10_seikyu = (byte)HokenDefined.TANNI_JIKOKU;
                                                                HokenDefined.HC07.SetDate(PHALGO_STRUCT(), index, startDate.Year, startDate.Month, startDate.Day, 1);
                                                            }
                                                        }
                                                    }
                                                    catch
                                                    {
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

        private void Corona628728()
        {
            // A record whose GET_HOBETU is 628 gets logic 5981 directly. A 728 record instead
            // spreads 5981 to every record sharing its comeh_no, itself included, except records
            // with id3 120 and records already carrying 5981. The inner scan makes this quadratic
            // in the record count.
            for (int i = 0; i < HokenDefined.SBLF.MI_SBL_GET_RANGE(PHALGO_STRUCT()); ++i)
            {
                if (GET_HOBETU(i) == 628)
                {
                    ADD_LOGIC_TO_HOKEN_STRUCT(i, 5981);
                }
                else if (GET_HOBETU(i) == 728)
                {
                    var comehNo = hoken[i].comeh_no;
                    for (int h = 0; h < HokenDefined.SBLF.MI_SBL_GET_RANGE(PHALGO_STRUCT()); ++h)
                    {
                        if (hoken[h].comeh_no == comehNo
                            && SHOCHI_ID3(h) != 120
                            && HOKEN_NOT_EXIST(SBL_SEARCH_1_BY_LC(h, 
                                5981u, 8, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0)))
                        {
                            ADD_LOGIC_TO_HOKEN_STRUCT(h, 5981);
                        }
                    }
                }
            }
        }

        private void BaseupKasan()
        {
            // Only records carrying logic 16458 are examined.
            for (int i = 0; i < HokenDefined.SBLF.MI_SBL_GET_RANGE(PHALGO_STRUCT()); ++i)
            {
                if (HOKEN_EXIST(SBL_SEARCH_1_BY_LC(i,
                    16458u, 8, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0)))
                {
                    // Only the LogicNum of these pairs is read below.
                    LogicPair OLD_Kohaku = new LogicPair(2047u, 14943u);
                    LogicPair OLD_Kusukoku = new LogicPair(2044u, 14943u);
                    LogicPair KASAN_Kohaku = new LogicPair(2051u, 18543u);
                    LogicPair KASAN_Kusukoku = new LogicPair(2051u, 18544u);

                    // Logic 16461 is added when an OLD pair's logic is found both with the
                    // argument 8 and with 4 plus 208. The two OLD checks are independent, so a
                    // record matching both calls ADD_LOGIC_TO_HOKEN_STRUCT(i, 16461) twice.
                    if (HOKEN_EXIST(SBL_SEARCH_1_BY_LC(i, OLD_Kohaku.LogicNum, 8, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0))
                        && HOKEN_EXIST(SBL_SEARCH_1_BY_LC(i, OLD_Kohaku.LogicNum,
                            4, 0, 0, 0, 208, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0)))
                    {
                        ADD_LOGIC_TO_HOKEN_STRUCT(i, 16461);
                    }
                    if (HOKEN_EXIST(SBL_SEARCH_1_BY_LC(i, OLD_Kusukoku.LogicNum, 8, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0))
                        && HOKEN_EXIST(SBL_SEARCH_1_BY_LC(i, OLD_Kusukoku.LogicNum,
                            4, 0, 0, 0, 208, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0)))
                    {
                        ADD_LOGIC_TO_HOKEN_STRUCT(i, 16461);
                    }
                    // Logic 16462 requires the KASAN_Kusukoku logic present under 8 while the
                    // KASAN_Kohaku logic is absent under 5.
                    if (HOKEN_EXIST(SBL_SEARCH_1_BY_LC(i, KASAN_Kusukoku.LogicNum, 8, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0))
                        && HOKEN_NOT_EXIST(SBL_SEARCH_1_BY_LC(i, KASAN_Kohaku.LogicNum,
                            5, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0)))
                    {
                        ADD_LOGIC_TO_HOKEN_STRUCT(i, 16462);
                    }
                }
            }
        }

        /// <summary>
        /// Asks each of the person's ho_ct insurers for ten hologic values and returns true at the
        /// first 10075. Returns false when no insurer has it, including when ho_ct is 0.
        /// </summary>
        private bool IsKaigoRoukenHeisetsu()
        {
            CPerson person = new CPerson();
            Array arr = new uint[10];
            for (int i = 0; i < person.ho_ct; ++i)
            {
                HokenDefined.HC07.FI_GET_NUM_PERSON_HONAME_HOLOGIC(PHALGO_STRUCT(), i, ref arr);

                for (int loop = 0; loop < 10; ++loop)
                {
                    // GetValue returns object, so the cast unboxes and needs the array to still
                    // hold uint after the ref call.
                    if ((uint)arr.GetValue(loop) == 10075u)
                    {
                        return true;
                    }
                }
            }

            return false;
        }

        /// <summary>
        /// Same scan as IsKaigoRoukenHeisetsu, looking for 10076 instead.
        /// </summary>
        private bool IsKaigoRoukenSonota()
        {
            CPerson person = new CPerson();
            Array arr = new uint[10];
            for (int i = 0; i < person.ho_ct; ++i)
            {
                HokenDefined.HC07.FI_GET_NUM_PERSON_HONAME_HOLOGIC(PHALGO_STRUCT(), i, ref arr);

                for (int loop = 0; loop < 10; ++loop)
                {
                    if ((uint)arr.GetValue(loop) == 10076u)
                    {
                        return true;
                    }
                }
            }

            return false;
        }

        public void ReplaceIryoJoho()
        {
            // Runs only in Hoken7Mode. It skips entirely when CHECK_KEISAN_HANNI places the
            // calculation date in the range from 0 to STARTDATE_202412.
            if (!HokenDefined.Hoken7Mode)
            {
                return;
            }

            if (CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), 0, STARTDATE_202412))
            {
                return;
            }

            for (int i = 0; i < HokenDefined.SBLF.MI_SBL_GET_RANGE(PHALGO_STRUCT()); i++)
            {
                int id3 = 0;
                int ncode = 0;

                // A record is converted only when id_hogai is 0, its comeh_no is at or after the
                // value make_cvisit builds, and IryoJohoConv has an entry for its id3/ncode. It is
                // tagged 992 before ReplaceItem2 rewrites it under that logic.
                if (hoken[i].id_hogai == 0 && hoken[i].comeh_no >= make_cvisit(2024, 12, 1) &&
                    IryoJohoConv.Match(SHOCHI_ID3(i), SHOCHI_NCODE(i), out id3, out ncode))
                {
                    ADD_LOGIC_TO_HOKEN_STRUCT(i, 992);
                    // i is passed by ref, so the loop continues from whatever index ReplaceItem2
                    // leaves in it.
                    HokenDefined.HC07.ReplaceItem2(PHALGO_STRUCT(), ref i, 992,
                        RET_HO_FLAG(), id3, ncode, 0);
                }
            }
        }

        public void ReplaceIryoDX()
        {
            // Rewrites id3 1 records whose ncode is 2026 or 2036 to 2040. The target is the ncode
            // tied to the first logic found, checked in the order 6555, 6556, 6507, 6557, 6558,
            // 6559.
            for (int i = 0; i < HokenDefined.SBLF.MI_SBL_GET_RANGE(PHALGO_STRUCT()); i++)
            {
                if (hoken[i].id_hogai == 0)
                {
                    int toID3 = 1;
                    int toNcode = 0;

                    if (SHOCHI_ID3(i) == 1)
                    {
                        if (SHOCHI_NCODE(i) == 2026
                            || SHOCHI_NCODE(i) == 2036
                            || SHOCHI_NCODE(i) == 2037
                            || SHOCHI_NCODE(i) == 2038
                            || SHOCHI_NCODE(i) == 2039
                            || SHOCHI_NCODE(i) == 2040)
                        {
                            bool replace = false;

                            // The else-if chain sets the priority: with both 6556 and 6557
                            // present, the target is 2037.
                            if (HOKEN_EXIST(SBL_SEARCH_1_BY_LC(i,
                                6555u, 6,
                                0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0)))
                            {
                                toNcode = 2036;
                            }
                            else if (HOKEN_EXIST(SBL_SEARCH_1_BY_LC(i,
                                6556u, 6,
                                0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0)))
                            {
                                toNcode = 2037;
                            }
                            else if (HOKEN_EXIST(SBL_SEARCH_1_BY_LC(i,
                                6507u, 6,
                                0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0)))
                            {
                                toNcode = 2026;
                            }
                            else if (HOKEN_EXIST(SBL_SEARCH_1_BY_LC(i,
                                6557u, 6,
                                0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0)))
                            {
                                toNcode = 2038;
                            }
                            else if (HOKEN_EXIST(SBL_SEARCH_1_BY_LC(i,
                                6558u, 6,
                                0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0)))
                            {
                                toNcode = 2039;
                            }
                            else if (HOKEN_EXIST(SBL_SEARCH_1_BY_LC(i,
                                6559u, 6,
                                0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0)))
                            {
                                toNcode = 2040;
                            }

                            // If no logic is found, toNcode stays 0 and nothing happens; a record
                            // already at its target is also left alone. For example, a record at
                            // 2026 with 6555 present becomes 2036, while one already at 2036 is
                            // not touched.
                            if (toNcode > 0
                                && SHOCHI_NCODE(i) != toNcode)
                            {
                                replace = true;
                            }

                            if (replace)
                            {
                                // Tagged 992 first, then ReplaceItem2 writes id3 1 and toNcode
                                // under logic 992. i may be moved by the ref call, as in
                                // ReplaceIryoJoho.
                                ADD_LOGIC_TO_HOKEN_STRUCT(i, 992);
                                HokenDefined.HC07.ReplaceItem2(PHALGO_STRUCT(), ref i,
                                    992,
                                    RET_HO_FLAG(), toID3, toNcode, 0);
                            }
                        }
                    }
                }
            }
        }

        public void ReplaceIryoDXIgakukanri()
        {
            // Same scheme as ReplaceIryoDX, for id3 4. 6555 selects 20376, 6556 selects 20377,
            // 6507 selects 20371, 6557 selects 20378, 6558 selects 20379 and 6559 selects 20380;
            // the first match wins.
            for (int i = 0; i < HokenDefined.SBLF.MI_SBL_GET_RANGE(PHALGO_STRUCT()); i++)
            {
                if (hoken[i].id_hogai == 0)
                {
                    int toID3 = 4;
                    int toNcode = 0;

                    if (SHOCHI_ID3(i) == 4)
                    {
                        if (SHOCHI_NCODE(i) == 20371
                            || SHOCHI_NCODE(i) == 20376
                            || SHOCHI_NCODE(i) == 20377
                            || SHOCHI_NCODE(i) == 20378
                            || SHOCHI_NCODE(i) == 20379
                            || SHOCHI_NCODE(i) == 20380)
                        {
                            bool replace = false;

                            if (HOKEN_EXIST(SBL_SEARCH_1_BY_LC(i,
                                6555u, 6,
                                0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0)))
                            {
                                toNcode = 20376;
                            }
                            else if (HOKEN_EXIST(SBL_SEARCH_1_BY_LC(i,
                                6556u, 6,
                                0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0)))
                            {
                                toNcode = 20377;
                            }
                            else if (HOKEN_EXIST(SBL_SEARCH_1_BY_LC(i,
                                6507u, 6,
                                0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0)))
                            {
                                toNcode = 20371;
                            }
                            else if (HOKEN_EXIST(SBL_SEARCH_1_BY_LC(i,
                                6557u, 6,
                                0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0)))
                            {
                                toNcode = 20378;
                            }
                            else if (HOKEN_EXIST(SBL_SEARCH_1_BY_LC(i,
                                6558u, 6,
                                0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0)))
                            {
                                toNcode = 20379;
                            }
                            else if (HOKEN_EXIST(SBL_SEARCH_1_BY_LC(i,
                                6559u, 6,
                                0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0)))
                            {
                                toNcode = 20380;
                            }

                            // Replaces only when a logic was found and the target differs from the
                            // current ncode.
                            if (toNcode > 0
                                && SHOCHI_NCODE(i) != toNcode)
                            {
                                replace = true;
                            }

                            if (replace)
                            {
                                ADD_LOGIC_TO_HOKEN_STRUCT(i, 992);
                                HokenDefined.HC07.ReplaceItem2(PHALGO_STRUCT(), ref i,
                                    992,
                                    RET_HO_FLAG(), toID3, toNcode, 0);
                            }
                        }
                    }
                }
            }
        }

        public void ReplaceIryoDXZaitaku()
        {
            // Two id3 35 groups with a coarser choice. Any of 6555, 6556 or 6507 selects the first
            // ncode of the pair; otherwise any of 6557, 6558 or 6559 selects the second.
            for (int i = 0; i < HokenDefined.SBLF.MI_SBL_GET_RANGE(PHALGO_STRUCT()); i++)
            {
                if (hoken[i].id_hogai == 0)
                {
                    int toID3 = 35;
                    int toNcode = 0;

                    if (SHOCHI_ID3(i) == 35)
                    {
                        if (SHOCHI_NCODE(i) == 1359
                            || SHOCHI_NCODE(i) == 1401)
                        {
                            bool replace = false;

                            // Each search is given a whole group at once, with a trailing 0u in
                            // the array. The first group is tried before the second, so a record
                            // with both 6507 and 6559 gets 1359.
                            if (HOKEN_EXIST(SBL_SEARCH_1_BY_LC_ARRAY(i,
                                new uint[]
                                {
                                    6555u,
                                    6556u,
                                    6507u,
                                    0u
                                }, 6,
                                0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0)))
                            {
                                toNcode = 1359;
                            }
                            else if (HOKEN_EXIST(SBL_SEARCH_1_BY_LC_ARRAY(i,
                                new uint[]
                                {
                                    6557u,
                                    6558u,
                                    6559u,
                                    0u
                                }, 6,
                                0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0)))
                            {
                                toNcode = 1401;
                            }

                            if (toNcode > 0
                                && SHOCHI_NCODE(i) != toNcode)
                            {
                                replace = true;
                            }

                            if (replace)
                            {
                                ADD_LOGIC_TO_HOKEN_STRUCT(i, 992);
                                HokenDefined.HC07.ReplaceItem2(PHALGO_STRUCT(), ref i,
                                    992,
                                    RET_HO_FLAG(), toID3, toNcode, 0);
                            }
                        }
                    }

                    // Re-reads id3 and ncode for the current i after any replacement above. 1359
                    // and 1401 are not in this block's list, so a record changed by the first
                    // block is not changed again here.
                    if (SHOCHI_ID3(i) == 35)
                    {
                        // Here the first group selects 1368 and the second selects 1402.
                        if (SHOCHI_NCODE(i) == 1368
                            || SHOCHI_NCODE(i) == 1402)
                        {
                            bool replace = false;

                            if (HOKEN_EXIST(SBL_SEARCH_1_BY_LC_ARRAY(i,
                                new uint[]
                                {
                                    6555u,
                                    6556u,
                                    6507u,
                                    0u
                                }, 6,
                                0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0)))
                            {
                                toNcode = 1368;
                            }
                            else if (HOKEN_EXIST(SBL_SEARCH_1_BY_LC_ARRAY(i,
                                new uint[]
                                {
                                    6557u,
                                    6558u,
                                    6559u,
                                    0u
                                }, 6,
                                0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0)))
                            {
                                toNcode = 1402;
                            }

                            if (toNcode > 0
                                && SHOCHI_NCODE(i) != toNcode)
                            {
                                replace = true;
                            }

                            if (replace)
                            {
                                ADD_LOGIC_TO_HOKEN_STRUCT(i, 992);
                                HokenDefined.HC07.ReplaceItem2(PHALGO_STRUCT(), ref i,
                                    992,
                                    RET_HO_FLAG(), toID3, toNcode, 0);
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Code prefixes tested with StartsWith in KaigoRouken. Entries of length 3, 4 or 7 each
        /// match any kukcode that begins with them; for example, "6250" matches every code starting
        /// 6250.
        /// </summary>
        private static string[] YJList = new[] { "421", "422", "423", "424", "429", "3999412", "3999413", "3999427", "3999425", "6399407", "6399402", "6399408", "6399406", "6399422", "6399416", "6399420", "6399419", "6250" };

        /// <summary>
        /// Filled by InitAppendYJList. Because it is static, the one-time fill holds for all
        /// instances in the process.
        /// </summary>
        private static Dictionary<string, int> AppendYJList = new Dictionary<string, int>();

        /// <summary>
        /// Static conversion table, filled by the constructor and read by ReplaceIryoJoho through
        /// Match.
        /// </summary>
        private static Id3NcodeConvTable IryoJohoConv = new Id3NcodeConvTable();
    }
}
