/*
 * Adds comment records after entries of the hoken record structure during a calculation pass.
 * CalcHP_Core walks every record, collects candidate comment definitions from a COM pool (by the
 * record's id3/ncode and then by each of its logic codes), and evaluates each candidate with
 * CSBCMC. CheckComment then decides whether the comment already exists, should be inserted at
 * once, should be offered as a choice, or only flagged. Offered choices go through
 * FormSelectKoumoku, and AddComment either revives a matching deleted record or inserts a new
 * child record. InitOlemas must run before CalcHP, since CalcHP_Core does nothing while dbmain or
 * masverSBC is null.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Reflection;
using System.Runtime.InteropServices;

using SBLBase;
using SBLBase.Extension;
using DrslgonLib;
using SailBoatLib;

namespace SBAddCmt {
    /// <summary>
    /// COM-exposed calculation plugin. The constructor loads its drs.ini settings first, and the
    /// ResDicCS it creates is shared with its SBReadCmt, every ResDicWrapper and the selection
    /// dialog.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None)]
    [ComDefaultInterface(typeof(ISBAddCmt))]
    [Guid("67F153D7-931D-41e3-B204-E9EC8F41AC00")]
    [ComVisible(true)]
    public class SBAddCmt : SBLBaseHP, ISBAddCmt {
        private DrsLogon drslogon;
        /// <summary>
        /// Late-bound wrapper around the object given to InitOlemas; it creates masverSBC and is
        /// passed to SentakuCommentTbl.Init for every record.
        /// </summary>
        private LateBindComObj dbmain;
        /// <summary>
        /// Created through dbmain; CalcHP_Core asks it for one comment pool per comeh_no.
        /// </summary>
        private LateBindComObj masverSBC;

        private ResDicCS rdCS;
        private SBReadCmt sbReadCmt;

        // 画面位置
        private Point location;

        /// <summary>
        /// Parsed by ParseMyLogic each time GetLogicsHP is called.
        /// </summary>
        private string[] MyLogic = new string[] { "0-0" };
        private string[] MyReadPast = new string[] { };
        /// <summary>
        /// Returned unchanged by SBPhase.
        /// </summary>
        private short MySBPhase = HokenDefined.SBPHASE_DEFAULT;

        /// <summary>
        /// InitDrsIni runs first so that SBC_SHOWTIMING is already set before any calculation.
        /// Assigning RdCS makes sbReadCmt use the same dictionary instance as this class.
        /// </summary>
        public SBAddCmt() {
            InitDrsIni();

            drslogon = new DrsLogonClass();

            rdCS = new ResDicCS();
            sbReadCmt = new SBReadCmt();
            sbReadCmt.RdCS = rdCS;
        }

        #region override

        public override uint[] GetLogicsHP() { return ParseMyLogic(MyLogic); }
        public override string[] ReadPast() { return MyReadPast; }

        public override void Init(object[] oVT) { base.Init(oVT); }

        /// <summary>
        /// If either COM creation throws, the exception is dropped and the fields that were not
        /// reached stay null; sbReadCmt is initialized in every case.
        /// </summary>
        public void InitOlemas(object pOlemas) {
            // 例外(COMException: 0x80072EE7)でる場合あり
            try {
                dbmain = new LateBindComObj(pOlemas);
                // masverSBC is assigned only after dbmain. A failure here leaves dbmain set and
                // masverSBC null, which still stops CalcHP_Core at its first check.
                masverSBC = new LateBindComObj(dbmain.InvokeMethod("CreateObject", "DrsOleMasVerSBComment"));
            } catch (Exception ex) {
                string com_msg = ex.Message;
            }

            sbReadCmt.InitOlemas(pOlemas);
        }

        /// <summary>
        /// Exposed as object for COM. The setter casts, so assigning anything that is not an
        /// SBReadCmt throws InvalidCastException.
        /// </summary>
        public object SBReadCmt {
            get { return sbReadCmt; }
            set { sbReadCmt = (SBReadCmt)value; }
        }

        public override long ENDDATE() { return base.ENDDATE(); }
        public override short SBPhase() { return MySBPhase; }

        public override void CalcHP(int AlgoHandle, int AlgoRec, int Algologic, int Algo_Hoken_if_buf) {
            base.CalcHP(AlgoHandle, AlgoRec, Algologic, Algo_Hoken_if_buf);
        }

        #endregion override

        /// <summary>
        /// Stopwatch based on Environment.TickCount that adds up time across Start/End pairs. The
        /// constructor starts it immediately. Example: Start at 1000 and End at 1250 gives ms =
        /// 250; a later Start at 2000 and End at 2100 gives ms = 350.
        /// </summary>
        protected class DbgInfo {
            public DbgInfo(string str) {
                this.str = str;
                this.ms = 0;
                Start();
            }

            public void Start() { this.start = Environment.TickCount; }
            public void End() {
                this.end = Environment.TickCount;
                this.ms += this.end - this.start;
            }

            public string str;
            public int ms;

            private int start;
            private int end;
        }

        /// <summary>
        /// Guards run in order: COM objects present, Hoken7Mode on, hoken mode (only when
        /// SBC_SHOWTIMING is 0), calculation date inside the range. Only then are records
        /// processed.
        /// </summary>
        protected override void CalcHP_Core() {
            if (dbmain == null || masverSBC == null)
                return;
            if (!HokenDefined.Hoken7Mode)
                return;

            // With the default drs.ini value 0, a hoken mode of 0 ends the pass. Any other
            // SBC_SHOWTIMING value skips this check entirely.
            if (SBC_SHOWTIMING == 0) {
                byte bHokenMode = (byte)GET_NUM_hoken_mode(0);

                if (bHokenMode == 0)
                    return;
            }

            // Points the algorithm record at the last record index (range minus one) before the
            // loop.
            SET_ALGO_REC(HokenDefined.SBLF.MI_SBL_GET_RANGE(PHALGO_STRUCT()) - 1);

            // レセプト計算日チェック
            if (!CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), 20221001, HokenDefined.KEISAN_END_DATE))
                return;

            // Its sign filters candidates below. Negative drops comments with becl 0, positive
            // drops those with becl 1, and zero keeps both.
            int currentPhase = HokenDefined.HC07.CurrentPhase;

            ResDicWrapper rd;

            // レセ電子化対応状表示
            rd = new ResDicWrapper(rdCS, 0, 0, null);
            // Reads the no-show entry using id3 0 and ncode 0. Its result is combined with status
            // field 25 to skip records.
            bool bExist = rd.ReadNoShowRec();

            // all is stopped only after the loop. read and check keep running totals over every
            // ResDicWrapper read and every CheckComment call.
            List<DbgInfo> dbg = new List<DbgInfo>();
            DbgInfo all = new DbgInfo("All");
            DbgInfo read = new DbgInfo("ReadResDic");
            DbgInfo check = new DbgInfo("CheckComment");

            dbg.Add(all);
            dbg.Add(read);
            dbg.Add(check);

            // Collects one element per evaluated candidate; it is written only by the hoken.txt
            // debug dump.
            HokenTxt txt = new HokenTxt();

            // The range is read again on every iteration, not cached, while records are inserted
            // inside the loop.
            for (int roopLoc = 0; roopLoc < HokenDefined.SBLF.MI_SBL_GET_RANGE(PHALGO_STRUCT()); roopLoc++) {
                DbgInfo dt = new DbgInfo("rec=" + roopLoc);

                // LOCと、表示管理の不一致：削除できないらしいので
                if (hoken[roopLoc].id_hogai == 1)
                    continue;

                // 現存のコメントを参照するためのオブジェクト
                SentakuCommentTbl.Init(dbmain, (int)hoken[roopLoc].comeh_no);

                // One pool per comeh_no. A null wrapped object means there are no definitions, and
                // the record is skipped.
                LateBindComObj pool = new LateBindComObj(masverSBC.InvokeMethod("GetPool", hoken[roopLoc].comeh_no));
                if (pool.objCom == null)
                    continue;

                // delete_sareta は 詳細から登録したときだけフラグ立つので
                // 毎回処理を走らせても問題ない
                if (HokenDefined.HC07.FI_GET_NUM_HOKEN_STATUS(PHALGO_STRUCT(), roopLoc, 25u) == 0 && bExist)
                    continue;

                // Records carrying logic 0x4008 (searched with the R_MUKOU_MUSHI_REC filter) get
                // no comments.
                if (HOKEN_EXIST(SBL_SEARCH_1_BY_LC(roopLoc, 0x4008u, 8, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0)))
                    continue;

                // dic is sorted by kid, so candidates are evaluated and shown in ascending kid
                // order. setProcessedKid stops a kid collected by one Select from being extended
                // by a later Select.
                SortedDictionary<int, SBCMTKID> dic = new SortedDictionary<int, SBCMTKID>();
                HashSet<int> setProcessedKid = new HashSet<int>();

                int oid3 = SHOCHI_ID3(roopLoc);
                int oncode = SHOCHI_NCODE(roopLoc);
                int oseq = SHOCHI_SEQ(roopLoc);

                // The first Select filters by the record's own id3/ncode; the loop below repeats
                // Select once per logic code of the record.
                pool.InvokeMethod("SetCId3Ncode", SHOCHI_ID3(roopLoc), SHOCHI_NCODE(roopLoc));
                ushort[] idxs = (ushort[])pool.InvokeMethod("Select");
                // Kids seen in a batch are marked as processed only after the whole batch. Several
                // rows of one kid inside a batch all add their Sid3/Sncode. Example: batch 1
                // returns kid 5 with (10,100) and (10,200), so sidlist holds both; kid 5 in batch
                // 2 is ignored.
                Action<ushort[]> act = (idxArray) => {
                    HashSet<int> setKidAll = new HashSet<int>();
                    for (int i = 0; i < idxArray.Length; i++) {
                        ushort idx = (ushort)idxArray.GetValue(i);
                        LateBindComObj comm = new LateBindComObj(pool.InvokeMethod("Get", idx));

                        int kid = (int)comm.GetProperty("kid");
                        short id3 = (short)comm.GetProperty("Sid3");
                        int ncode = (int)comm.GetProperty("Sncode");

                        setKidAll.Add(kid);
                        if (setProcessedKid.Contains(kid))
                            continue;

                        // Expression, logic, Lid, Bp and Becl come from the first row seen for a
                        // kid; later rows only add to sidlist.
                        SBCMTKID val = null;
                        if (!dic.ContainsKey(kid)) {
                            val = new SBCMTKID();
                            val.KID = kid;
                            val.ExpStr = (string)comm.GetProperty("CombinedExpStr");
                            val.ExpStr = val.ReplaceNewLine(val.ExpStr);

                            val.LID = (int)comm.GetProperty("Lid");
                            val.LgcStr = (string)comm.GetProperty("CombinedLogicStr");
                            val.LgcStr = val.ReplaceNewLine(val.LgcStr);
                            val.bp = (short)comm.GetProperty("Bp");
                            val.becl = (short)comm.GetProperty("Becl");
                            dic.Add(kid, val);
                        } else {
                            val = dic[kid];
                        }

                        // The sequence is always 0 here.
                        val.sidlist.Add(new DRSID3NCODESEQ(id3, ncode, 0));
                    }
                    setProcessedKid.UnionWith(setKidAll);
                };
                act(idxs);

                // Each logic code on the record gives one more SetCLogic/Select pass, merged into
                // dic through act.
                int logiccot = HokenDefined.HC07.MI_GetLogicCt(PHALGO_STRUCT(), roopLoc);
                int[] lcList = new int[logiccot];
                for (int cot = 0; cot < logiccot; cot++) {
                    int lc = HokenDefined.HC07.MI_GetLogicByLoc(PHALGO_STRUCT(), roopLoc, cot);
                    lcList[cot] = lc;
                    pool.InvokeMethod("SetCLogic", lc);
                    idxs = (ushort[])pool.InvokeMethod("Select");
                    act(idxs);
                }

                if (dic.Count != 0) {
                    List<CMCProp> select = new List<CMCProp>();

                    // 追加位置
                    int insLoc = roopLoc + 1;

                    // 自動点数区分特表等パターンチェック
                    uint dispComment = HokenDefined.HC07.FI_GET_NUM_HOKEN_STATUS(PHALGO_STRUCT(), roopLoc, 25u);

                    // ロジックが無い入力したままだったら選択肢だす
                    List<int> insertedLocs = new List<int>();
                    // Set when CheckComment returns 3. It is used only when no dialog is shown for
                    // this record.
                    bool userSelect = false;

                    foreach (KeyValuePair<int, SBCMTKID> kvp in dic) {
                        if (currentPhase < 0 && kvp.Value.becl == 0)
                            continue;
                        if (currentPhase > 0 && kvp.Value.becl == 1)
                            continue;

                        // Built for every candidate that passes the phase filter and is added to
                        // txt whether or not it is accepted.
                        HokenTxtElem el = new HokenTxtElem(roopLoc,
                                                           SHOCHI_ID3(roopLoc),
                                                           SHOCHI_NCODE(roopLoc),
                                                           kvp.Value.sidlist.ToArray(),
                                                           kvp.Value.ExpStr,
                                                           kvp.Value.LgcStr,
                                                           kvp.Value.KID,
                                                           kvp.Value.bp);

                        // One setProperty call per sidlist entry. Each call uses the record's own
                        // id3/ncode as origin and fresh StringBuilders holding the same logic and
                        // expression text.
                        CSBCMC cmc = new CSBCMC();
                        cmc.clearProperty();
                        for (int i = 0; i < kvp.Value.sidlist.Count; i++) {
                            cmc.setProperty((byte)SHOCHI_ID3(roopLoc),
                                            SHOCHI_NCODE(roopLoc),
                                            SentakuCommentTbl.GetDencdFromNcode(kvp.Value.sidlist[i].ID3, kvp.Value.sidlist[i].NCODE),
                                            kvp.Value.sidlist[i].ID3,
                                            kvp.Value.sidlist[i].NCODE, kvp.Value.KID, new System.Text.StringBuilder(kvp.Value.LgcStr), new System.Text.StringBuilder(kvp.Value.ExpStr));
                        }

                        string expAdditional;
                        // A false result records the candidate for the debug dump only. No dialog
                        // entry or insert follows.
                        if (!cmc.CheckCmtLogic((int)hoken[roopLoc].person_no, (int)hoken[roopLoc].comeh_no, this, roopLoc, out expAdditional)) {
                            txt.Add(el);
                            continue;
                        }

                        el.CheckCmtLogic = true;
                        el.disp_comment = dispComment;

                        bool forceSelect = false;

                        // 選択肢の場合は、事前に選択肢の字句処理を行い、コメントがなければ追加しないと
                        // 999--0 に対して操作したときに全部消えてしまったように見えてしまう
                        if (dispComment == 0 && kvp.Value.bp == 1) {
                            // Only when status 25 is 0 and bp is 1. A failed read drops the
                            // candidate unless one of its values asks for a forced user selection.
                            ResDicWrapper rd1 = new ResDicWrapper(rdCS, (byte)SHOCHI_ID3(roopLoc), SHOCHI_NCODE(roopLoc), cmc);
                            read.Start();
                            if (!rd1.ReadResDic()) {
                                forceSelect = true;
                            } else {
                                el.ReadResDic = true;
                            }
                            read.End();

                            // Any ForceUserSelect value clears forceSelect, whatever the read
                            // returned.
                            foreach (CmtValue cv in cmc.Val) {
                                if (cv.RetType == eRetType.ForceUserSelect) {
                                    forceSelect = false;
                                    el.ForceUserSelect = true;
                                }
                            }
                        }

                        if (forceSelect) {
                            continue;
                        }

                        // The dencd comes from the last sid/ncode pair of the kid, while the full
                        // SidList/SncodeList goes to the dialog.
                        CMCProp prop = new CMCProp((byte)SHOCHI_ID3(roopLoc),
                                                   SHOCHI_NCODE(roopLoc),
                                                   SentakuCommentTbl.GetDencdFromNcode((int)kvp.Value.LastSid, kvp.Value.LastSncode),
                                                   kvp.Value.SidList,
                                                   kvp.Value.SncodeList,
                                                   kvp.Value.KID,
                                                   new System.Text.StringBuilder(kvp.Value.LgcStr),
                                                   new System.Text.StringBuilder(kvp.Value.ExpStr), kvp.Value.bp);

                        prop.valList = cmc.Val;
                        prop.ExpAdditionalStr = expAdditional;

                        List<int> ret = new List<int>();
                        List<string> strList = new List<string>();
                        List<int> curList = new List<int>();
                        check.Start();
                        // ret receives indices into the comment lists, curList the locations of
                        // existing comment records, and strList their texts.
                        int chk = CheckComment(cmc, roopLoc, ref insLoc, ret, curList, strList, insertedLocs);
                        el.CheckComment = chk;

                        check.End();

                        // Result 2 with an expression: choices with preselected indices and
                        // existing records. Result 0 with an expression: plain choices. Result 1:
                        // nothing. Result 3: only userSelect.
                        if (chk == 2 && cmc.Exp != null) {
                            prop.selectRet = ret.ToArray();
                            prop.arrExp = cmc.Exp.Elements;
                            prop.existComments = curList.ToArray();
                            // Every expression element receives each collected comment text in
                            // turn through SetComment.
                            for (int i = 0; i < prop.arrExp.Length; i++) {
                                foreach (string str in strList)
                                
                                {
                                    prop.arrExp[i].SetComment(str);
                                }
                            }
                            select.Add(prop);
                        } else if (chk == 0 && cmc.Exp != null) {
                            select.Add(prop);
                        } else if (chk == 1) {
                            // なにもしない(右クリメニューを開かない)
                        } else if (chk == 3) {
                            // 発表前削除フラグを使って選択肢復活時は登録されたコメントのみ表示
                            userSelect = true;
                        }
                        txt.Add(el);
                    }

                    // At most one dialog per record, covering all of its candidates. It opens at
                    // the position saved from the previous dialog.
                    if (select.Count > 0) {
                        bool commentAdded = false;
                        FormSelectKoumoku fs = new FormSelectKoumoku(oid3, oncode, oseq, select, location, rdCS);
                        fs.ShowDialog();
                        if (fs.IsOK) {
                            // On OK, every existing comment record listed by any choice is first
                            // marked deleted, each location once. AddComment then revives those
                            // that are chosen again by clearing delete_sareta.
                            List<int> deletedLocs = new List<int>();
                            for (int i = 0; i < select.Count; i++) {
                                if (select[i].existComments != null) {
                                    foreach (int loc in select[i].existComments) {
                                        if (!deletedLocs.Contains(loc)) {
                                            hoken[loc].status.delete_sareta = 1;
                                            deletedLocs.Add(loc);
                                        }
                                    }
                                }
                            }
                            for (int i = 0; i < select.Count; i++) {

                                // Selected option indices for choice i; they index cmc.Opt after
                                // SetCMC fills it.
                                int[] retLocs = null;
                                try {
                                    retLocs = fs.GetSelLoc(i);
                                } catch {
                                    // 開いてすぐ閉じたりすると、 Undefinedで例外起こる
                                    // ダイアログのプロパティを呼んでいるので、丸呑みしたほうがいい
                                    continue;
                                }

                                if (retLocs != null && retLocs.Length > 0) {
                                    CSBCMC cmc = new CSBCMC();
                                    cmc.clearProperty();
                                    select[i].SetCMC(cmc);

                                    int[] id3s = new int[retLocs.Length];
                                    int[] ncodes = new int[retLocs.Length];
                                    string[] strs = new string[retLocs.Length];
                                    for (int j = 0; j < retLocs.Length; j++) {
                                        id3s[j] = cmc.Opt[retLocs[j]].m_sID3;
                                        ncodes[j] = cmc.Opt[retLocs[j]].m_sNCODE;
                                        // The text is taken by selection position j from the
                                        // dialog's RetCommentStr.
                                        strs[j] = fs.RetCommentStr[j];
                                    }

                                    // Passing null means these inserts are not recorded in any
                                    // insertedLocs list.
                                    AddComment(roopLoc, ref insLoc, id3s, ncodes, strs, cmc.bAfterLoc, null);
                                    commentAdded = true;
                                }
                            }
                        }

                        // When nothing was added (cancel, or no selection in any choice), logic
                        // 45002 is attached to the record.
                        if (!commentAdded) {
                            ADD_LOGIC_TO_HOKEN_STRUCT(roopLoc, 45002);
                        }

                        if (fs.IsNoComment) {
                            // Produces text in the "{...}id3-ncode " shape that the first block of
                            // CheckComment parses back into id3 and ncode.
                            string cmt = string.Format("{{364}}{0}-{1} チェック済み", oid3, oncode);
                            int rec_prt = OYA_REC(roopLoc);
                            HokenDefined.HC07.InsertKo2(
                                PHALGO_STRUCT(),
                                ref rec_prt,
                                ref insLoc,
                                992,
                                0xc5,
                                0,
                                0);

                            HokenDefined.HC07.FI_SET_NUM_HOKEN(PHALGO_STRUCT(), 1, insLoc, 71, cmt);
                            HokenDefined.HC07.FI_SET_NUM_HOKEN_STATUS(PHALGO_STRUCT(), 1, insLoc, 24, 1);
                            hoken[insLoc].status.make_de_tukurareta = 0;
                            hoken[insLoc].status.query_make = 1;
                            hoken[insLoc].status.tensuu_ga_keisansareta = 1;
                            hoken[insLoc].id_4_5 += 1;

                            // Keeps later inserts for this record after the one just made.
                            insLoc++;
                        }

                        // Saved so the next dialog opens where this one was left.
                        location = fs.DesktopLocation;
                    } else if (userSelect) {
                        ADD_LOGIC_TO_HOKEN_STRUCT(roopLoc, 45002);
                    }
                }
            }

            all.End();

            // Appends to hoken.txt in the current directory with the system default encoding, one
            // block per pass.
            if (HokenDefined.GB01.GB_HOKENDISKOUT_SWITCH == 1) {
                using (StreamWriter sw = new StreamWriter("hoken.txt", true, System.Text.Encoding.Default)) {
                    WriteLine("", sw);
                    WriteLine(new string('-', 70), sw);
                    WriteLine("SBAddCmt デバッグ出力", sw);
                    WriteLine("", sw);

                    foreach (HokenTxtElem ae in txt) {
                        WriteLine(ae.OutTxtLine(), sw);
                        WriteLine("", sw);
                    }
                }
            }
        }

        /// <summary>
        /// Skips over consecutive records whose id3 is 194 or 197.
        /// </summary>
        protected int FindItem_NonComment(int loc) { return FindItem_NEId3(loc, new int[] { 194, 197 }); }

        /// <summary>
        /// Returns the first location at or after loc whose id3 is not listed, or the range when
        /// all remaining ones are listed. Example: locs 5 and 6 have id3 194 and 197 and loc 7 has
        /// 30, so a start at 5 returns 7.
        /// </summary>
        protected int FindItem_NEId3(int loc, int[] id3s) {
            while (loc < HokenDefined.SBLF.MI_SBL_GET_RANGE(PHALGO_STRUCT())) {
                int id3 = SHOCHI_ID3(loc);
                if (Array.IndexOf(id3s, id3) >= 0) {
                    loc++;
                } else {
                    break;
                }
            }
            return loc;
        }


        /// <summary>
        /// For each comment id3/ncode pair it looks for a matching coded record from loc. When none
        /// is accepted, it falls back to id3 197 records whose text contains "nc=" plus the ncode.
        /// A hit is accepted only if it was not inserted in this pass and, when bAfterLoc is set,
        /// lies strictly between loc and the next non-comment record. The result also counts
        /// entries already present in ret_locs.
        /// </summary>
        protected bool ExistComment(int loc, int[] id3s, int[] ncodes, bool bAfterLoc, List<int> ret_locs, List<int> ret_recs, List<string> ret_comments, List<int> insertedLocs) {
            int locNextItem = FindItem_NonComment(loc + 1);

            Func<int, int, string, bool> func = (i, loc3, comment) => {
                bool value = false;

                if (!insertedLocs.Contains(loc3)) {
                    if (!bAfterLoc ||
                        (loc < loc3 && loc3 < locNextItem)) {
                        ret_locs.Add(i);
                        ret_recs.Add(loc3);
                        ret_comments.Add(comment);
                        value = true;
                    }
                }

                return value;
            };

            // i is the index into the pair arrays and is what gets stored in ret_locs.
            for (int i = 0; i < ncodes.Length; i++) {
                bool add = false;

                Array locs;
                {
                    locs = new int[10];
                    int cnt = SBL_SEARCH_BY_CODE(loc, id3s[i], ncodes[i], -1, 6, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0, ref locs);
                    for (int j = 0; j < cnt; j++) {
                        int loc3 = (int)locs.GetValue(j);
                        add |= func(i, loc3, "");
                    }
                }

                if (add == false) {
                    // For ncode 345 the fallback looks for the substring "nc=345" anywhere in the
                    // record text.
                    string nc = "nc=" + ncodes[i].ToString();
                    locs = new int[10];
                    int cnt = SBL_SEARCH_BY_CODE(loc, 197, -1, -1, 6, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0, ref locs);
                    for (int j = 0; j < cnt; j++) {
                        int loc3 = (int)locs.GetValue(j);
                        if (hoken[loc3].id_6 != 0) {
                            string str = hoken[loc3].id_6_c_str;
                            if (str.IndexOf(nc) != -1) {
                                // The return value is not needed here, because the fallback only
                                // runs once per pair.
                                func(i, loc3, str);
                            }
                        }
                    }
                }
            }


            return ret_locs.Count > 0;
        }

        /// <summary>
        /// Returns 1 when nothing more is to be done (already checked, already present, or inserted
        /// directly), 2 to offer choices with preselection, 3 to flag a user selection, and 0
        /// otherwise.
        /// </summary>
        protected int CheckComment(CSBCMC cmc, int loc, ref int to, List<int> ret_locs, List<int> ret_recs, List<string> ret_comments, List<int> insertedLocs) {
            {
                Array locs = new int[5];
                // Parses id3 and ncode from records found by logic 0x4adc. Example: "{364}12-345
                // チェック済み" gives idx1 4, idx2 7 and idx3 11, so id3 is "12" and ncode is "345". A
                // match with the candidate's origin returns 1.
                int cnt = SBL_SEARCH_BY_LC(loc, 0x4adcu, 5, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0, ref locs);
                for (int i = 0; i < cnt; i++) {
                    int loc3 = (int)locs.GetValue(i);
                    string str = hoken[loc3].id_6_c_str;
                    int idx1 = str.IndexOf("}");
                    int idx2 = str.IndexOf("-");
                    int idx3 = str.IndexOf(" ");
                    if (idx1 != -1 && idx2 != -1 && idx1 < idx2) {
                        int id3 = 0;
                        int.TryParse(str.Substring(idx1 + 1, idx2 - idx1 - 1), out id3);
                        int ncode = 0;
                        if (idx3 > idx2) {
                            int.TryParse(str.Substring(idx2 + 1, idx3 - idx2 - 1), out ncode);
                        } else {
                            int.TryParse(str.Substring(idx2 + 1), out ncode);
                        }
                        if (id3 == cmc.m_oID3 && ncode == cmc.m_oNCODE) {
                            return 1;
                        }
                    }
                }
            }



            // Values are read with the record's person and comeh numbers before the existence
            // check and the dictionary read, which use cmc.
            foreach (CmtValue cv in cmc.Val) {
                if (cv.IsAvailable())
                    cv.Read((int)hoken[loc].person_no, (int)hoken[loc].comeh_no);
            }

            uint disp_comments = HokenDefined.HC07.FI_GET_NUM_HOKEN_STATUS(PHALGO_STRUCT(), loc, 25u);
            // An existing comment normally ends the check with 1. When status 25 is 1, it returns
            // 2 so the choices are shown again.
            if (ExistComment(loc, cmc.CommentId3s, cmc.CommentNcodes, cmc.bAfterLoc, ret_locs, ret_recs, ret_comments, insertedLocs)) {
                // 発表前削除フラグが立っていたら選択肢復活
                if (disp_comments == 1) {
                    return 2;
                }
                return 1;
            }

            ResDicWrapper rd1 = new ResDicWrapper(rdCS, cmc.m_oID3, cmc.m_oNCODE, cmc);
            int[] id3s = null;
            int[] ncodes = null;
            string[] comments = null;
            if (rd1.ReadResDic()) {
                id3s = new int[rd1.RetElem.Length];
                ncodes = new int[rd1.RetElem.Length];
                comments = new string[rd1.RetElem.Length];
                for (int i = 0; i < rd1.RetElem.Length; i++) {
                    id3s[i] = rd1.RetElem[i].id3;
                    ncodes[i] = rd1.RetElem[i].ncode;
                    comments[i] = rd1.RetElem[i].RetCommentStr;
                }

                // Maps each returned element to the index j of the matching pair in cmc's comment
                // lists and stores its text. No record locations are added on this path.
                if (disp_comments == 1 || rd1.Disp == 0) {
                    for (int i = 0; i < rd1.RetElem.Length; i++) {
                        for (int j = 0; j < cmc.CommentId3s.Length; j++) {
                            if (id3s[i] == cmc.CommentId3s[j] && ncodes[i] == cmc.CommentNcodes[j]) {
                                ret_locs.Add(j);
                                ret_comments.Add(comments[i]);
                            }
                        }
                    }

                    return 2;
                } else if (rd1.Disp == 1) {
                    // Inserts right away and records the new locations in insertedLocs, so later
                    // ExistComment calls ignore them.
                    AddComment(loc, ref to, id3s, ncodes, comments, cmc.bAfterLoc, insertedLocs);
                    return 1;
                } else if (rd1.Disp == 2) {
                    return 3;
                }

                return 0;
            }

            return 0;
        }

        /// <summary>
        /// Coded branch: taken when the ncode has logic 0x487D, the dencd divided by 10000000 is 82
        /// (820000001 gives 82), or the text is empty; it needs numeric dencd text for int.Parse.
        /// The other branch writes a free-text record. Both first try to revive a deleted match in
        /// range. to advances only after an insert, because revival skips to++ through continue.
        /// </summary>
        private void AddComment(int loc, ref int to, int[] cId3, int[] cNcode, string[] cStr, bool bAfterLoc, List<int> inserted) {
            int locNextItem = FindItem_NonComment(loc + 1);

            for (int i = 0; i < cId3.Length; i++) {
                // The dencd test uses integer division, so any nine-digit code that starts with 82
                // takes this branch.
                if (SentakuCommentTbl.LogicExistFromNcode(cId3[i], cNcode[i], 0x487D) || (int.Parse(SentakuCommentTbl.GetDencdFromNcode(cId3[i], cNcode[i])) / 10000000 == 82) || (cStr[i] == "")) {
                    bool revived = false;
                    Array locs = new int[5];
                    int cnt = SBL_SEARCH_BY_CODE(loc, cId3[i], cNcode[i], -1, 6, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0, ref locs);
                    if (cnt > 0) {
                        for (int j = 0; j < cnt; j++) {
                            int loc3 = (int)locs.GetValue(j);
                            if (!bAfterLoc ||
                                (loc < loc3 && loc3 < locNextItem)) {
                                revived = true;
                                HokenDefined.HC07.FI_SET_NUM_HOKEN_STATUS(PHALGO_STRUCT(), 1, loc3, 24, 1);
                                hoken[loc3].status.delete_sareta = 0;
                                break;
                            }
                        }
                    }
                    if (revived) {
                        continue;
                    }
                    int oya = OYA_REC(loc);
                    HokenDefined.HC07.InsertKo2(PHALGO_STRUCT(), ref oya, ref to, 0x3e0, cId3[i], cNcode[i], 0);
                    HokenDefined.HC07.FI_SET_NUM_HOKEN_STATUS(PHALGO_STRUCT(), 1, to, 24, 1);
                    hoken[to].status.make_de_tukurareta = 0;
                    hoken[to].status.query_make = 1;
                    hoken[to].status.tensuu_ga_keisansareta = 1;
                    hoken[to].id_4_5 += 1;
                    if (inserted != null)
                        inserted.Add(to);
                } else {
                    bool revived = false;
                    Array locs = new int[5];
                    int cnt = SBL_SEARCH_BY_LC(loc, 0x4acfu, 6, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0, ref locs);
                    // Example: text "abc", id3 12 and ncode 345 give
                    // "{351}abc,id=12,nc=345,sq=0,dc=<dencd>,", followed by the RecednTag string.
                    string str = "{351}" + cStr[i] + ",id=" + cId3[i] + ",nc=" + cNcode[i] + ",sq=0,dc=" + SentakuCommentTbl.GetDencdFromNcode(cId3[i], cNcode[i]) + ",";
                    RecednTag recadd = new RecednTag(str);
                    str = str + recadd.ToRecednStr();
                    for (int j = 0; j < cnt; j++) {
                        int loc3 = (int)locs.GetValue(j);
                        if (!bAfterLoc ||
                            (loc < loc3 && loc3 < locNextItem)) {
                            string cmt = hoken[loc3].id_6_c_str;
                            // Takes the digits between "nc=" and the next comma. Revival also
                            // needs an empty RecednTag.
                            int idx = cmt.IndexOf("nc=");
                            int idx2 = cmt.IndexOf(",", idx + 1);
                            if (idx != -1 && idx2 != -1) {
                                string nc = cmt.Substring(idx + 3, idx2 - idx - 3);
                                int v = 0;
                                if (int.TryParse(nc, out v) && v == cNcode[i] && recadd.IsNull()) {
                                    revived = true;
                                    HokenDefined.HC07.FI_SET_NUM_HOKEN_STATUS(PHALGO_STRUCT(), 1, loc3, 24, 1);
                                    hoken[loc3].status.delete_sareta = 0;
                                    break;
                                }
                            }
                        }
                    }
                    if (revived) {
                        continue;
                    }
                    int oya = OYA_REC(loc);
                    // The new record is created with id3 0xc5 and ncode 0; its text is set in
                    // field 0x47 on the next line.
                    HokenDefined.HC07.InsertKo2(PHALGO_STRUCT(), ref oya, ref to, 0x3e0, 0xc5, 0, 0);
                    HokenDefined.HC07.FI_SET_NUM_HOKEN(PHALGO_STRUCT(), 1, to, 0x47, str);
                    HokenDefined.HC07.FI_SET_NUM_HOKEN_STATUS(PHALGO_STRUCT(), 1, to, 24, 1);
                    hoken[to].status.make_de_tukurareta = 0;
                    hoken[to].status.query_make = 1;
                    hoken[to].status.tensuu_ga_keisansareta = 1;
                    hoken[to].id_4_5 += 1;
                    if (inserted != null)
                        inserted.Add(to);
                }
                to++;
            }
        }

        /// <summary>
        /// Wraps MI_KASAN_AND_SETLOC_STR. TEN is truncated to int, LOC receives the new location,
        /// the algorithm record is moved to rec, and rec is replaced by REC() when HO_FLAG is set.
        /// </summary>
        protected void SBL_KASAN_AND_SETLOC_COMMENT(
                    int ID3,
                    int NCODE,
                    double TEN,
                    ref int LOC,
                    string STR,
                    ref int rec
                    ) {
            int PHALGO_STRUCT = this.PHALGO_STRUCT();
            int RET_HO_FLAG = this.RET_HO_FLAG();
            this.LOGIC();
            int HOKEN_LOC = this.HOKEN_LOC();
            int crec = LOC;

            HokenDefined.HC07.MI_KASAN_AND_SETLOC_STR(PHALGO_STRUCT, ref rec, 0x3e0, RET_HO_FLAG, HOKEN_LOC, (byte)ID3, (uint)NCODE, (int)TEN, ref crec, STR);
            LOC = crec;

            this.SET_ALGO_REC(rec);
            if (this.HO_FLAG())
                rec = this.REC();
        }

        /// <summary>
        /// Appends " - name" plus CRLF for each found record that has a group logic, and returns
        /// the number of distinct group logics. When actionLogic is 0, it returns 0 and an empty
        /// string.
        /// </summary>
        public int CountYakuzaiByActionLogic(uint actionLogic, int loc, ref string yakuzai) {
            yakuzai = "";
            Dictionary<int, int> logics = new Dictionary<int, int>();
            if (actionLogic != 0) {
                Array locSearched = new int[5];
                HokenDefined.SBLF.MI_SBL_SEARCH_BY_LC(PHALGO_STRUCT(), loc, actionLogic, 5, 0, 0, 0, 0, 0, 0, 0, 0, 0, ref locSearched);
                for (int i = 0; i < locSearched.Length; i++) {
                    int logic = GetGroupLogic((int)locSearched.GetValue(i), actionLogic);
                    if (logic != 0) {
                        yakuzai += " - " + HokenDefined.HC07.GetKU_NAME(PHALGO_STRUCT(), (int)locSearched.GetValue(i)) + "\r\n";

                        if (!logics.ContainsKey(logic)) {
                            logics.Add(logic, logic);
                        }
                    }
                }

                // An empty trim array makes TrimEnd remove trailing white space, which drops the
                // last CRLF.
                yakuzai = yakuzai.TrimEnd(new char[] { });
            }

            return logics.Count;
        }

        /// <summary>
        /// Returns true as soon as any logic code on the record equals logic.
        /// </summary>
        public bool ContainLogic(int logic, int loc) {
            int logiccot = HokenDefined.HC07.MI_GetLogicCt(PHALGO_STRUCT(), loc);
            int[] lcList = new int[logiccot];
            for (int cot = 0; cot < logiccot; cot++) {
                int lc = HokenDefined.HC07.MI_GetLogicByLoc(PHALGO_STRUCT(), loc, cot);
                lcList[cot] = lc;
                if (logic == lc)
                    return true;
            }
            return false;
        }

        /// <summary>
        /// 0x414A scans ids 1800 to 1899 and 0x414B scans 1900 to 1999; other logics return 0. The
        /// first id paired with logic that exists on the record is returned. Example: a hit at 1803
        /// returns 1803.
        /// </summary>
        private int GetGroupLogic(int rec, uint logic) {
            int baseId = 0;
            if (logic == 0x414A) {
                baseId = 1800;
            } else if (logic == 0x414B) {
                baseId = 1900;
            } else {
                return 0;
            }

            for (int i = 0; i < 100; i++) {
                LogicPair lc = new LogicPair((uint)(baseId + i), logic);
                if (HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, lc.LogicNum, 8, 0, 0, 0, 0, 0, 0, 0, 0, 0))) {
                    return baseId + i;
                }
            }

            return 0;
        }

        #region DRS.INI
        /// <summary>
        /// Native reader for integer values from an ini file.
        /// </summary>
        [DllImport("cdrs_ini.dll", EntryPoint = "DRS_GetProfileInt")]
        private static extern Int32 CDRSINI_DRSGetProfileInt(string lpFileName, string lpAppName, string Key, Int32 defaultval);

        public int DRSGetProfileInt(string lpFileName, string lpAppName, string Key, int defaultval) { return CDRSINI_DRSGetProfileInt(lpFileName, lpAppName, Key, defaultval); }

        /// <summary>
        /// Both keys are read from section "madoguchi" of drs.ini, with 1 and 0 passed as defaults.
        /// </summary>
        protected void InitDrsIni() {
            SBAC_NO_BEPPYO3_HPVal = DRSGetProfileInt("drs.ini", "madoguchi", "SBAC_NO_BEPPYO3_HP", 1);
            SBC_SHOWTIMINGVal = DRSGetProfileInt("drs.ini", "madoguchi", "SBC_SHOWTIMING", 0);
        }

        #endregion // DRS.INI

        #region プロパティ
        private int SBAC_NO_BEPPYO3_HPVal;
        public int SBAC_NO_BEPPYO3_HP {
            get { return SBAC_NO_BEPPYO3_HPVal; }
        }

        /// <summary>
        /// Controls whether CalcHP_Core checks the hoken mode; 0 enables that check.
        /// </summary>
        private int SBC_SHOWTIMINGVal;
        public int SBC_SHOWTIMING {
            get { return SBC_SHOWTIMINGVal; }
        }
        #endregion //プロパティ
    }
}
