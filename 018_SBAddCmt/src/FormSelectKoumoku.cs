/*
 * Runs a dialog that steps through a list of comment entries (cmcPropList). For each entry the
 * user picks expression rows in lstExp and may copy a test result from lstVal into the selected
 * rows. lstKirikae switches between entries: on each switch the leaving entry's value index,
 * selection and row objects are saved back into its CMCProp, and View rebuilds the lists for the
 * new entry. Selecting or deselecting a row also updates every entry holding a row with the same
 * id3 and ncode. The flags bEvent, bValChanging and bLoading stop the handlers from re-entering
 * each other while code changes selections. On OK the choices may be written through
 * ResDicWrapper, and callers then read IsOK, IsNoComment and the per-entry getters.
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using System.Drawing;
using Funcs = SBAddCmt.Funcs;
namespace SBAddCmt
{
    public partial class FormSelectKoumoku : Form
    {
        /// <summary>
        /// Sent with SendMessage in View to set the line spacing of rtKisaiYouryou.
        /// </summary>
        private const int EM_SETPARAFORMAT = 1095;
        /// <summary>
        /// Mask bit telling the control that only the line-spacing fields of PARAFORMAT2 are to be
        /// applied.
        /// </summary>
        private const uint PFM_LINESPACING = 0x00000100;

        /// <summary>
        /// Set by btnOK_Click and btnDefaultNext_Click; stays false when the form closes by Cancel,
        /// by the menu item or by the window's close box.
        /// </summary>
        private bool isOK;
        /// <summary>
        /// Set when cbCheckzumi is ticked at OK, or by btnNoSentakuComment.
        /// </summary>
        private bool isNoComment;
        public bool IsOK
        {
            get { return isOK; }
        }
        public bool IsNoComment
        {
            get { return isNoComment; }
        }

        /// <summary>
        /// Reads the live lstExp selection, so it belongs to whichever entry lstKirikae shows now;
        /// it is empty when no row is selected.
        /// </summary>
        public int[] SelLoc
        {
            get
            {
                List<int> ret = new List<int>();
                for (int i = 0; i < lstExp.SelectedIndices.Count; i++)
                {
                    ret.Add(lstExp.SelectedIndices[i]);
                }
                return ret.ToArray();
            }
        }
        /// <summary>
        /// Casts each selected row to CmpExpElem and returns its result string, in the same order
        /// as SelLoc.
        /// </summary>
        public string[] RetCommentStr
        {
            get
            {
                List<string> ret = new List<string>();
                for (int i = 0; i < lstExp.SelectedIndices.Count; i++)
                {
                    CmpExpElem tmpExp = (CmpExpElem)lstExp.Items[lstExp.SelectedIndices[i]];
                    ret.Add(tmpExp.GetResultStr());
                }
                return ret.ToArray();
            }
        }

        /// <summary>
        /// Setting SelectedIndex raises lstKirikae_SelectedIndexChanged, which saves the current
        /// entry and rebuilds lstExp through View. The result therefore belongs to entry idx. If
        /// idx is already selected, no event fires and the current lists are read.
        /// </summary>
        public int[] GetSelLoc(int idx)
        {
            lstKirikae.SelectedIndex = idx;
            return this.SelLoc;
        }

        /// <summary>
        /// Switches entries the same way GetSelLoc does, then returns the selected rows' result
        /// strings for entry idx.
        /// </summary>
        public string[] GetCommentStr(int idx)
        {
            this.lstKirikae.SelectedIndex = idx;
            return this.RetCommentStr;
        }


        private int firstHeight;

        /// <summary>
        /// Entry index last shown by View. It is -1 until the first View, so the first switch has
        /// nothing to save.
        /// </summary>
        private int prevSelectedIndex = -1;
        private List<CMCProp> cmcPropList = new List<CMCProp>();
        private ResDicCS rdCS;
        /// <summary>
        /// lstVal index seen on the last handled change. Clicking the same result a second time
        /// compares equal to it and deselects that result.
        /// </summary>
        private int prevSelectedVal = -1;
        /// <summary>
        /// lstExp selection after the last handled change. It is compared with the new selection to
        /// find rows added and removed, and reset to empty on each entry switch.
        /// </summary>
        private int[] prevSelected = new int[] { };
        /// <summary>
        /// Desktop position requested by the caller; (0,0) means keep the designer's CenterParent.
        /// </summary>
        private Point location;
        /// <summary>
        /// The item's ids: all three build the title in labelKoumoku, and id3 and ncode also key
        /// the records written by WriteResDicCore.
        /// </summary>
        int sId3;
        int sNcode;
        int sSeq;

        /// <summary>
        /// 日付と検査結果をからめた結果をListBoxで表示します。
        /// </summary>
        /// <param name="id3"></param>
        /// <param name="ncode"></param>
        /// <param name="seq"></param>
        /// <param name="list"></param>
        /// <param name="location"></param>
        public FormSelectKoumoku(int id3, int ncode, int seq, List<CMCProp> list, Point location, ResDicCS rdCS)
        {
            // Keeps lstVal_SelectedIndexChanged from clearing row values while the first View
            // restores the saved state.
            bLoading = true;
            this.rdCS = rdCS;
            InitializeComponent();

            sId3 = id3;
            sNcode = ncode;
            sSeq = seq;

            // Assigning arrExp through the list indexer compiles only for a class, so these
            // CMCProp objects are the caller's own and every change made here is visible to the
            // caller.
            this.cmcPropList.AddRange(list);
            // exp内部を設定します。
            for (int i = 0; i < list.Count; i++)
            {
                // An entry that has never been shown gets row objects built from a cleared CSBCMC
                // filled by SetCMC. After this loop every entry has an arrExp, which the id3/ncode
                // matching in lstExp_SelectedIndexChanged depends on.
                if (this.cmcPropList[i].arrExp == null)
                {
                    CSBCMC cmc = new CSBCMC();
                    CMCProp tmpCMCProp = this.cmcPropList[i];
                    cmc.clearProperty();
                    tmpCMCProp.SetCMC(cmc);
                    List<CmpExpElem> tmpExpElems0 = new List<CmpExpElem>();
                    foreach (CmpExpElem e in cmc.Exp.Elements)
                    {
                        tmpExpElems0.Add(e);
                    }
                    this.cmcPropList[i].arrExp = tmpExpElems0.ToArray();
                }
            }
            this.firstHeight = this.Height;
            int selLoc = -1;
            // Labels each entry "i/n" and adds a ◎ mark when it already has a saved selection.
            // Example: with three entries where only the second has selectRet {0}, the labels are
            // "1/3", "◎2/3", "3/3" and selLoc becomes 1.
            for (int i = 0; i < list.Count; i++)
            {
                string kirikaeStr = string.Format("{0}/{1}", i + 1, list.Count);
                if (this.cmcPropList[i].selectRet != null && this.cmcPropList[i].selectRet.Length > 0)
                {
                    kirikaeStr = "◎" + kirikaeStr;
                    if (selLoc == -1)
                    {
                        selLoc = i;
                    }
                }
                this.lstKirikae.Items.Add(kirikaeStr);
            }
            if (selLoc == -1)
            {
                selLoc = 0;
            }
            // Raises lstKirikae_SelectedIndexChanged, which runs the first View while bLoading is
            // still true.
            this.lstKirikae.SelectedIndex = selLoc;
            this.location = location;

            // Checks the user-wide no-show record, keyed by ids 0 and 0. When it exists, the menu
            // item offers to undo it, and bNoShowRec makes tsNoShowHojyo_Click delete the record
            // instead of writing it.
            ResDicWrapper rdW = new ResDicWrapper(rdCS, 0, 0, null);
            if (rdW.ReadNoShowRec())
            {
                this.tsNoShowHojyo.Text = "このユーザーで選択式コメントウィンドウを表示するように変更する";
                this.bNoShowRec = true;
            }
            
            ChangeRadioButtonMsg();
            bLoading = false;
        }

        /// <summary>
        /// Records are written only when something changed and the user answers Yes; the default
        /// button is No. Modes: rbJidou gives 2 when no entry has a selection and 1 otherwise, and
        /// rbDef gives 0.
        /// </summary>
        private void btnOK_Click(object sender, EventArgs e)
        {
            if( this.bValChanged ){
                if (MessageBox.Show("この選択状態を記録しますか？", "確認", MessageBoxButtons.YesNo, MessageBoxIcon.None, MessageBoxDefaultButton.Button2) == DialogResult.Yes)
                {
                    if (rbJidou.Checked)
                    {
                        if(IsNoSelect()){
                            WriteResDicCore(2);
                        }
                        else{
                            WriteResDicCore(1);
                        }
                    }else
                    if (rbDef.Checked)
                    {
                        WriteResDicCore(0);
                    }
                }
            }
            this.isOK = true;
            // Switching back to entry 0 saves the entry in view into cmcPropList, so the caller
            // sees the last edits. The write above ran before this switch, which is why it reads
            // the live SelLoc for that entry.
            this.lstKirikae.SelectedIndex = 0;
            if (cbCheckzumi.Checked)
            {
                this.isNoComment = true;
            }
            this.Close();
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            this.Close();
        }

        private bool bValChanging = false;
        private bool bValChanged = false;
        /// <summary>
        /// Changing lstExp items and selections below raises events that lead back here, and
        /// bValChanging returns early from those nested calls.
        /// </summary>
        private void lstVal_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (bValChanging)
            {
                return;
            }
            bValChanging = true;
            // Clicking the result that is already selected deselects it. Example: prevSelectedVal
            // is 2 and the user clicks row 2 again, so the index becomes -1 and the values are
            // cleared below. This is skipped while View restores the state (bEvent).
            if (!this.bEvent && prevSelectedVal != -1 && this.prevSelectedVal == this.lstVal.SelectedIndex)
            {
                lstVal.SelectedIndex = -1;
            }
            // Replacing an item in lstExp.Items can drop its selection, so the selected indices
            // are saved here and put back after the values are written.
            int[] prevExpSelecteds = new int[this.lstExp.SelectedIndices.Count];
            for (int i = 0; i < this.lstExp.SelectedIndices.Count; i++)
            {
                prevExpSelecteds[i] = this.lstExp.SelectedIndices[i];
            }
            if (lstVal.SelectedIndex == -1)
            {
                // During construction, a -1 index comes from the restore itself and must not wipe
                // values saved in arrExp.
                if (!this.bLoading)
                {
                    for (int i = 0; i < lstExp.SelectedIndices.Count; i++)
                    {
                        CmpExpElem selExp = (CmpExpElem)lstExp.Items[lstExp.SelectedIndices[i]];
                        selExp.ClearVal();
                        lstExp.Items[lstExp.SelectedIndices[i]] = selExp;
                    }
                }
            }
            else
            {
                // Copies the chosen result's value and date into every selected row; the
                // reassignment refreshes each row's displayed text.
                CmpValItem valItem = (CmpValItem)lstVal.Items[lstVal.SelectedIndex];
                for (int i = 0; i < lstExp.SelectedIndices.Count; i++)
                {
                    CmpExpElem selExp = (CmpExpElem)lstExp.Items[lstExp.SelectedIndices[i]];
                    selExp.SetVal(valItem);
                    lstExp.Items[lstExp.SelectedIndices[i]] = selExp;
                }
            }
            this.lstExp.SelectedIndices.Clear();
            foreach (int i in prevExpSelecteds)
            {
                this.lstExp.SelectedIndices.Add(i);
            }
            this.prevSelectedVal = lstVal.SelectedIndex;
            bValChanging = false;
            bValChanged = true;
            ChangeRadioButtonMsg();
        }

        /// <summary>
        /// Returns true only when the entry in view has no lstExp selection and no other entry has
        /// a non-empty selectRet. The entry in view is judged by the live SelLoc, because its
        /// selectRet is saved only when the user switches entries.
        /// </summary>
        bool IsNoSelect(){
            bool bNoSelect = true;
            for( int j=0; j<cmcPropList.Count ; j++ ){
                CSBCMC cmc = new CSBCMC();
                CMCProp cmp = cmcPropList[j];
                cmc.clearProperty();
                cmp.SetCMC(cmc);
                if( lstKirikae.SelectedIndex == j ){
                    if( this.SelLoc.Length > 0 ){
                        bNoSelect= false;
                        break;
                    }
                    else{
                        continue;
                    }
                }
                if (cmp.selectRet != null && cmp.selectRet.Length > 0)
                {
                    bNoSelect = false;
                    break;
                }
            }
            return bNoSelect;
        }

        /// <summary>
        /// とりあえず選択された時に記録しましょう。
        /// </summary>
        private void WriteResDicCore(int disp){
            // Writes one record per entry, keyed by sId3/sNcode and that entry's CSBCMC, all with
            // the same disp mode. The entry in view uses the live selection and the others use
            // their saved selectRet, which may be null for an entry never selected.
            for (int j = 0; j < cmcPropList.Count; j++)
            {
                CSBCMC cmc = new CSBCMC();
                CMCProp cmp = cmcPropList[j];
                cmc.clearProperty();
                cmp.SetCMC(cmc);
                ResDicWrapper rdW = new ResDicWrapper(rdCS, sId3, sNcode, cmc);
                if (lstKirikae.SelectedIndex == j)
                {
                    rdW.WriteResDic(cmc, SelLoc, disp);
                }
                else
                {
                    rdW.WriteResDic(cmc, cmp.selectRet, disp);
                }
            }
        }

        bool bEvent = false;
        /// <summary>
        /// bEvent is true while View runs, so selection changes made during the rebuild save
        /// nothing.
        /// </summary>
        private void lstKirikae_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (bEvent)
            {
                return;
            }
            // lstExp is about to hold another entry's rows, so the old selection must not be
            // compared with the new one.
            prevSelected = new int[]{};
            if (prevSelectedIndex != -1)
            {
                CMCProp cmcProp = cmcPropList[prevSelectedIndex];
                // Saves the leaving entry's result index, its selection and its row objects,
                // including values set from lstVal. View restores them on return.
                cmcProp.selectVal = lstVal.SelectedIndex;
                cmcProp.selectRet = this.SelLoc;
                List<CmpExpElem> tmpExps = new List<CmpExpElem>();
                foreach (CmpExpElem cmpExp in this.lstExp.Items)
                {
                    tmpExps.Add(cmpExp);
                }
                cmcProp.arrExp = tmpExps.ToArray();
            }
            View();
        }

        private bool bNoShowRec = false;
        private bool bLoading;

        private void View()
        {
            // Holds bEvent for the whole rebuild, so the handlers neither toggle nor save while
            // the lists are refilled.
            bEvent = true;
            int idx = this.lstKirikae.SelectedIndex;
            //本当、気持ち悪いんだけど
            bool bPrevValChanged = this.bValChanged;
            CMCProp cmcProp = cmcPropList[idx];
            CSBCMC cmc = new CSBCMC();
            cmc.clearProperty();

            cmcProp.SetCMC(cmc);

            CmtExp cmcExp = cmc.Exp;
            rtKisaiYouryou.Text = cmcExp.ExpStr + cmcProp.ExpAdditionalStr ;
            this.rtKisaiYouryou.LanguageOption = RichTextBoxLanguageOptions.UIFonts;
            // Line spacing: rule 4 with dyLineSpacing 350 (in twips) is applied to every
            // paragraph.
            int sizePara = Marshal.SizeOf(typeof(PARAFORMAT2));
            PARAFORMAT2 para = new PARAFORMAT2();
            para.cbSize = (uint)sizePara;
            para.dwMask = PFM_LINESPACING;
            para.bLineSpacingRule = 4;
            para.dyLineSpacing = 350;
            // 選択範囲内の行間隔を設定
            rtKisaiYouryou.SelectAll();
            SendMessage(this.rtKisaiYouryou.Handle, EM_SETPARAFORMAT, IntPtr.Zero, ref para);

            // Fills lstExp with fresh rows from cmc; any saved row objects replace them further
            // down.
            lstExp.Items.Clear();
            foreach (CmpExpElem elem in cmcExp.Elements)
            {
                lstExp.Items.Add(elem);
            }

            this.labelKoumoku.Text = SentakuCommentTbl.GetFullNameFromIdNcSeq_Kus(sId3, sNcode, sSeq) + string.Format(" 入力項目:{0}/{1}", idx + 1, cmcPropList.Count);

            this.lstVal.Items.Clear();
            int resultCount = 0;
            // Each CmtValue may hold several results, and each result becomes one lstVal row. An
            // empty date string leaves a default DateTime; otherwise the string is parsed as an
            // integer, and int.Parse throws on non-digits.
            foreach (CmtValue val in cmc.Val)
            {
                for (int j = 0; j < val.ResultCount; j++)
                {
                    DateTime tsRitem = new DateTime();
                    string jissibiStr = val.GetResult(CommentType.Jissibi, j);
                    if (jissibiStr.Length > 0)
                    {
                        int jissibi = int.Parse(jissibiStr);
                        tsRitem = Funcs.re_cvisit((uint)jissibi);
                    }
                    string kensakekkaStr = val.GetResult(CommentType.KensaKekka, j);
                    string nameStr = val.GetName(j);
                    lstVal.Items.Add(new CmpValItem(tsRitem, kensakekkaStr, nameStr));
                    resultCount++;
                }
            }
            // Shrinks the two top boxes when results are shown. Without results they are 264 high;
            // with results they are 264 - 121 = 143, leaving room for labelVal and lstVal below.
            if(resultCount==0)
            {
                labelVal.Visible = false;
                lstVal.Visible = false;
                this.rtKisaiYouryou.Height = 264;
                this.lstKirikae.Height = 264;
            }
            else
            {
                labelVal.Visible = true;
                lstVal.Visible = true;
                this.rtKisaiYouryou.Height = 264 - 121;
                this.lstKirikae.Height = 264 - 121;
            }

            if (cmcProp.selectVal != -1)
            {
                // lstExp has no selection yet, so the lstVal handler this raises copies the value
                // into no row.
                this.lstVal.SelectedIndex = cmcProp.selectVal;
            }

            if (cmcProp.arrExp != null)
            {
                for (int i = 0; i < cmcProp.arrExp.Length; i++)
                {
                    // The code assumes the saved array is no longer than the rows just added.
                    // bEvent is set again inside the loop because the lstExp handler resets it to
                    // false when it finishes.
                    this.lstExp.Items[i] = cmcProp.arrExp[i];
                    bEvent = true;
                }
            }
            if (cmcProp.selectRet != null && cmcProp.selectRet.Length > 0)
            {
                lstExp.SelectedIndices.Clear();
                foreach (int i in cmcProp.selectRet)
                {
                    // Each Add raises lstExp_SelectedIndexChanged. With bEvent set the toggle-off
                    // step is skipped, but the handler still records the selection and sets bEvent
                    // back to false, so it is set again after each Add.
                    lstExp.SelectedIndices.Add(i);
                    bEvent = true;
                }
            }
            else
            {
                lstExp.SelectedIndex = -1;
            }

            // A stored record for this entry decides which radio button is checked, and NoCmt
            // leaves the buttons as they are. With no record, bValChanged becomes true so that OK
            // offers to save.
            ResDicWrapper rdW = new ResDicWrapper(rdCS, cmc.m_oID3, cmc.m_oNCODE, cmc);
            if (rdW.ReadResDic())
            {
                if (rdW.Disp == SelInputDspRec.DspNotFixed)
                {
                    this.rbDef.Checked = true;
                }
                else if (rdW.Disp == SelInputDspRec.DspFixed)
                {
                    this.rbJidou.Checked = true;
                }
                else if (rdW.Disp == SelInputDspRec.NoCmt)
                {

                }
                bValChanged = bPrevValChanged;
            }
            else
            {
                bValChanged = true;
            }
            prevSelectedIndex = idx;
            bEvent = false;
        }

        /// <summary>
        /// Outside View, clicking the only selected row a second time clears the selection.
        /// ClearSelected raises this handler again with nothing selected, and that call records the
        /// removal.
        /// </summary>
        private void lstExp_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (!bEvent)
            {
                if (prevSelected.Length == 1 && lstExp.SelectedIndices.Count == 1 && prevSelected[0] == lstExp.SelectedIndices[0])
                {
                    lstExp.ClearSelected();
                    return;
                }
            }
            bEvent = true;
            List<int> newSelectedIdx = new List<int>();
            List<int> deletedSeledtedIdx = new List<int>();
            // Collects indices that are selected now but were not in prevSelected.
            for (int i = 0; i < lstExp.SelectedIndices.Count; i++)
            {
                bool bNotFound = true;
                for (int j = 0; j < prevSelected.Length; j++)
                {
                    if (lstExp.SelectedIndices[i] == prevSelected[j])
                    {
                        bNotFound = false;
                        break;
                    }
                }
                if (bNotFound)
                {
                    newSelectedIdx.Add(lstExp.SelectedIndices[i]);
                }
            }
            for (int j = 0; j < prevSelected.Length; j++)
            {
                bool bNotFound = true;
                for (int i = 0; i < lstExp.SelectedIndices.Count; i++)
                {
                    if (lstExp.SelectedIndices[i] == prevSelected[j])
                    {
                        bNotFound = false;
                        break;
                    }
                }
                if (bNotFound)
                {
                    deletedSeledtedIdx.Add(prevSelected[j]);
                }
            }
            // Each newly selected row is added to selectRet in every entry whose arrExp has a row
            // with the same id3 and ncode. Example: if row 2 here and row 0 of entry 3 share those
            // ids, selecting row 2 adds 0 to entry 3's selectRet.
            foreach (int i in newSelectedIdx)
            {
                CmpExpElem selectedElem = (CmpExpElem)lstExp.Items[i];
                for (int j = 0; j < cmcPropList.Count; j++)
                {
                    CmpExpElem[] elems = cmcPropList[j].arrExp;
                    List<int> selIdxList = new List<int>();
                    if (cmcPropList[j].selectRet != null)
                    {
                        selIdxList.AddRange(cmcPropList[j].selectRet);
                    }
                    if (elems != null)
                    {
                        for (int k = 0; k < elems.Length; k++)
                        {
                            CmpExpElem elem = elems[k];
                            if (elem.id3 == selectedElem.id3 && elem.ncode == selectedElem.ncode)
                            {
                                if (!selIdxList.Contains(k))
                                {
                                    selIdxList.Add(k);
                                }
                            }
                        }
                    }
                    cmcPropList[j].selectRet = selIdxList.ToArray();
                }
            }

            // The same matching on removal takes the matching index out of each entry's selectRet.
            foreach (int i in deletedSeledtedIdx)
            {
                CmpExpElem selectedElem = (CmpExpElem)lstExp.Items[i];
                for (int j = 0; j < cmcPropList.Count; j++)
                {
                    CmpExpElem[] elems = cmcPropList[j].arrExp;
                    List<int> selIdxList = new List<int>();
                    if (cmcPropList[j].selectRet != null)
                    {
                        selIdxList.AddRange(cmcPropList[j].selectRet);
                    }
                    if (elems != null)
                    {
                        for (int k = 0; k < elems.Length; k++)
                        {
                            CmpExpElem elem = elems[k];
                            if (elem.id3 == selectedElem.id3 && elem.ncode == selectedElem.ncode)
                            {
                                if (selIdxList.Contains(k))
                                {
                                    selIdxList.Remove(k);
                                }
                            }
                        }
                    }
                    cmcPropList[j].selectRet = selIdxList.ToArray();
                }
            }

            // Rebuilds every entry's label so that the ◎ mark follows the selections just changed
            // in other entries.
            for (int i = 0; i < cmcPropList.Count; i++)
            {
                if (cmcPropList[i].selectRet != null && cmcPropList[i].selectRet.Length > 0)
                {
                    lstKirikae.Items[i] = "◎" + (i+1).ToString() +"/"+ lstKirikae.Items.Count;
                }
                else
                {
                    lstKirikae.Items[i] = (i + 1).ToString() +"/"+ lstKirikae.Items.Count;
                }
            }


            this.prevSelected = new int[this.lstExp.SelectedIndices.Count];
            for (int i = 0; i < this.lstExp.SelectedIndices.Count; i++)
            {
                this.prevSelected[i] = lstExp.SelectedIndices[i];
            }

            // When results exist, lstVal is shown only if at least one selected row is not
            // excluded by NotShowKensaKekka; with no row selected it is hidden. The heights follow
            // the same 264 / 143 rule as in View.
            if (lstVal.Items.Count > 0)
            {
                bool bExistNotE3_1_3Item = false;
                for (int i = 0; i < this.lstExp.SelectedIndices.Count; i++)
                {
                    CmpExpElem selectedSingleExpElem = (CmpExpElem)lstExp.Items[lstExp.SelectedIndices[i]];
                    if (!SentakuCommentTbl.NotShowKensaKekka(selectedSingleExpElem.id3, selectedSingleExpElem.ncode))
                    {
                        bExistNotE3_1_3Item = true;
                        break;
                    }
                }
                if (bExistNotE3_1_3Item)
                {
                    labelVal.Visible = true;
                    lstVal.Visible = true;
                    this.rtKisaiYouryou.Height = 264-121;
                    this.lstKirikae.Height = 264-121;
                }
                else
                {
                    labelVal.Visible = false;
                    lstVal.Visible = false;
                    this.rtKisaiYouryou.Height = 264;
                    this.lstKirikae.Height = 264;
                }
            }

            // Copies the current result into the newly selected rows. It is skipped when lstVal is
            // hidden, or when this call was raised by lstVal_SelectedIndexChanged restoring the
            // selection.
            if (lstVal.Visible && !this.bValChanging)
            {
                lstVal_SelectedIndexChanged(sender, e);
            }

            bEvent = false;
            this.bValChanged = true;
            ChangeRadioButtonMsg();
        }

        /// <summary>
        /// The rbJidou text tells apart mode 2 (nothing selected, stop showing the window) and mode
        /// 1 (enter the selection automatically), matching the choice made in btnOK_Click.
        /// </summary>
        private void ChangeRadioButtonMsg()
        {
            if (IsNoSelect())
            {
                this.rbJidou.Text = "この診療項目については何も選択しないで次回以降このウィンドウを表示しない";
            }
            else
            {
                this.rbJidou.Text = "この選択された選択式コメントを次回からこのウィンドウを開かずに入力";
            }
        }

        /// <summary>
        /// Opens the comment editor on the row's current comment string. Only a changed result is
        /// stored, both as raw text and as a value string parsed by RecednTag; reassigning the item
        /// refreshes its display.
        /// </summary>
        private void lstExp_MouseDoubleClick(object sender, MouseEventArgs e)
        {
            int idx = lstExp.SelectedIndex;
            if (idx == -1)
            {
                return;
            }
            DRSINPCOLib.CComment comment = new DRSINPCOLib.CComment();
            string newComment0;
            string comment0;
            CmpExpElem cmpExpElem = (CmpExpElem)lstExp.Items[idx];
            comment0 = cmpExpElem.Make351CommentStr();
            comment.InputComment(comment0, out newComment0);
            if (newComment0 != comment0)
            {
                cmpExpElem.commentDrsInpco = newComment0;
                RecednTag tmpRec = new RecednTag(newComment0);
                cmpExpElem.valComment = tmpRec.ToValStr();
                lstExp.Items[idx] = cmpExpElem;
            }
            // Mono raises the second click's SelectedIndexChanged after this (Windows raises none): it must
            // neither toggle the row off nor apply lstVal over the edited value.
            bEvent = bValChanging = true;
            // BeginInvoke runs the reset only after the messages already queued, so both flags
            // stay true while the second click's events are handled.
            BeginInvoke((Action)(() => bEvent = bValChanging = false));
        }

        /// <summary>
        /// Closes without setting isOK.
        /// </summary>
        private void btnNoSentakuComment_Click(object sender, EventArgs e)
        {
            isNoComment = true;
            this.Close();
        }

        
        private void cbResDic_SelectedIndexChanged(object sender, EventArgs e)
        {
            
        }

        /// <summary>
        /// Passes the struct by reference so the control reads the paragraph format directly.
        /// </summary>
        [DllImport("User32.dll", CharSet = CharSet.Auto)]
        private static extern int SendMessage(IntPtr hwnd, Int32 msg, IntPtr wparam, ref PARAFORMAT2 pf2);

        /// <summary>
        /// The default sequential layout must match the native paragraph-format structure field for
        /// field. rgxTabs is marshalled inline as 32 ints, and cbSize comes from Marshal.SizeOf.
        /// </summary>
        public struct PARAFORMAT2
        {
            public UInt32 cbSize;
            public UInt32 dwMask;
            public Int16 wNumbering;
            public Int16 wReserved;
            public Int32 dxStartIndent;
            public Int32 dxRightIndent;
            public Int32 dxOffset;
            public Int16 wAlignment;
            public Int16 cTabCount;
            [MarshalAs(UnmanagedType.ByValArray, SizeConst = 32)]
            public Int32[] rgxTabs;
            public Int32 dySpaceBefore;
            public Int32 dySpaceAfter;
            public Int32 dyLineSpacing;
            public Int16 sStyle;
            public Byte bLineSpacingRule;
            public Byte bOutlineLevel;
            public Int16 wShadingWeight;
            public Int16 wShadingStyle;
            public Int16 wNumberingStart;
            public Int16 wNumberingStyle;
            public Int16 wNumberingTab;
            public Int16 wBorderSpace;
            public Int16 wBorderWidth;
            public Int16 wBorders;
        }

        /// <summary>
        /// Writes every entry with mode 0 without asking, then closes as OK.
        /// </summary>
        private void btnDefaultNext_Click(object sender, EventArgs e)
        {
            WriteResDicCore(0);
            this.isOK = true;
            this.Close();
        }

        private void lstExp_MouseClick(object sender, MouseEventArgs e)
        {
        }

        private void FormSelectKoumoku_Shown(object sender, EventArgs e)
        {

        }

        private void FormSelectKoumoku_Load(object sender, EventArgs e)
        {
            // (0,0) means the caller gave no position, so the designer's CenterParent placement
            // stays.
            if (location.X != 0 || location.Y != 0)
            {
                this.DesktopLocation = this.location;
            }
        }

        private void tsNoShowHojyo_Click(object sender, EventArgs e)
        {
            // The record is keyed by the KID of the entry in view. After a Yes the form closes
            // with isOK still false.
            int kid = this.cmcPropList[this.lstKirikae.SelectedIndex].KID;
            ResDicWrapper rdW;
            if (this.bNoShowRec)
            {
                if (MessageBox.Show("現在のユーザーで選択式コメントの入力補助ウィンドウを再び表示するようにします。よろしいですか？", "確認", MessageBoxButtons.YesNo) == System.Windows.Forms.DialogResult.Yes)
                {
                    rdW = new ResDicWrapper(rdCS, 0, 0, kid);
                    rdW.DeleteNoShowRec();
                    this.Close();
                }
            }
            else
            {
                if (MessageBox.Show("現在のユーザーで選択式コメントの入力補助ウィンドウを表示しないようにします。よろしいですか？", "確認", MessageBoxButtons.YesNo) == System.Windows.Forms.DialogResult.Yes)
                {
                    rdW = new ResDicWrapper(rdCS, 0, 0, kid);
                    rdW.WriteNoShowRec();
                    this.Close();
                }
            }
        }
        /// <summary>
        /// リッチテキストボックスの高さを算出
        /// </summary>
        /// <param name="targetRichTextBox"></param>
        /// <returns></returns>
        public int CalcHeight(RichTextBox targetRichTextBox)
        {
            // テキスト全体をスクリーン出力したときのサイズを取得
            System.Drawing.Size textAllSize
                = TextRenderer.MeasureText(targetRichTextBox.Text, targetRichTextBox.Font);

            //==== 最初の空でない行の高さを取得して、行数を掛ける
            string[] textString = targetRichTextBox.Text.Split(new char[] { '\r', '\n' });
            int zenkakuHeight = 0;
            foreach (string text in textString)
            {
                if (text.Length == 0)
                {
                    continue;
                }
                Size tmpSize = TextRenderer.MeasureText(text, this.rtKisaiYouryou.Font);
                zenkakuHeight = tmpSize.Height;
                break;
            }
            // GetLineFromCharIndex on the last character returns its zero-based line, so adding 1
            // gives the number of lines.
            int lineNum = targetRichTextBox.GetLineFromCharIndex(this.rtKisaiYouryou.Text.Length - 1) + 1;
            return zenkakuHeight * lineNum;
        }

        private void toolTip1_Popup(object sender, PopupEventArgs e)
        {

        }

        private void rbJidou_CheckedChanged(object sender, EventArgs e)
        {
            // Any change of radio button counts as a change to save. View also raises this when it
            // restores the buttons, which is why it keeps bPrevValChanged.
            this.bValChanged = true;
        }


        private void rbDef_CheckedChanged(object sender, EventArgs e)
        {
            // Same rule as rbJidou_CheckedChanged: any check change makes OK offer to save.
            this.bValChanged = true;
        }

    }
}
