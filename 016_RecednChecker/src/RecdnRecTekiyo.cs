/*
 * Parses one comma-separated detail line of kind SI, IY, TO or CO into fields, then checks it
 * against code masters and its neighbouring detail lines. The constructor fills the fields, links
 * the neighbouring raw lines and stores LocalNo. The checks use LocalNo as this record's index in
 * the RecDnInfo argument's TJRecords array, so that array must be filled before any check runs.
 * Checks look a code up by its first digit in recmaster_s, recmaster_y, recmaster_t or a related
 * master. They find a line's group by walking to the nearest line with recShinryoShikibetsu set.
 * Failures go through RecdnErrMSG.setcurrentMSG, and the check then returns false or a nonzero
 * code.
 */
namespace RecednChecker
{
    using System;
    using System.Collections.Generic;
    using System.Runtime.InteropServices;
    using System.Windows.Forms;

    /// <summary>
    /// The class is hidden from COM. ReceptNum and ShinryoDate are read by the checks but are not
    /// assigned by the constructor.
    /// </summary>
    [ComVisible(false)]
    public class RecdnRecTekiyo : RecDnInfo.RecdnRec
    {
        /// <summary>
        /// Null when the identification column is blank. The constructor turns Z1 to Z4 into 1 to 4
        /// and parses other values as integers. A line with this set starts a new group, and the
        /// checks walk back to that line.
        /// </summary>
        public int? recShinryoShikibetsu;
        /// <summary>
        /// Set only when the burden column is non-empty and not "0". Otherwise it stays null, and
        /// haveFuntanKubun returns false.
        /// </summary>
        public string FutanKubun;
        /// <summary>
        /// Stays 0 when the code column is blank or "0". Its leading digit picks the master: 1 for
        /// recmaster_s, 6 for recmaster_y and 7 for recmaster_t.
        /// </summary>
        public int Dencd;
        /// <summary>
        /// Read from column 4 of SI lines and null when that column is blank. CheckKizami and
        /// CheckTenTotal compare it with master columns 30 to 32.
        /// </summary>
        public int? Vol;
        /// <summary>
        /// Column 4 of IY and TO lines. CheckKingakuSyubetu treats "" as absent.
        /// </summary>
        public string Siyouryou;
        /// <summary>
        /// Null when the column is blank. A null int? formats as an empty string, so the checks
        /// write Ten.ToString().Length == 0 to mean the value is missing.
        /// </summary>
        public int? Ten;
        /// <summary>
        /// Parsed like Ten. getTenTime returns it as the second comma-separated element.
        /// </summary>
        public int? Times;
        /// <summary>
        /// The three comment-code slots come from columns 7, 9 and 11 on SI and IY lines and from
        /// columns 11, 13 and 15 on TO lines. On CO lines, column 3 fills only the first slot.
        /// </summary>
        public int? CommentCode1;
        public string CommentStr1;
        public int? CommentCode2;
        public string CommentStr2;
        public int? CommentCode3;
        public string CommentStr3;

        /// <summary>
        /// Tanni, Tanka, TokuteiKizaiName and NameOrSize come from columns 7 to 10 of TO lines.
        /// </summary>
        public int? Tanni;
        /// <summary>
        /// Kept as text. CheckTanka parses it with float.Parse when it is not "".
        /// </summary>
        public string Tanka;
        public string TokuteiKizaiName;
        public string NameOrSize;
        /// <summary>
        /// The line kind, which the checks compare with SI, IY and CO.
        /// </summary>
        public string RecShikibetsu;
        /// <summary>
        /// getReceptAll treats adjacent TJRecords entries with equal ReceptNum as one receipt.
        /// </summary>
        public int ReceptNum;
        /// <summary>
        /// CheckHoukatu compares this with fixed thresholds to choose which table of expected
        /// points applies.
        /// </summary>
        public int? ShinryoDate;
        /// <summary>
        /// True when the following record has a positive isTekiyo. The constructor sets 1 for a
        /// blank identification column and 2 otherwise, so a following record built by this
        /// constructor counts. A null NextRec throws.
        /// </summary>
        public bool isIchirenTail()
        {
            if (this.NextRec.isTekiyo > 0)
            {
                return true;
            }
            else return false;
        }
        /// <summary>
        /// True when this record and the next differ in isTekiyo. For example, a line with a blank
        /// identification (1) followed by a line that starts a new group (2) gives true.
        /// </summary>
        public bool isShinryoShikibetsuTail()
        {

            if (this.isTekiyo == this.NextRec.isTekiyo)
            {
                return false;
            }
            else
                return true;
        }

        /// <summary>
        /// Decides from the run of contiguous detail records around this one. Walking back, it
        /// notes whether an IY line with recShinryoShikibetsu 1 to 4 exists, and it keeps the first
        /// non-null recShinryoShikibetsu seen on the other lines. Unless that value is 80 the
        /// answer is false. With 80 it returns true if the backward walk found such an IY line;
        /// otherwise it searches forward from this record for one.
        /// </summary>
        public bool IsKariRecept()
        {
            RecDnInfo.RecdnRec recs = this;
            bool flg = false;
            string srs = null;
            RecDnInfo.RecdnRec recs2 = this;

            // recs starts at this record, so its own values take part. The walk stops at the first
            // record that is not a detail line.
            for (; recs != null; recs = recs.PrevRec)
            {
                if (recs is RecdnRecTekiyo)
                {
                    // The nested range tests accept 1 through 4, which includes the values the
                    // constructor makes from Z1 to Z4. A matching line skips the srs capture
                    // through continue.
                    if (((RecdnRecTekiyo)recs).RecShikibetsu == "IY" && ((RecdnRecTekiyo)recs).recShinryoShikibetsu != null)
                    {
                        if (((RecdnRecTekiyo)recs).recShinryoShikibetsu >= 1 && ((RecdnRecTekiyo)recs).recShinryoShikibetsu != null)
                        {
                            if (((RecdnRecTekiyo)recs).recShinryoShikibetsu <= 4 && ((RecdnRecTekiyo)recs).recShinryoShikibetsu != null)
                            {
                                flg = true;
                                continue;
                            }
                        }
                    }
                    if (((RecdnRecTekiyo)recs).recShinryoShikibetsu != null && srs == null)
                    {
                        srs = ((RecdnRecTekiyo)recs).recShinryoShikibetsu.ToString();
                    }
                }
                else break;
            }

            // srs is also null when no other line in the backward run had an identification, and
            // that case returns false as well.
            if (srs != "80")
            {
                return false;
            }

            if (flg == true)
            {
                return true;
            }

            // The forward walk starts again at this record and also stops at the first record that
            // is not a detail line.
            for (; recs2 != null; recs2 = recs2.NextRec)
            {
                if (recs2 is RecdnRecTekiyo)
                {
                    if (((RecdnRecTekiyo)recs2).RecShikibetsu == "IY" && ((RecdnRecTekiyo)recs2).recShinryoShikibetsu != null)
                    {
                        if (((RecdnRecTekiyo)recs2).recShinryoShikibetsu >= 1 && ((RecdnRecTekiyo)recs2).recShinryoShikibetsu != null)
                        {
                            if (((RecdnRecTekiyo)recs2).recShinryoShikibetsu <= 4 && ((RecdnRecTekiyo)recs2).recShinryoShikibetsu != null)
                            {
                                return true;
                            }
                        }
                    }
                }
                else break;
            }
            return false;
        }
        /// <summary>
        /// Returns 0 when the code is found in its primary master or its first digit is neither 1
        /// nor 6. Returns 1 when the code is missing there but present in the secondary master,
        /// which is recmaster_h for 1 and recmaster_i for 6. Returns 2 when the code is in neither
        /// master.
        /// </summary>
        public int ExistInMaster(RecDnInfo ri)
        {
            int ret = 0;
            if (this.Dencd.ToString().StartsWith("1"))
            {
                if (!ri.recmaster_s.MasterRec.ContainsKey(this.Dencd.ToString()))
                {
                    if (ri.recmaster_h.MasterRec.ContainsKey(this.Dencd.ToString()))
                    {
                        ret = 1;
                    }
                    else
                    {
                        ret = 2;
                    }
                }
            }
            else if (this.Dencd.ToString().StartsWith("6"))
            {
                if (!ri.recmaster_y.MasterRec.ContainsKey(this.Dencd.ToString()))
                {
                    if (ri.recmaster_i.MasterRec.ContainsKey(this.Dencd.ToString()))
                    {
                        ret = 1;
                    }
                    else
                    {
                        ret = 2;
                    }
                }
            }
            return ret;
        }

        /// <summary>
        /// False for null or "", which the constructor leaves when the burden column is blank or
        /// "0".
        /// </summary>
        public bool haveFuntanKubun()
        {
            if (string.IsNullOrEmpty(this.FutanKubun))
            {
                return false;
            }
            else
            {
                return true;
            }
        }

        /// <summary>
        /// Checks where points must appear in a group and whether this code is known. Results: 3 or
        /// 4 come from the master lookups, 1 means this line needs points or a count but lacks
        /// them, and 2 means points appear before the group's last line with no reason found for
        /// it. Later steps overwrite earlier ones, so a 3 or 4 can be replaced by 1 or 2. The
        /// matching message is set once at the end, and 0 sets none.
        /// </summary>
        public int checkTenPos(RecDnInfo ri, RecdnRecTekiyo nextTekiyo, RecDnInfo.RecdnMaster smas, RecDnInfo.RecdnMaster ymas, RecDnInfo.RecdnMaster hmas, RecDnInfo.RecdnMaster imas, RecDnInfo.RecdnMaster tmas)
        {
            int ret = 0;
            bool flg = false;
            // IsKari suppresses the missing-points result 1 in each branch below that tests it.
            bool IsKari = this.IsKariRecept();
            // When the following line has an isTekiyo of 0 or less, nothing is checked and ret
            // stays 0.
            if (nextTekiyo.isTekiyo > 0)
            {
                // Only the first digit is kept. Substring(0, 1) on a Dencd of 0 gives "0", which
                // matches no branch.
                string dencd1 = this.Dencd.ToString().Substring(0, 1);
                string dencd2 = nextTekiyo.Dencd.ToString().Substring(0, 1);
                string recShikibetsu1 = this.RecShikibetsu;
                string recShikibetsu2 = nextTekiyo.RecShikibetsu;
                if (recShikibetsu1 != null)
                {
                    // For 6 and 1 codes, a code missing from the primary master but present in the
                    // secondary one gives 3; a code missing from both gives 4.
                    if ((dencd1 == "6"))
                        if (!ymas.MasterRec.ContainsKey(this.Dencd.ToString()))
                        {
                            if (imas.MasterRec.ContainsKey(this.Dencd.ToString()))
                            {
                                ret = 3;
                            }
                            else
                            {
                                ret = 4;
                            }
                        }

                    if ((dencd1 == "1"))
                        if (!smas.MasterRec.ContainsKey(this.Dencd.ToString()))
                        {
                            if (hmas.MasterRec.ContainsKey(this.Dencd.ToString()))
                            {
                                ret = 3;
                            }
                            else
                            {
                                ret = 4;
                            }
                        }

                    // A 7 code gives 4 when tmas contains it.
                    if ((dencd1 == "7"))
                        if (tmas.MasterRec.ContainsKey(this.Dencd.ToString()))
                        {
                            ret = 4;
                        }

                    // This branch runs when the next line continues this group with a blank
                    // identification. If the kind changes and this line is not CO, or this is an
                    // IY code whose ymas column 10 is not "1", then Ten and Times are required
                    // here unless IsKari.
                    if (nextTekiyo.recShinryoShikibetsu == null)
                    {
                        if ((recShikibetsu1 != recShikibetsu2 && recShikibetsu1 != "CO"))
                        {
                            if ((this.Ten.ToString().Length == 0 || this.Times.ToString().Length == 0) && !IsKari)
                            {
                                ret = 1;
                            }
                        }
                        else if (recShikibetsu1 == "SI")
                        {
                        }
                        else if (recShikibetsu1 == "IY")
                        {
                            if (ymas.MasterRec.ContainsKey(this.Dencd.ToString()) && ymas.MasterRec[this.Dencd.ToString()][10] != "1" && (this.Ten.ToString().Length == 0 || this.Times.ToString().Length == 0) && !IsKari)
                            {
                                ret = 1;
                            }
                        }
                    }
                    else if (nextTekiyo.recShinryoShikibetsu != null)
                    {
                        // When the next line starts a new group, this line ends the group. Missing
                        // Ten or Times then gives 1, unless this is a CO line or IsKari.
                        if (((this.Ten.ToString().Length == 0 || this.Times.ToString().Length == 0)))
                        {
                            if ((recShikibetsu1 != "CO" && !IsKari))
                            {
                                ret = 1;
                            }
                        }
                    }

                    // && binds tighter than ||, so the inner test reads: Ten present, or Times
                    // present with IRRecords[0].date below 42405. The block applies only when ret
                    // is not 1, the next line is the same kind and the next line continues the
                    // group.
                    if ((ret != 1 && recShikibetsu1 == recShikibetsu2 && nextTekiyo.recShinryoShikibetsu == null && (this.Ten.ToString().Length != 0 || this.Times.ToString().Length != 0 && ri.IRRecords[0].date < 42405)))
                    {
                        // An SI line may carry points before the group ends when the next code's
                        // smas column 67 is 1, 3 or 5. The same holds when this identification is
                        // 11 to 14 or 97, when this code's column 10 is "4", or when
                        // identification 60 meets a different column 15 on the next code. Both
                        // codes are indexed without ContainsKey, so both must exist in smas.
                        if (recShikibetsu1 == "SI")
                        {
                            if (smas.MasterRec[nextTekiyo.Dencd.ToString()][67] == "1" || smas.MasterRec[nextTekiyo.Dencd.ToString()][67] == "3"
                                || smas.MasterRec[nextTekiyo.Dencd.ToString()][67] == "5")
                            {
                                flg = true;
                            }
                            else
                            {
                                if (this.recShinryoShikibetsu == 11 || this.recShinryoShikibetsu == 12 || this.recShinryoShikibetsu == 13 || this.recShinryoShikibetsu == 14
                                || smas.MasterRec[this.Dencd.ToString()][10] == "4")
                                {
                                    flg = true;
                                }
                                else if (this.recShinryoShikibetsu == 97)
                                {
                                    flg = true;
                                }
                                else if ((this.recShinryoShikibetsu == 60) && (smas.MasterRec[this.Dencd.ToString()][15] != smas.MasterRec[nextTekiyo.Dencd.ToString()][15]))
                                {
                                    flg = true;
                                }
                            }
                        }
                        else if (recShikibetsu1 == "IY")
                        {
                            flg = true;
                        }

                        if (!flg)
                        {
                            ret = 2;
                        }
                    }
                }
            }
            switch (ret)
            {
                case 1:
                    ri.RecdnErrMSG.setcurrentMSG(RecdnInfoMSG.recdnInfo_checkTenPos_1);
                    break;

                case 2:
                    ri.RecdnErrMSG.setcurrentMSG(RecdnInfoMSG.recdnInfo_checkTenPos_2);
                    break;
                case 3:
                    ri.RecdnErrMSG.setcurrentMSG(RecdnInfoMSG.recdnInfo_checkTenPos_3);
                    break;

                case 4:
                    ri.RecdnErrMSG.setcurrentMSG(RecdnInfoMSG.recdnInfo_checkTenPos_4);
                    break;
            }
            return ret;
        }

        /// <summary>
        /// Returns true for lines that are not CO. A CO line passes when the previous line lacks
        /// Ten or Times, and for CO lines prevTekiyo must not be null.
        /// </summary>
        public bool checkCOPos(RecDnInfo ri, RecdnRecTekiyo prevTekiyo, RecdnRecTekiyo nextTekiyo)
        {
            bool ret = true;
            if (this.RecShikibetsu == "CO")
            {
                ret = false;
                if (prevTekiyo.Ten.ToString().Length == 0 ||
                    prevTekiyo.Times.ToString().Length == 0)
                {
                    ret = true;
                }
                if (nextTekiyo.recShinryoShikibetsu == null)
                {
                    if (prevTekiyo.Ten.ToString().Length == 0 ||
                        prevTekiyo.Times.ToString().Length == 0)
                    {
                        ret = true;
                    }
                }
            }
            // Only a failing CO line registers the message.
            if (!ret)
            {
                ri.RecdnErrMSG.setcurrentMSG(RecdnInfoMSG.recdnInfo_checkCOPos_0);
            }
            return ret;
        }
        /// <summary>
        /// Return codes: 1 for a code only in hmas, 2 for a different group, 3 for the same or
        /// out-of-order position group, 4 for this or the previous code not in the master, 5 for a column-67
        /// value of 7 with points.
        /// </summary>
        public int isCorrectRelation(RecDnInfo ri, RecdnRecTekiyo prevTekiyo, RecDnInfo.RecdnMaster master, RecdnRecTekiyo[] TJRecords, RecDnInfo.RecdnMaster hmas)
        {
            int ret = 0;
            bool flg;
            // Codes that do not start with 1 return 0 and set no message.
            if (this.Dencd.ToString().StartsWith("1"))
            {
                flg = true;
                // goto Er jumps straight to the message dispatch, so the later tests are skipped.
                if (!master.MasterRec.ContainsKey(this.Dencd.ToString()))
                {
                    flg = false;
                    if (hmas.MasterRec.ContainsKey(this.Dencd.ToString()))
                    {
                        ret = 1;
                        goto Er;
                    }
                    ret = 4;
                    goto Er;
                }

                // Column 67 values 1, 3 and 5 accept the line whatever the previous code is.
                if (master.MasterRec[this.Dencd.ToString()][67] == "1"
                     || master.MasterRec[this.Dencd.ToString()][67] == "3"
                     || master.MasterRec[this.Dencd.ToString()][67] == "5")
                {
                    ret = 0;
                }
                else if (master.MasterRec[this.Dencd.ToString()][67] == "7" &&
                        this.recShinryoShikibetsu != null && this.Ten != null)
                {
                    ret = 5;
                }

                else if (prevTekiyo.Dencd.ToString().StartsWith("1"))
                {

                    // flg turns false when the previous code is missing from the master, which
                    // leads to 4 below.
                    if (!master.MasterRec.ContainsKey(prevTekiyo.Dencd.ToString())) flg = false;
                    if (flg)
                    {
                        // For the same nonzero column 37 group, the first characters of column 38
                        // are compared. Equal characters give 3 unless column 84 is "L" and column
                        // 91 is "008". A character smaller than the previous line's gives 3 when
                        // either code has column 10 of 5 or 6. Example: this "2" after a previous
                        // "3", with this column 10 at "5", gives 3.
                        if ((master.MasterRec[this.Dencd.ToString()][37] == master.MasterRec[prevTekiyo.Dencd.ToString()][37])
                        && (master.MasterRec[this.Dencd.ToString()][37] != "0"))
                        {
                            ret = 0;
                            char thisBui = master.MasterRec[this.Dencd.ToString()][38][0];
                            char prevBui = master.MasterRec[prevTekiyo.Dencd.ToString()][38][0];
                            if (thisBui == prevBui)
                            {
                                if (master.MasterRec[this.Dencd.ToString()][84] != "L" ||
                                        master.MasterRec[this.Dencd.ToString()][91] != "008")
                                {
                                    ret = 3;
                                    goto Er;
                                }
                            }
                            // int.Parse throws on a blank or non-numeric column 10.
                            int thisSoushi = int.Parse(master.MasterRec[this.Dencd.ToString()][10]);
                            int prevSoushi = int.Parse(master.MasterRec[prevTekiyo.Dencd.ToString()][10]);

                            if (thisBui < prevBui)
                            {
                                if (thisSoushi == 5 || thisSoushi == 6
                                        || prevSoushi == 5 || prevSoushi == 6)
                                {
                                    ret = 3;
                                }
                            }
                        }
                        else if (master.MasterRec[this.Dencd.ToString()][37] != "0" &&
                                    master.MasterRec[this.Dencd.ToString()][37] != "0")
                        {
                            // Different groups give 2 when this code's column 37 is not "0".
                            ret = 2;
                        }
                    }
                    else
                    {
                        ret = 4;
                    }
                }
            }
        Er:
            switch (ret)
            {
                case 1:
                    ri.RecdnErrMSG.setcurrentMSG(RecdnInfoMSG.recdnInfo_isCorrectRelation_1);
                    break;
                case 2:
                    ri.RecdnErrMSG.setcurrentMSG(RecdnInfoMSG.recdnInfo_isCorrectRelation_2);
                    break;
                case 3:
                    ri.RecdnErrMSG.setcurrentMSG(RecdnInfoMSG.recdnInfo_isCorrectRelation_3);
                    break;
                case 4:
                    ri.RecdnErrMSG.setcurrentMSG(RecdnInfoMSG.recdnInfo_isCorrectRelation_4);
                    break;
                case 5:
                    ri.RecdnErrMSG.setcurrentMSG(RecdnInfoMSG.recdnInfo_isCorrectRelation_5);
                    break;
            }
            return ret;
        }
        /// <summary>
        /// Runs only from a line whose recShinryoShikibetsu is set, and scans that line plus the
        /// following lines with a blank identification. It flags a base line with smas column 67
        /// "1" and column 15 "0" when another such line follows before any line carries points. A
        /// flagged code goes into chk1 when the group identification is 11 to 14. Otherwise it goes
        /// into chk2 when the pending line had column 10 of 4.
        /// </summary>
        public bool CheckKihonTenPos(RecDnInfo ri)
        {
            bool ret = true;
            int lnum = LocalNo;
            int ten_syu;
            string chk1 = "";
            string chk2 = "";
            int chk_dencd = 0;
            int ken_dencd;
            string derrmsg = "";
            bool isKizami_yesno = true;
            // Here derrmsg holds the identification as text for the 11 to 14 test; it is not a
            // message.
            if (ri.TJRecords[lnum].recShinryoShikibetsu != null)
            {
                int i_memo = lnum;
                derrmsg = ri.TJRecords[i_memo].recShinryoShikibetsu.ToString();
                // i_memo lets the first iteration pass even though that line's identification is
                // set. The loop ends at the next line with the identification set, or at the array
                // end.
                for (; ((lnum < ri.TJRecords.Length) && ((ri.TJRecords[lnum].recShinryoShikibetsu == null) || (i_memo == lnum))); lnum++)
                {
                    if (ri.TJRecords[lnum].Dencd.ToString().StartsWith("1"))
                    {
                        if (ri.recmaster_s.MasterRec.ContainsKey(ri.TJRecords[lnum].Dencd.ToString()))
                        {

                            string[] master_rec = ri.recmaster_s.MasterRec[ri.TJRecords[lnum].Dencd.ToString()];
                            ten_syu = int.Parse(master_rec[10]);
                            ken_dencd = int.Parse(master_rec[15]);
                            if (ken_dencd == 0)
                            {
                                // Example in group 11: A has column 67 "1" and no points, then B
                                // has column 67 "1". At B, chk_dencd is A, so chk1 becomes "A,"
                                // and B becomes the pending line.
                                if (master_rec[67] == "1")
                                {
                                    if ((derrmsg == "11") || (derrmsg == "12") || (derrmsg == "13") || (derrmsg == "14"))
                                    {
                                        if (chk_dencd != 0)
                                        {
                                            chk1 = chk1 + chk_dencd + ",";
                                        }
                                    }
                                    else if (isKizami_yesno != true)
                                    {
                                        if (chk_dencd != 0)
                                        {
                                            chk2 = chk2 + chk_dencd + "（点数識別４）,";
                                        }
                                    }
                                    if (ten_syu == 4)
                                    {
                                        isKizami_yesno = false;
                                    }
                                    chk_dencd = ri.TJRecords[lnum].Dencd;
                                }
                                // A line with points clears the pending base line, including a
                                // base line that carries its own points. So a base line followed
                                // by its points before the next base line passes.
                                if (ri.TJRecords[lnum].Ten != null)
                                {
                                    chk_dencd = 0;
                                    isKizami_yesno = true;
                                }
                            }
                        }
                    }
                }
                // The trailing comma is trimmed before the list is wrapped in the message prefix.
                if (chk1 != "")
                {
                    chk1 = "電算コード:[" + chk1.TrimEnd(new char[] { ',' }) + "]";
                    ri.RecdnErrMSG.setcurrentMSG(RecdnInfoMSG.recdnInfo_CheckKihonTenPos_1, chk1);
                    ret = false;
                }
                if (chk2 != "")
                {
                    chk2 = "電算コード:[" + chk2.TrimEnd(new char[] { ',' }) + "]";
                    ri.RecdnErrMSG.setcurrentMSG(RecdnInfoMSG.recdnInfo_CheckKihonTenPos_2, chk2);
                    ret = false;
                }
            }
            return ret;
        }

        /// <summary>
        /// For each stretch of the group that ends at a line with Ten, recomputes the points from
        /// smas columns and compares the rounded total with that Ten. tTen is the running total and
        /// tTen2 the part from codes whose column 61 is "0". subTen is the extra added by
        /// percentage codes with column 67 "9". subjectTen holds subtotals keyed by the codes in
        /// columns 101 and 104. Mismatches are listed as code(written,computed).
        /// </summary>
        public bool CheckTenTotal(RecDnInfo ri)
        {
            bool ret = true;
            int lnum = LocalNo;
            int ten_syu;
            double tTen = 0;
            double tTen2 = 0;
            Dictionary<int, double> subjectTen = new Dictionary<int, double>();
            int int_Ten = 0;
            string chk_errmsg = "";
            int ken_dencd;
            bool isKizami = false;
            double subTen = 0;
            bool IsKari = false;
            if (ri.TJRecords[lnum].recShinryoShikibetsu != null)
            {
                int i_memo = lnum;
                for (; ((lnum < ri.TJRecords.Length) && ((ri.TJRecords[lnum].recShinryoShikibetsu == null) || (i_memo == lnum))); lnum++)
                {
                    if (ri.TJRecords[lnum].Dencd.ToString().StartsWith("1"))
                    {
                        if (ri.recmaster_s.MasterRec.ContainsKey(ri.TJRecords[lnum].Dencd.ToString()))
                        {

                            string[] master_rec = ri.recmaster_s.MasterRec[ri.TJRecords[lnum].Dencd.ToString()];
                            IsKari = false;
                            // Column 61 "0" marks codes whose points also go into tTen2, the base
                            // that percentage codes with column 67 "9" use.
                            if (master_rec[61] == "0")
                            {
                                IsKari = true;
                            }

                            bool sux = false;

                            // sux and isKizami keep a line out of the mismatch list. sux is
                            // decided per line, while isKizami stays set until the next line with
                            // Ten.
                            if (master_rec[84] == "L" && master_rec[91] == "008")
                            {
                                sux = true;
                            }
                            if (master_rec[2] == "150327710" || master_rec[2] == "150327810")
                            {
                                isKizami = true;
                            }
                            int kizami_yesno = int.Parse(master_rec[29]);
                            ten_syu = int.Parse(master_rec[10]);
                            float master_ten = float.Parse(master_rec[11]);
                            ken_dencd = int.Parse(master_rec[15]);
                            // Codes whose column 15 is not 0 are skipped entirely, including the
                            // comparison and the reset at SS.
                            if (ken_dencd == 0)
                            {
                                if (kizami_yesno == 1 && ri.TJRecords[lnum].Vol != null)
                                {
                                    int range = 0;
                                    // With columns 30 = 10, 31 = 30 and 32 = 5: Vol 5 is range 1,
                                    // Vol 8 is range 2, Vol 25 is range 3 and Vol 40 is range 4.
                                    if (ri.TJRecords[lnum].Vol <= int.Parse(master_rec[30]) - int.Parse(master_rec[32]))
                                    {
                                        range = 1;
                                    }
                                    else if (ri.TJRecords[lnum].Vol <= int.Parse(master_rec[30]))
                                    {
                                        range = 2;
                                    }
                                    else if (ri.TJRecords[lnum].Vol <= int.Parse(master_rec[31]))
                                    {
                                        range = 3;
                                    }
                                    else if (ri.TJRecords[lnum].Vol > int.Parse(master_rec[31]))
                                    {
                                        range = 4;
                                    }
                                    // Range 1 with column 34 of 2 or 3 adds nothing and goes
                                    // straight to the comparison.
                                    if ((range == 1) && ((int.Parse(master_rec[34]) == 2) || (int.Parse(master_rec[34]) == 3)))
                                    {
                                        goto SS;
                                    }

                                    double iTen = 0;
                                    if (range == 1 || range == 2)
                                    {
                                        iTen = master_ten;
                                    }
                                    else if (range == 4 && (int.Parse(master_rec[34]) == 1 ||
                                                        int.Parse(master_rec[34]) == 3))
                                    {
                                        // Range 4 with column 34 of 1 or 3 caps the volume at
                                        // column 31. With column 11 = 100, 30 = 10, 31 = 30, 32 =
                                        // 5 and 33 = 20, the result is 100 + ceil(20 / 5) * 20 =
                                        // 180 for any volume above 30.
                                        iTen = Math.Round(double.Parse(master_rec[11]) +
                                                Math.Ceiling((double.Parse(master_rec[31]) - double.Parse(master_rec[30])) /
                                                 double.Parse(master_rec[32])) * double.Parse(master_rec[33]),
                                                     0, MidpointRounding.AwayFromZero);
                                    }
                                    else
                                    {
                                        // Range 3, and range 4 without the cap, use the actual
                                        // volume. With the same columns, Vol 25 gives 100 +
                                        // ceil(15 / 5) * 20 = 160, rounded away from zero.
                                        iTen = Math.Round(double.Parse(master_rec[11]) +
                                                Math.Ceiling((double.Parse(ri.TJRecords[lnum].Vol.Value.ToString()) -
                                                      double.Parse(master_rec[30])) /
                                                 double.Parse(master_rec[32])) * double.Parse(master_rec[33]),
                                                     0, MidpointRounding.AwayFromZero);
                                    }
                                    tTen = tTen + iTen;
                                    if (IsKari == true)
                                    {
                                        tTen2 = tTen2 + iTen;
                                    }
                                    // Each amount is also added under the codes in columns 101 and
                                    // 104. A later percentage code matching one of those keys can
                                    // then apply to just that part.
                                    int oyakoubui = int.Parse(master_rec[101]);
                                    if (oyakoubui != 0)
                                    {
                                        if (subjectTen.ContainsKey(oyakoubui))
                                        {
                                            subjectTen[oyakoubui] = subjectTen[oyakoubui] + iTen;
                                        }
                                        else
                                        {
                                            subjectTen[oyakoubui] = iTen;
                                        }
                                    }
                                    int imouth = int.Parse(master_rec[104]);
                                    if (imouth != 0)
                                    {
                                        if (subjectTen.ContainsKey(imouth))
                                        {
                                            subjectTen[imouth] = subjectTen[imouth] + iTen;
                                        }
                                        else
                                        {
                                            subjectTen[imouth] = iTen;
                                        }
                                    }
                                }
                                else
                                {
                                    // Point types 1, 3 and 4 add column 11, and type 8 subtracts
                                    // it.
                                    if ((ten_syu == 3) || (ten_syu == 4) || (ten_syu == 1))
                                    {
                                        tTen = tTen + master_ten;
                                        if (IsKari == true)
                                        {
                                            tTen2 = tTen2 + master_ten;
                                        }
                                        int oyakoubui = int.Parse(master_rec[101]);
                                        if (oyakoubui != 0)
                                        {
                                            if (subjectTen.ContainsKey(oyakoubui))
                                            {
                                                subjectTen[oyakoubui] = subjectTen[oyakoubui] + master_ten;
                                            }
                                            else
                                            {
                                                subjectTen[oyakoubui] = master_ten;
                                            }
                                        }

                                        int imouth = int.Parse(master_rec[104]);
                                        if (imouth != 0)
                                        {
                                            if (subjectTen.ContainsKey(imouth))
                                            {
                                                subjectTen[imouth] = subjectTen[imouth] + master_ten;
                                            }
                                            else
                                            {
                                                subjectTen[imouth] = master_ten;
                                            }
                                        }
                                    }
                                    if (ten_syu == 8)
                                    {
                                        tTen = tTen - master_ten;
                                        if (IsKari == true)
                                        {
                                            tTen2 = tTen2 - master_ten;
                                        }
                                    }
                                    // Type 5 is a percentage increase with column 11 as the
                                    // percent. Column 67 "9" adds that percent of tTen2 to subTen.
                                    // A code found as a subjectTen key adds the percent of its own
                                    // subtotal and zeroes that subtotal. Otherwise tTen and every
                                    // subtotal grow by the percent. Example: tTen 300 with 20
                                    // percent gives 360.
                                    if (ten_syu == 5)
                                    {
                                        if (master_rec[67] == "9")
                                        {
                                            subTen = subTen + tTen2 * master_ten / 100;
                                        }
                                        else if (subjectTen.ContainsKey(ri.TJRecords[lnum].Dencd))
                                        {
                                            tTen = tTen + subjectTen[ri.TJRecords[lnum].Dencd] * master_ten / 100;
                                            subjectTen[ri.TJRecords[lnum].Dencd] = 0;
                                        }
                                        else
                                        {
                                            tTen = tTen * (100 + master_ten) / 100;
                                            List<int> keys = new List<int>(subjectTen.Keys);
                                            foreach (int key in keys)
                                            {
                                                subjectTen[key] = subjectTen[key] * (100 + master_ten) / 100;
                                            }
                                        }
                                    }
                                    // Type 6 is a reduction. tTen plus subTen is cut by the
                                    // percent, and subTen is folded in and cleared. Example: 360
                                    // with subTen 0 and 10 percent gives 324.
                                    if (ten_syu == 6)
                                    {
                                        tTen = (tTen + subTen) * (100 - master_ten) / 100;
                                        subTen = 0;
                                        List<int> keys = new List<int>(subjectTen.Keys);
                                        foreach (int key in keys)
                                        {
                                            subjectTen[key] = subjectTen[key] * (100 - master_ten) / 100;
                                        }
                                    }
                                }

                            // The total is rounded away from zero, so 323.5 becomes 324. It is
                            // compared only on lines that carry Ten, which then reset tTen, subTen
                            // and isKizami.
                            SS:
                                int_Ten = (int)Math.Round(tTen + subTen, MidpointRounding.AwayFromZero);

                                if (ri.TJRecords[lnum].Ten != null)
                                {
                                    if ((ri.TJRecords[lnum].Ten != int_Ten))
                                    {
                                        if (!sux && !isKizami)
                                        {
                                            chk_errmsg = chk_errmsg + ri.TJRecords[lnum].Dencd.ToString() +
                                                         "(" + ri.TJRecords[lnum].Ten.ToString() + "," + int_Ten + "),";
                                        }
                                    }
                                    tTen = 0;
                                    subTen = 0;
                                    isKizami = false;
                                }
                            }
                        }
                    }
                }

                // The list is passed with the message, minus its trailing comma.
                if (chk_errmsg != "")
                {
                    chk_errmsg = chk_errmsg.TrimEnd(new char[] { ',' });
                    ri.RecdnErrMSG.setcurrentMSG(RecdnInfoMSG.recdnInfo_CheckTenTotal_0, chk_errmsg);
                    ret = false;
                }
            }
            return ret;
        }

        /// <summary>
        /// Finds the nearest RE entry in AllRecords by stepping back by index from LineNo, and uses
        /// the RERecords entry with the same LineNo. A non-null nyuinDate marks an inpatient stay.
        /// Index 0 is not examined, and an RE entry with no matching RERecords entry is passed
        /// over.
        /// </summary>
        public bool CheckNyuuin(RecDnInfo ri)
        {
            bool ret = true;
            string errmsg = "";
            if (this.Dencd.ToString().StartsWith("1"))
            {
                bool nyuuin = false;
                for (int i = LineNo; i > 0; i--)
                {
                    if (ri.AllRecords[i] == "RE")
                    {
                        bool found = false;
                        for (long j = 0; j < ri.RERecords.Length; j++)
                        {
                            if (ri.RERecords[j].LineNo == i)
                            {
                                if (ri.RERecords[j].nyuinDate == null)
                                {
                                    nyuuin = false;
                                }
                                else
                                {
                                    nyuuin = true;
                                }
                                found = true;
                                break;
                            }
                        }
                        if (found)
                        {
                            break;
                        }
                    }
                }

                // Column 12 "2" conflicts with an inpatient stay and "1" conflicts with an
                // outpatient one. Codes missing from recmaster_s pass.
                if (ri.recmaster_s.MasterRec.ContainsKey(this.Dencd.ToString()))
                {
                    string[] mas = ri.recmaster_s.MasterRec[this.Dencd.ToString()];
                    if (nyuuin)
                    {
                        if (mas[12] == "2")
                        {
                            ret = false;
                        }
                    }
                    else
                    {
                        if (mas[12] == "1")
                        {
                            ret = false;
                        }
                    }
                }
            }

            // The message is set before returning, whatever the result is.
            ri.RecdnErrMSG.setcurrentMSG(RecdnInfoMSG.recdnInfo_CheckNyuuin_0, errmsg);
            return ret;
        }
        /// <summary>
        /// Applies to codes starting with 7 that are found in recmaster_t. Column 10 of 1, 2 or 4
        /// together with column 7 "0" requires Tanni, and column 10 "5" forbids it. Each failure
        /// sets its own message.
        /// </summary>
        public bool CheckTanniCode(RecDnInfo ri)
        {
            bool ret = true;
            string errmsg = "";
            if (this.Dencd.ToString().StartsWith("7"))
            {
                if (ri.recmaster_t.MasterRec.ContainsKey(this.Dencd.ToString()))
                {
                    string[] tmas = ri.recmaster_t.MasterRec[this.Dencd.ToString()];
                    if (tmas[10] == "1" || tmas[10] == "2" || tmas[10] == "4")
                    {
                        if (tmas[7] == "0" && this.Tanni == null)
                        {
                            ri.RecdnErrMSG.setcurrentMSG(RecdnInfoMSG.recdnInfo_CheckTanni_1, errmsg);
                            ret = false;
                        }
                    }
                    if (tmas[10] == "5")
                    {
                        if (this.Tanni != null)
                        {
                            ret = false;
                            ri.RecdnErrMSG.setcurrentMSG(RecdnInfoMSG.recdnInfo_CheckTanni_3, errmsg);
                        }
                    }
                }
            }
            return ret;
        }
        /// <summary>
        /// For codes starting with 7 in recmaster_t, checks Tanka against columns 10 and 11.
        /// Emptiness is tested as equality with "", so a null Tanka counts as present.
        /// </summary>
        public bool CheckTanka(RecDnInfo ri)
        {
            bool ret = true;
            string errmsg = "";
            if (this.Dencd.ToString().StartsWith("7"))
            {
                if (ri.recmaster_t.MasterRec.ContainsKey(this.Dencd.ToString()))
                {
                    string[] tmas = ri.recmaster_t.MasterRec[this.Dencd.ToString()];
                    // Column 10 "2" requires a value.
                    if (tmas[10] == "2" && this.Tanka == "")
                    {
                        ri.RecdnErrMSG.setcurrentMSG(RecdnInfoMSG.recdnInfo_CheckTanka_1, errmsg);
                        ret = false;
                    }

                    if (tmas[10] == "1")
                    {
                        // For the eight listed codes the value is required and must not exceed
                        // column 11; for example, column 11 "500" accepts 450 and rejects 600.
                        // Other column 10 "1" codes must equal column 11 when a value is given,
                        // and that message shows both values.
                        if (this.Dencd.ToString() == "739200000" ||
                            this.Dencd.ToString() == "739210000" ||
                            this.Dencd.ToString() == "739220000" ||
                            this.Dencd.ToString() == "739230000" ||
                            this.Dencd.ToString() == "739240000" ||
                            this.Dencd.ToString() == "739250000" ||
                            this.Dencd.ToString() == "739260000" ||
                            this.Dencd.ToString() == "739270000")
                        {
                            if (this.Tanka == "")
                            {
                                ri.RecdnErrMSG.setcurrentMSG(RecdnInfoMSG.recdnInfo_CheckTanka_2, errmsg);
                                ret = false;
                            }
                            else if (float.Parse(this.Tanka) > float.Parse(tmas[11]))
                            {
                                ri.RecdnErrMSG.setcurrentMSG(RecdnInfoMSG.recdnInfo_CheckTanka_3, errmsg);
                                ret = false;
                            }
                        }
                        else if (this.Tanka != "" && float.Parse(tmas[11]) != float.Parse(this.Tanka))
                        {
                            errmsg = "マスタの単価:" + tmas[11] + ",出力されている単価:" + this.Tanka;
                            ri.RecdnErrMSG.setcurrentMSG(RecdnInfoMSG.recdnInfo_CheckTanka_4, errmsg);
                            ret = false;
                        }
                    }
                    // Column 10 "5" or "9" forbids a value.
                    if (tmas[10] == "5" || tmas[10] == "9")
                    {
                        if (this.Tanka != "")
                        {
                            ret = false;
                            ri.RecdnErrMSG.setcurrentMSG(RecdnInfoMSG.recdnInfo_CheckTanka_5, errmsg);
                        }
                    }
                }
            }
            return ret;
        }
        /// <summary>
        /// Checks Siyouryou against column 10. For 6 codes in recmaster_y it is required for "1"
        /// and forbidden otherwise. For 7 codes in recmaster_t it is required for 1, 2, 4 and 9 and
        /// forbidden for 5. The same two messages serve both masters.
        /// </summary>
        public bool CheckKingakuSyubetu(RecDnInfo ri)
        {
            bool ret = true;
            string errmsg = "";
            if (this.Dencd.ToString().StartsWith("6"))
            {
                if (ri.recmaster_y.MasterRec.ContainsKey(this.Dencd.ToString()))
                {
                    string[] ymas = ri.recmaster_y.MasterRec[this.Dencd.ToString()];
                    if (ymas[10] == "1" && this.Siyouryou == "")
                    {
                        ri.RecdnErrMSG.setcurrentMSG(RecdnInfoMSG.recdnInfo_CheckKingakuSyubetu_1, errmsg);
                        ret = false;
                    }

                    if (ymas[10] != "1" && this.Siyouryou != "")
                    {
                        ri.RecdnErrMSG.setcurrentMSG(RecdnInfoMSG.recdnInfo_CheckKingakuSyubetu_2, errmsg);
                        ret = false;
                    }
                }
            }

            if (this.Dencd.ToString().StartsWith("7"))
            {
                if (ri.recmaster_t.MasterRec.ContainsKey(this.Dencd.ToString()))
                {
                    string[] tmas = ri.recmaster_t.MasterRec[this.Dencd.ToString()];
                    if (tmas[10] == "1" || tmas[10] == "2" || tmas[10] == "4" || tmas[10] == "9")
                    {
                        if (this.Siyouryou == "")
                        {
                            ri.RecdnErrMSG.setcurrentMSG(RecdnInfoMSG.recdnInfo_CheckKingakuSyubetu_1, errmsg);
                            ret = false;
                        }
                    }
                    if (tmas[10] == "5")
                    {
                        if (this.Siyouryou != "")
                        {
                            ri.RecdnErrMSG.setcurrentMSG(RecdnInfoMSG.recdnInfo_CheckKingakuSyubetu_2, errmsg);
                            ret = false;
                        }
                    }
                }
            }
            return ret;
        }
        /// <summary>
        /// BorS is quoted in the message. Column 18 "1" fails with BorS "0", and "2" fails with
        /// "1". Other combinations, and codes absent from recmaster_s, pass.
        /// </summary>
        public bool CheckByoinShinryo(RecDnInfo ri, string BorS)
        {
            bool ret = true;
            if (this.Dencd.ToString().StartsWith("1"))
            {
                if (ri.recmaster_s.MasterRec.ContainsKey(this.Dencd.ToString()))
                {
                    string[] mas = ri.recmaster_s.MasterRec[this.Dencd.ToString()];
                    if (mas[18] == "1" && BorS == "0")
                    {
                        ret = false;
                        string errmsg = " drs.ini byouin_or_shinryou=" + BorS;
                        ri.RecdnErrMSG.setcurrentMSG(RecdnInfoMSG.recdnInfo_CheckByoinShinryo_0, errmsg);
                    }
                    else if (mas[18] == "2" && BorS == "1")
                    {
                        ret = false;
                        string errmsg = " drs.ini byouin_or_shinryou=" + BorS;
                        ri.RecdnErrMSG.setcurrentMSG(RecdnInfoMSG.recdnInfo_CheckByoinShinryo_0, errmsg);
                    }

                }

            }
            return ret;
        }
        /// <summary>
        /// For SI lines, checks the volume against column 29 and recomputes the points of this
        /// line's stretch, the run of SI lines ending at the first line with Ten. Results: 1 means
        /// no volume where column 29 is "1". 2 means a volume in band 1 with column 34 of 2 or 3. 4
        /// means the sum differs from the last line's Ten. 5 means a volume where column 29 is "0".
        /// The code is indexed without ContainsKey.
        /// </summary>
        public int CheckKizami(RecDnInfo ri)
        {
            int ret = 0;
            string derrmsg = "";
            int status = 0;
            if (this.RecShikibetsu == "SI")
            {
                string[] mas = ri.recmaster_s.MasterRec[this.Dencd.ToString()];
                bool sux = false;
                bool isHinode = false; 
                if (mas[84] == "L" && mas[91] == "008")
                {
                    sux = true;
                }
                if (mas[2] == "150327710" || mas[2] == "150327810")
                {
                    isHinode = true;
                }
                if (mas[29] == "1")
                {
                    if (this.Vol == null)
                    {
                        ret = 1;
                    }
                    else
                    {
                        // The bands match CheckTenTotal: at most column 30 minus column 32, at
                        // most column 30, at most column 31, and above column 31.
                        if (this.Vol <= int.Parse(mas[30]) - int.Parse(mas[32]))
                        {
                            status = 1;
                        }
                        else if (this.Vol <= int.Parse(mas[30]))
                        {
                            status = 2;
                        }
                        else if (this.Vol <= int.Parse(mas[31]))
                        {
                            status = 3;
                        }
                        else if (this.Vol > int.Parse(mas[31]))
                        {
                            status = 4;
                        }
                        if ((status == 1) && ((int.Parse(mas[34]) == 2) || (int.Parse(mas[34]) == 3)))
                        {
                            ret = 2;
                            goto Er;
                        }

                        long firstOfIchirenStartPosition;
                        long firstOfIchirenEndPosition;
                        if (ri.TJRecords[LocalNo].Ten != null)
                        {
                            firstOfIchirenStartPosition = LocalNo;
                            firstOfIchirenEndPosition = LocalNo;
                            while ((ri.TJRecords[firstOfIchirenStartPosition].RecShikibetsu == "SI") &&
                                (firstOfIchirenStartPosition == LocalNo || ri.TJRecords[firstOfIchirenStartPosition].Ten == null))
                            {
                                firstOfIchirenStartPosition--;
                                // Stepping below index 0 breaks out, and the +1 below brings the
                                // start back to 0.
                                if (firstOfIchirenStartPosition < 0)
                                {
                                    break;
                                }
                            }
                            firstOfIchirenStartPosition = firstOfIchirenStartPosition + 1;
                        }
                        else
                        {
                            // Without Ten here, the start is found the same way. The end then
                            // moves forward over SI lines without Ten, up to the first line that
                            // has Ten or is not SI.
                            firstOfIchirenStartPosition = LocalNo;
                            while ((ri.TJRecords[firstOfIchirenStartPosition].RecShikibetsu == "SI") &&  
                                        (ri.TJRecords[firstOfIchirenStartPosition].Ten == null))
                            {
                                firstOfIchirenStartPosition--;
                                if (firstOfIchirenStartPosition < 0)
                                {
                                    break;
                                }
                            }
                            firstOfIchirenStartPosition = firstOfIchirenStartPosition + 1;
                            firstOfIchirenEndPosition = LocalNo;
                            for (; ((ri.TJRecords[firstOfIchirenEndPosition].RecShikibetsu == "SI") &&
                                        (ri.TJRecords[firstOfIchirenEndPosition].Ten == null)); firstOfIchirenEndPosition++)
                            {
                            }
                        }

                        long currentIchirenLocalno = firstOfIchirenStartPosition;
                        int currentIchirenCount = 0;

                        // ten_kizami holds one value per line of the stretch, so a stretch of more
                        // than 30 lines throws IndexOutOfRangeException.
                        double[] ten_kizami = new double[30];
                        double? tTen = 0;

                        // Walks from the start. Each line's master is indexed without ContainsKey.
                        while (ri.TJRecords[currentIchirenLocalno].RecShikibetsu == "SI")
                        {
                            string[] master_rec = ri.recmaster_s.MasterRec[ri.TJRecords[currentIchirenLocalno].Dencd.ToString()];
                            // With column 29 "0": types 1, 3 and 4 add column 11 and type 8
                            // subtracts it. Type 5 adds, and type 6 subtracts, the percent of the
                            // previous entry, rounded away from zero. Example: a previous entry of
                            // 200 with column 11 "15" gives 30.
                            if (master_rec[29] == "0")
                            {
                                switch (master_rec[10])
                                {
                                    case "1":
                                    case "3":
                                    case "4":
                                        {
                                            ten_kizami[currentIchirenCount] = double.Parse(master_rec[11]);
                                            break;
                                        }
                                    case "8":
                                        {
                                            ten_kizami[currentIchirenCount] = -double.Parse(master_rec[11]);
                                            break;
                                        }
                                    case "5":
                                        {
                                            ten_kizami[currentIchirenCount] = Math.Round(ten_kizami[currentIchirenCount - 1] * (double.Parse(master_rec[11]) / 100), 0, MidpointRounding.AwayFromZero);
                                            break;
                                        }
                                    case "6":
                                        {
                                            ten_kizami[currentIchirenCount] = -Math.Round(ten_kizami[currentIchirenCount - 1] * (double.Parse(master_rec[11]) / 100), 0, MidpointRounding.AwayFromZero);
                                            break;
                                        }
                                }
                            }
                            else if (master_rec[29] == "1")
                            {
                                // With column 29 "1", band 1 scores like column 29 "0" when column
                                // 34 is 0 or 1, and scores 0 when it is 2 or 3. Band 2 scores like
                                // column 29 "0".
                                if (ri.TJRecords[currentIchirenLocalno].Vol <= int.Parse(master_rec[30]) - int.Parse(master_rec[32]))
                                {
                                    switch (master_rec[34])
                                    {
                                        case "0":
                                        case "1":
                                            switch (master_rec[10])
                                            {
                                                case "1":
                                                case "3":
                                                case "4":
                                                    {
                                                        ten_kizami[currentIchirenCount] = double.Parse(master_rec[11]);
                                                        break;
                                                    }
                                                case "8":
                                                    {
                                                        ten_kizami[currentIchirenCount] = -double.Parse(master_rec[11]);
                                                        break;
                                                    }
                                                case "5":
                                                    {
                                                        ten_kizami[currentIchirenCount] = Math.Round(ten_kizami[currentIchirenCount - 1] * (double.Parse(master_rec[11]) / 100), 0, MidpointRounding.AwayFromZero);
                                                        break;
                                                    }
                                                case "6":
                                                    {
                                                        ten_kizami[currentIchirenCount] = -Math.Round(ten_kizami[currentIchirenCount - 1] * (double.Parse(master_rec[11]) / 100), 0, MidpointRounding.AwayFromZero);
                                                        break;
                                                    }
                                            }
                                            break;
                                        case "2":
                                        case "3":
                                            {
                                                ten_kizami[currentIchirenCount] = 0;
                                                break;
                                            }
                                    }
                                }
                                else if (ri.TJRecords[currentIchirenLocalno].Vol <= int.Parse(master_rec[30]))
                                {
                                    switch (master_rec[10])
                                    {
                                        case "1":
                                        case "3":
                                        case "4":
                                            {
                                                ten_kizami[currentIchirenCount] = double.Parse(master_rec[11]);
                                                break;
                                            }
                                        case "8":
                                            {
                                                ten_kizami[currentIchirenCount] = -double.Parse(master_rec[11]);
                                                break;
                                            }
                                        case "5":
                                            {
                                                ten_kizami[currentIchirenCount] = Math.Round(ten_kizami[currentIchirenCount - 1] * (double.Parse(master_rec[11]) / 100), 0, MidpointRounding.AwayFromZero);
                                                break;
                                            }
                                        case "6":
                                            {
                                                ten_kizami[currentIchirenCount] = -Math.Round(ten_kizami[currentIchirenCount - 1] * (double.Parse(master_rec[11]) / 100), 0, MidpointRounding.AwayFromZero);
                                                break;
                                            }
                                    }
                                }
                                else if (ri.TJRecords[currentIchirenLocalno].Vol <= int.Parse(master_rec[31]))
                                {
                                    // Band 3 adds column 33 for each step of column 32 above
                                    // column 30. With column 11 100, column 30 10, column 32 5,
                                    // column 33 20 and Vol 25, the result is 100 + ceil(15 / 5) *
                                    // 20 = 160.
                                    ten_kizami[currentIchirenCount] = Math.Round(double.Parse(master_rec[11]) +
                                                Math.Ceiling((double.Parse((ri.TJRecords[currentIchirenLocalno].Vol).Value.ToString()) - double.Parse(master_rec[30])) /
                                                 double.Parse(master_rec[32])) * double.Parse(master_rec[33]),
                                                     0, MidpointRounding.AwayFromZero);
                                }
                                else if (ri.TJRecords[currentIchirenLocalno].Vol > int.Parse(master_rec[31]))
                                {
                                    // Above column 31, column 34 of 0 or 2 uses the actual volume,
                                    // while 1 or 3 caps it at column 31, the same as range 4 in
                                    // CheckTenTotal.
                                    switch (master_rec[34])
                                    {
                                        case "0":
                                        case "2":
                                            {
                                                ten_kizami[currentIchirenCount] = Math.Round(double.Parse(master_rec[11]) +
                                                Math.Ceiling((double.Parse((ri.TJRecords[currentIchirenLocalno].Vol).Value.ToString()) - double.Parse(master_rec[30])) /
                                                 double.Parse(master_rec[32])) * double.Parse(master_rec[33]),
                                                     0, MidpointRounding.AwayFromZero);
                                                break;
                                            }
                                        case "1":
                                        case "3":
                                            {
                                                ten_kizami[currentIchirenCount] = Math.Round(double.Parse(master_rec[11]) +
                                                Math.Ceiling((double.Parse((master_rec[31])) - double.Parse(master_rec[30])) /
                                                 double.Parse(master_rec[32])) * double.Parse(master_rec[33]),
                                                     0, MidpointRounding.AwayFromZero);
                                                break;
                                            }
                                    }
                                }
                            }

                            // Reaching the end position counts that line and stops, so
                            // currentIchirenCount equals the number of values summed.
                            if (currentIchirenLocalno == firstOfIchirenEndPosition)
                            {
                                currentIchirenCount++;
                                break;
                            }
                            currentIchirenLocalno++;
                            currentIchirenCount++;
                        }

                        // The sum adds per-line values that were each rounded already, whereas
                        // CheckTenTotal rounds its total once at the end.
                        for (int i = 0; i < currentIchirenCount; i++)
                        {
                            tTen = tTen + ten_kizami[i];
                        }

                        double itemTen = 0;
                        // The written points come from the stretch's last line. If that line is
                        // not SI or has no Ten, the sum is compared with 0.
                        if (ri.TJRecords[firstOfIchirenEndPosition].RecShikibetsu == "SI" && ri.TJRecords[firstOfIchirenEndPosition].Ten != null)
                        {
                            itemTen = double.Parse(ri.TJRecords[firstOfIchirenEndPosition].Ten.ToString());
                        }
                        // A mismatch gives 4, and the message shows both values. Codes with column
                        // 84 "L" and column 91 "008", or with one of the two listed column 2
                        // values, are exempt.
                        if (tTen != itemTen)
                        {
                            if (!sux && !isHinode)
                            {
                                ret = 4;
                                derrmsg = "出力点数:" + itemTen + ",計算点数:" + tTen;
                            }
                        }
                    }
                }
                else if (mas[29] == "0")
                {
                    // Column 29 "0" together with a volume gives 5.
                    if (this.Vol != null)
                    {
                        ret = 5;
                    }
                }
            }
        // Each code maps to its message constant; 0 sets none.
        Er:
            switch (ret)
            {
                case 1:
                    ri.RecdnErrMSG.setcurrentMSG(RecdnInfoMSG.recdnInfo_CheckKizami_1, derrmsg);
                    break;

                case 2:
                    ri.RecdnErrMSG.setcurrentMSG(RecdnInfoMSG.recdnInfo_CheckKizami_2, derrmsg);
                    break;
                case 3:
                    ri.RecdnErrMSG.setcurrentMSG(RecdnInfoMSG.recdnInfo_CheckKizami_3, derrmsg);
                    break;
                case 4:
                    ri.RecdnErrMSG.setcurrentMSG(RecdnInfoMSG.recdnInfo_CheckKizami_4, derrmsg);
                    break;
                case 5:
                    ri.RecdnErrMSG.setcurrentMSG(RecdnInfoMSG.recdnInfo_CheckKizami_5, derrmsg);
                    break;
            }
            return ret;

        }

        /// <summary>
        /// Checks a line's written points when its smas column 15 is nonzero, against fixed amounts
        /// that depend on how many lines the group holds. Values 1 to 8 count lines walking back to
        /// the group's first line. Value 9 counts codes in the whole group, 10 compares against
        /// paired codes and 11 caps a total. Only lines with Ten are checked, one listed code is
        /// skipped, and the master is indexed without ContainsKey.
        /// </summary>
        public bool CheckHoukatu(RecDnInfo ri)
        {
            bool ret = true;
            string errmsg = "";
            if (this.Dencd.ToString().StartsWith("1"))
            {
                if (this.Ten != null)
                {
                    if (this.Dencd.ToString() == "160161510")
                    {
                    }
                    else
                    {
                        string[] mas = ri.recmaster_s.MasterRec[this.Dencd.ToString()];
                        int packetKasan = int.Parse(mas[15]);
                        if (packetKasan != 0)
                        {

                            // count starts at 1 for this line, and lx starts at the previous line.
                            int count = 1;
                            float baseTen = float.Parse(mas[11]);
                            int lx = LocalNo - 1;
                            if (packetKasan == 1)
                            {
                                // A line that starts its own group is counted alone. Otherwise the
                                // walk goes back over lines with a blank identification, then
                                // counts the group's first line unless that line's code is the
                                // excluded one.
                                if (this.recShinryoShikibetsu == null)
                                {
                                    while (ri.TJRecords[lx].recShinryoShikibetsu == null)
                                    {
                                        if (ri.TJRecords[lx].Dencd.ToString().StartsWith("1"))
                                        {
                                            if (ri.TJRecords[lx].Dencd.ToString() != "160138910" &&
                                                ri.recmaster_s.MasterRec.ContainsKey(this.Dencd.ToString()))
                                            {
                                                string[] mas3 = ri.recmaster_s.MasterRec[this.Dencd.ToString()];
                                                count++;
                                                if (float.Parse(mas3[11]) > 0)
                                                {
                                                    baseTen = baseTen + float.Parse(mas3[11]);
                                                }
                                            }
                                        }
                                        lx--;
                                    }
                                    if (ri.TJRecords[lx].Dencd.ToString().StartsWith("1"))
                                    {
                                        if (ri.TJRecords[lx].Dencd.ToString() != "160138910")
                                        {
                                            string[] mas3 = ri.recmaster_s.MasterRec[this.Dencd.ToString()];
                                            count++;
                                            if (float.Parse(mas3[11]) > 0)
                                            {
                                                baseTen = baseTen + float.Parse(mas3[11]);
                                            }
                                        }
                                    }
                                }
                                // The ShinryoDate of the record at lx picks the table: at or above
                                // 42404, at or above 42204, or below that. Example: 6 lines with
                                // ShinryoDate at or above 42404 require Ten 93, 8 or 9 lines
                                // require 102, and 10 or more require 121. Fewer than 5 lines are
                                // not checked.
                                if ((ri.TJRecords[lx].ShinryoDate) >= 42404)
                                {
                                    if (count >= 10)
                                    {
                                        if (this.Ten != 121)
                                        {
                                            ret = false;
                                            goto Er;
                                        }
                                    }
                                    if (count == 8 || count == 9)
                                    {
                                        if (this.Ten != 102)
                                        {
                                            ret = false;
                                            goto Er;
                                        }
                                    }
                                    if (count >= 5 && count <= 7)
                                    {
                                        if (this.Ten != 93)
                                        {
                                            ret = false;
                                        }
                                    }
                                }
                                else if ((ri.TJRecords[lx].ShinryoDate) >= 42204)
                                {
                                    if (count >= 10)
                                    {
                                        if (this.Ten != 123)
                                        {
                                            ret = false;
                                            goto Er;
                                        }
                                    }
                                    if (count == 8 || count == 9)
                                    {
                                        if (this.Ten != 104)
                                        {
                                            ret = false;
                                            goto Er;
                                        }
                                    }
                                    if (count >= 5 && count <= 7)
                                    {
                                        if (this.Ten != 95)
                                        {
                                            ret = false;
                                        }
                                    }
                                }
                                else
                                {
                                    if (count >= 10)
                                    {
                                        if (this.Ten != 129)
                                        {
                                            ret = false;
                                            goto Er;
                                        }
                                    }
                                    if (count == 8 || count == 9)
                                    {
                                        if (this.Ten != 109)
                                        {
                                            ret = false;
                                            goto Er;
                                        }
                                    }
                                    if (count >= 5 && count <= 7)
                                    {
                                        if (this.Ten != 100)
                                        {
                                            ret = false;
                                        }
                                    }
                                }
                            }
                            else if (packetKasan >= 2 && packetKasan <= 8)
                            {
                                // baseTen2 starts with this line's Ten and adds the Ten of each
                                // line passed in the backward walk. The group's first line is
                                // counted, but its Ten is not added.
                                int baseTen2 = this.Ten.Value;
                                if (this.recShinryoShikibetsu == null)
                                {
                                    while (ri.TJRecords[lx].recShinryoShikibetsu == null)
                                    {
                                        if (ri.TJRecords[lx].Dencd.ToString().StartsWith("1"))
                                        {
                                            if (ri.recmaster_s.MasterRec.ContainsKey(this.Dencd.ToString()))
                                            {
                                                string[] mas2 = ri.recmaster_s.MasterRec[this.Dencd.ToString()];
                                                count++;
                                                if (float.Parse(mas2[11]) > 0)
                                                {
                                                    baseTen = baseTen + float.Parse(mas2[11]);
                                                }
                                                if (ri.TJRecords[lx].Ten != null)
                                                {
                                                    baseTen2 = baseTen2 + ri.TJRecords[lx].Ten.Value;
                                                }
                                                lx--;
                                            }
                                        }
                                        else
                                        {
                                            lx--;
                                        }
                                    }
                                    if (ri.TJRecords[lx].Dencd.ToString().StartsWith("1"))
                                    {
                                        string[] mas2 = ri.recmaster_s.MasterRec[this.Dencd.ToString()];
                                        count++;
                                        if (float.Parse(mas2[11]) > 0)
                                        {
                                            baseTen = baseTen + float.Parse(mas2[11]);
                                        }
                                    }
                                }
                                // Values 2 and 8 share one table of summed points: 3 to 5 lines
                                // need 410, 6 or 7 lines need 630, and 8 or more need 900.
                                if (packetKasan == 2)
                                {
                                    if (count >= 8 && baseTen2 != 900)
                                    {
                                        ret = false;
                                    }
                                    else if (count == 6 || count == 7)
                                    {
                                        if (baseTen2 != 630)
                                        {
                                            ret = false;
                                            goto Er;
                                        }
                                    }
                                    else if (count >= 3 && count <= 5)
                                    {
                                        if (baseTen2 != 410)
                                        {
                                            ret = false;
                                        }
                                    }
                                }
                                else if (packetKasan == 3)
                                {
                                    // For value 3 from 42404 on, the summed points are checked:
                                    // 290, 360 or 484 for 3, 4, or 5 or more lines. Before that,
                                    // this line's own Ten is checked, and 5 or more lines need 494
                                    // or 520 depending on the 42204 threshold.
                                    if ((ri.TJRecords[lx].ShinryoDate) >= 42404)
                                    {
                                        if (count == 3)
                                        {
                                            if (baseTen2 != 290)
                                            {
                                                ret = false;
                                            }
                                        }
                                        else if (count == 4)
                                        {
                                            if (baseTen2 != 360)
                                            {
                                                ret = false;
                                            }
                                        }
                                        else if (count >= 5)
                                        {
                                            if (baseTen2 != 484)
                                            {
                                                ret = false;
                                            }
                                        }
                                    }
                                    else if ((ri.TJRecords[lx].ShinryoDate) >= 42204)
                                    {
                                        if (count == 3)
                                        {
                                            if (this.Ten != 290)
                                            {
                                                ret = false;
                                                goto Er;
                                            }
                                        }
                                        if (count == 4)
                                        {
                                            if (this.Ten != 360)
                                            {
                                                ret = false;
                                                goto Er;
                                            }
                                        }
                                        if (count >= 5)
                                        {
                                            if (this.Ten != 494)
                                            {
                                                ret = false;
                                            }
                                        }
                                    }
                                    else
                                    {
                                        if (count == 3)
                                        {
                                            if (this.Ten != 290)
                                            {
                                                ret = false;
                                                goto Er;
                                            }
                                        }
                                        if (count == 4)
                                        {
                                            if (this.Ten != 360)
                                            {
                                                ret = false;
                                                goto Er;
                                            }
                                        }
                                        if (count >= 5)
                                        {
                                            if (this.Ten != 520)
                                            {
                                                ret = false;
                                            }
                                        }
                                    }
                                }
                                else if (packetKasan == 5)
                                {
                                    // Value 5: 2 lines need 230, 3 lines need 290, and 4 or more
                                    // need 420 in the summed points.
                                    if (count == 2)
                                    {
                                        if (baseTen2 != 230)
                                        {
                                            ret = false;
                                        }
                                    }
                                    else if (count == 3)
                                    {
                                        if (baseTen2 != 290)
                                        {
                                            ret = false;
                                        }
                                    }
                                    else if (count >= 4)
                                    {
                                        if (baseTen2 != 420)
                                        {
                                            ret = false;
                                        }
                                    }
                                }
                                else if (packetKasan == 6)
                                {
                                    // Value 6: from 42404 on, 3 or 4 lines need 530 in the summed
                                    // points and 5 or more need 744. Before that, this line's Ten
                                    // needs 530 or 750.
                                    if ((ri.TJRecords[lx].ShinryoDate) >= 42404)
                                    {
                                        if (count == 3 || count == 4)
                                        {
                                            if (baseTen2 != 530)
                                            {
                                                ret = false;
                                                goto Er;
                                            }
                                        }
                                        if (count >= 5)
                                        {
                                            if (baseTen2 != 744)
                                            {
                                                ret = false;
                                            }
                                        }
                                    }
                                    else
                                    {
                                        if (count == 3 || count == 4)
                                        {
                                            if (this.Ten != 530)
                                            {
                                                ret = false;
                                                goto Er;
                                            }
                                        }
                                        if (count >= 5)
                                        {
                                            if (this.Ten != 750)
                                            {
                                                ret = false;
                                            }
                                        }
                                    }
                                }
                                else if (packetKasan == 7)
                                {
                                    // Value 7: 2 lines need 320, and 3 or more need 490.
                                    if (count == 2)
                                    {
                                        if (baseTen2 != 320)
                                        {
                                            ret = false;
                                        }
                                    }
                                    else if (count >= 3)
                                    {
                                        if (baseTen2 != 490)
                                        {
                                            ret = false;
                                        }
                                    }
                                }
                                else if (packetKasan == 8)
                                {
                                    if (count >= 8 && baseTen2 != 900)
                                    {
                                        ret = false;
                                    }
                                    else if (count == 6 || count == 7)
                                    {
                                        if (baseTen2 != 630)
                                        {
                                            ret = false;
                                            goto Er;
                                        }
                                    }
                                    else if (count >= 3 && count <= 5)
                                    {
                                        if (baseTen2 != 410)
                                        {
                                            ret = false;
                                        }
                                    }
                                }
                            }
                            else if (packetKasan == 9)
                            {
                                // Value 9 counts codes in the whole group, before and after this
                                // line, whose field 16 is "9". More than 8 such codes fail; for
                                // example, 9 fail and 8 pass.
                                string[] all = getIchirenAll(ri.TJRecords).Split(new char[] { ',' });
                                int num = 0;
                                foreach (string s in all)
                                {
                                    string tenmasTensyu = ri.recmaster_s.getFieldValue(int.Parse(s), 16);
                                    if (tenmasTensyu == "9")
                                    {
                                        num++;
                                    }
                                }
                                if (num > 8)
                                {
                                    ret = false;
                                }
                                else
                                {
                                    ret = true;
                                }
                            }
                            else if (packetKasan == 10)
                            {
                                if (this.Ten != null)
                                {
                                    // Value 10 walks the codes from this line back to the group's
                                    // first line. For codes with column 15 "10" it builds three
                                    // parallel lists: the code, its column 11 points, and a paired
                                    // code from the six listed pairs, or -1. When a group code
                                    // equals a paired code and Ten equals the points at that
                                    // position, field 12 of the paired code must equal Ten.
                                    string[] all = getIchirenCode(ri.TJRecords).Split(new char[] { ',' });
                                    string str = "";
                                    string str2 = "";
                                    string str3 = "";
                                    foreach (string s in all)
                                    {
                                        string[] mas15 = ri.recmaster_s.MasterRec[s];
                                        if (mas15[15] == "10")
                                        {
                                            str = str + s + ",";
                                            str3 = str3 + mas15[11] + ",";
                                            if (s == "160046010")
                                            {
                                                str2 = str2 + "160042110,";
                                            }
                                            else if (s == "160046210")
                                            {
                                                str2 = str2 + "160043210,";
                                            }
                                            else if (s == "160109410")
                                            {
                                                str2 = str2 + "160041810,";
                                            }
                                            else if (s == "160121510")
                                            {
                                                str2 = str2 + "160041910,";
                                            }
                                            else if (s == "160157210")
                                            {
                                                str2 = str2 + "160043310,";
                                            }
                                            else if (s == "160157310")
                                            {
                                                str2 = str2 + "160042410,";
                                            }
                                            else
                                            {
                                                str2 = str2 + "-1,";
                                            }
                                        }
                                        str.TrimEnd(new char[] { ',' });
                                        str2.TrimEnd(new char[] { ',' });
                                        str3.TrimEnd(new char[] { ',' });
                                    }
                                    string[] all2 = str.Split(new char[] { ',' });
                                    string[] allck = str2.Split(new char[] { ',' });
                                    string[] all_ten = str3.Split(new char[] { ',' });
                                    foreach (string s in all)
                                    {
                                        for (int i = 0; i < allck.Length; i++)
                                        {
                                            if (s == allck[i])
                                            {
                                                if (this.Ten == int.Parse(all_ten[i].ToString()))
                                                {
                                                    if (int.Parse(ri.recmaster_s.getFieldValue(int.Parse(allck[i]), 12)) != this.Ten)
                                                    {
                                                        ret = false;
                                                        goto Er;
                                                    }
                                                }
                                            }
                                        }

                                    }
                                }
                            }
                            else if (packetKasan == 11)
                            {
                                if (this.Ten != null)
                                {
                                    // Value 11 sums field 12 of the group codes whose field 16 is
                                    // "11". Above 1430, the line must carry exactly 1430; for
                                    // example, 900 and 700 sum to 1600, so Ten must be 1430.
                                    string[] all = getIchirenCode(ri.TJRecords).Split(new char[] { ',' });
                                    float num11 = 0;
                                    foreach (string s in all)
                                    {
                                        if (ri.recmaster_s.getFieldValue(int.Parse(s), 16) == "11")
                                        {
                                            num11 = num11 + float.Parse(ri.recmaster_s.getFieldValue(int.Parse(s), 12));
                                        }
                                    }
                                    if (num11 > 1430)
                                    {
                                        if (this.Ten != 1430)
                                        {
                                            ret = false;
                                        }
                                    }

                                }
                            }
                        }
                    }
                }
            }

        // All failures share one message with an empty detail.
        Er:
            if (!ret)
            {
                ri.RecdnErrMSG.setcurrentMSG(RecdnInfoMSG.recdnInfo_CheckHoukatu_0, errmsg);
            }
            return ret;
        }
        /// <summary>
        /// Field 14 of the code decides which insurer numbers the line allows. "2" requires the
        /// number from getHokenBangou to start with 39, and "1" forbids that. The message names the
        /// code.
        /// </summary>
        public bool CheckKoukikourei(RecDnInfo ri)
        {
            bool ret = true;
            string errmsg = "";
            if (this.Dencd.ToString().StartsWith("1"))
            {
                if (ri.recmaster_s.getFieldValue(this.Dencd, 14) == "2")
                {
                    if (!(getHokenBangou(ri.HORecords).StartsWith("39")))
                    {
                        ret = false;
                        errmsg = this.Dencd.ToString() + "は後期高齢者医療にのみ適用される診療行為です。";
                        ri.RecdnErrMSG.setcurrentMSG(RecdnInfoMSG.recdnInfo_CheckKoukikourei_0, errmsg);
                    }
                }
                else if (ri.recmaster_s.getFieldValue(this.Dencd, 14) == "1")
                {
                    if (getHokenBangou(ri.HORecords).StartsWith("39"))
                    {
                        ret = false;
                        errmsg = this.Dencd.ToString() + "は社会保険にのみ適用される診療行為です。";
                        ri.RecdnErrMSG.setcurrentMSG(RecdnInfoMSG.recdnInfo_CheckKoukikourei_0, errmsg);
                    }
                }
            }
            return ret;
        }
        /// <summary>
        /// For codes whose field 68 is 7 or 9 and whose field 43 is nonzero, the group's base code
        /// must have a nonzero field 43. A base value of 3 passes only when this code's value is
        /// also 3; for example, this 2 with base 3 fails.
        /// </summary>
        public bool CheckJikankasan(RecDnInfo ri)
        {
            bool ret = true;
            string errmsg = "";
            if (this.Dencd.ToString().StartsWith("1"))
            {
                int v = int.Parse(ri.recmaster_s.getFieldValue(this.Dencd, 43));
                int d1 = int.Parse(ri.recmaster_s.getFieldValue(this.Dencd, 68));
                if (d1 == 7 || d1 == 9)
                {
                    if (v != 0)
                    {
                        int tbCode = getKihonCode(ri.TJRecords);
                        int bsv = int.Parse(ri.recmaster_s.getFieldValue(tbCode, 43));
                        if (bsv == 0)
                        {
                            ret = false;
                            ri.RecdnErrMSG.setcurrentMSG(RecdnInfoMSG.recdnInfo_CheckJikankasan_0, errmsg);
                        }
                        else if (v != 3 && bsv == 3)
                        {
                            ret = false;
                            ri.RecdnErrMSG.setcurrentMSG(RecdnInfoMSG.recdnInfo_CheckJikankasan_0, errmsg);
                        }
                    }
                }
            }
            return ret;
        }
        /// <summary>
        /// Compares field 46 with the group's base code through isSameKubun. The message is set
        /// whenever the code starts with 1, whatever the result.
        /// </summary>
        public bool CheckNyuuyouji(RecDnInfo ri)
        {
            bool ret = true;
            if (this.Dencd.ToString().StartsWith("1"))
            {
                ret = this.isSameKubun(46, ri);
                ri.RecdnErrMSG.setcurrentMSG(RecdnInfoMSG.recdnInfo_CheckNyuuyouji_0);
            }
            return ret;
        }
        /// <summary>
        /// Same as CheckNyuuyouji, but using field 47.
        /// </summary>
        public bool CheckTeisyussei(RecDnInfo ri)
        {
            bool ret = true;
            if (this.Dencd.ToString().StartsWith("1"))
            {
                ret = this.isSameKubun(47, ri);
                ri.RecdnErrMSG.setcurrentMSG(RecdnInfoMSG.recdnInfo_CheckTeisyussei_0);
            }
            return ret;
        }
        /// <summary>
        /// A code with field 56 of 2 fails when the group's base code has field 56 of 1.
        /// </summary>
        public bool CheckGairai(RecDnInfo ri)
        {
            bool ret = true;
            if (this.Dencd.ToString().StartsWith("1"))
            {
                int v = int.Parse(ri.recmaster_s.getFieldValue(this.Dencd, 56));
                if (v == 2)
                {
                    int tbCode = getKihonCode(ri.TJRecords);
                    int bsv = int.Parse(ri.recmaster_s.getFieldValue(tbCode, 56));
                    if (bsv == 1)
                    {
                        ret = false;
                        ri.RecdnErrMSG.setcurrentMSG(RecdnInfoMSG.recdnInfo_CheckGairai_0);
                    }
                }
            }
            return ret;
        }
        /// <summary>
        /// Same pattern as CheckNyuuyouji, using field 64.
        /// </summary>
        public bool CheckEUS(RecDnInfo ri)
        {
            bool ret = true;
            if (this.Dencd.ToString().StartsWith("1"))
            {
                ret = this.isSameKubun(64, ri);
                ri.RecdnErrMSG.setcurrentMSG(RecdnInfoMSG.recdnInfo_CheckEUS_0);
            }
            return ret;
        }
        /// <summary>
        /// Same pattern as CheckNyuuyouji, using field 82.
        /// </summary>
        public bool CheckUAS(RecDnInfo ri)
        {
            bool ret = true;
            if (this.Dencd.ToString().StartsWith("1"))
            {
                ret = this.isSameKubun(82, ri);
                ri.RecdnErrMSG.setcurrentMSG(RecdnInfoMSG.recdnInfo_CheckUAS_0);
            }
            return ret;
        }

        /// <summary>
        /// Uses field 20 through isSameKubun, but accepts a mismatch when the base code's field 20
        /// is 3. The message is set only on failure.
        /// </summary>
        public bool CheckGazouKasan(RecDnInfo ri)
        {
            bool ret = true;
            if (this.Dencd.ToString().StartsWith("1"))
            {
                ret = this.isSameKubun(20, ri);
                if (!ret)
                {
                    int fi = int.Parse(ri.recmaster_s.getFieldValue(this.getKihonCode(ri.TJRecords), 20));
                    if (fi == 3)
                    {
                        ret = true;
                    }
                }
            }
            if (!ret)
            {
                ri.RecdnErrMSG.setcurrentMSG(RecdnInfoMSG.recdnInfo_CheckGazouKasan_0);
            }
            return ret;
        }

        /// <summary>
        /// For codes whose field 68 is 1 or 3 and whose field 36 is nonzero, compares the count
        /// from getTenTime with field 36. Exceeding it returns field 67 plus 1, so "0" gives 1 and
        /// "1" gives 2, each with a message. Other field 67 values return a code with no message.
        /// Example: field 36 "2", a count of 3 and field 67 "1" return 2.
        /// </summary>
        public int CheckTimes(RecDnInfo ri)
        {
            int ret = 0;
            if (this.Dencd.ToString().StartsWith("1"))
            {
                int dType = int.Parse(ri.recmaster_s.getFieldValue(this.Dencd, 68));
                if (dType == 1 || dType == 3)
                {
                    int maxTimes = int.Parse(ri.recmaster_s.getFieldValue(this.Dencd, 36));
                    if (maxTimes != 0)
                    {
                        string tenTime = this.getTenTime(ri.TJRecords);
                        string[] kaisu = tenTime.Split(new char[] { ',' });
                        // Element 1 of the string is the count of the first line at or after this
                        // one that carries points or count.
                        if (int.Parse(kaisu[1]) > maxTimes)
                        {
                            ret = int.Parse(ri.recmaster_s.getFieldValue(this.Dencd, 67)) + 1;
                        }
                    }
                }
            }

            if (ret == 1)
            {
                ri.RecdnErrMSG.setcurrentMSG(RecdnInfoMSG.recdnInfo_CheckTimes_1);
            }
            if (ret == 2)
            {
                ri.RecdnErrMSG.setcurrentMSG(RecdnInfoMSG.recdnInfo_CheckTimes_2);
            }
            return ret;
        }

        /// <summary>
        /// When column 39 is "1" and column 67 is "9", the receipt must also hold a code starting
        /// with 1 whose fields 40 and 68 are both 1. The first match ends the search. TryParse
        /// leaves 0 for unreadable fields, which never match.
        /// </summary>
        public bool CheckTuusoku(RecDnInfo ri)
        {
           
            bool ret = true;
            if (this.Dencd.ToString().StartsWith("1"))
            {
                if (ri.recmaster_s.MasterRec.ContainsKey(this.Dencd.ToString()))
                {
                    string[] mas = ri.recmaster_s.MasterRec[this.Dencd.ToString()];
                    if (mas[39] == "1" && mas[67] == "9")
                    {
                        string[] all = getReceptAll(ri.TJRecords).Split(new char[] { ',' });
                        ret = false;
                        foreach (string s in all)
                        {
                          
                            if (s.StartsWith("1"))
                            {
                                int tuusoku, targetKbn;
                                int.TryParse(ri.recmaster_s.getFieldValue(int.Parse(s), 40), out tuusoku);
                                int.TryParse(ri.recmaster_s.getFieldValue(int.Parse(s), 68), out targetKbn);
                                if (tuusoku == 1 && targetKbn == 1)
                                {
                                    ret = true;
                                    break;
                                }
                            }
                        }
                    }
                }
            }
            if (!ret)
            {
                ri.RecdnErrMSG.setcurrentMSG(RecdnInfoMSG.recdnInfo_CheckTuusoku_0);
            }
            return ret;
        }
        /// <summary>
        /// For codes whose field 68 is 7 or 9 and whose field 48 is 3 or more: values 3 and 4 need
        /// the base code's field 48 to be 1, and 5 needs it nonzero. Values above 5 pass.
        /// </summary>
        public bool CheckGensan(RecDnInfo ri)
        {
            bool ret = true;
            if (this.Dencd.ToString().StartsWith("1"))
            {
                string target = ri.recmaster_s.getFieldValue(this.Dencd, 68);
                if (target == "7" || target == "9")
                {
                    int vt = int.Parse(ri.recmaster_s.getFieldValue(this.Dencd, 48));
                    if (vt >= 3)
                    {
                        int tbCode = getKihonCode(ri.TJRecords);
                        int bsv = int.Parse(ri.recmaster_s.getFieldValue(tbCode, 48));
                        if (vt == 3 || vt == 4)
                        {
                            if (bsv != 1)
                            {
                                ret = false;
                                ri.RecdnErrMSG.setcurrentMSG(RecdnInfoMSG.recdnInfo_CheckGensan_0);
                                goto Er;
                            }
                        }
                        if (vt == 5 && bsv == 0)
                        {
                            ret = false;
                            ri.RecdnErrMSG.setcurrentMSG(RecdnInfoMSG.recdnInfo_CheckGensan_0);
                        }
                    }
                }
            }
        Er:
            return ret;
        }
        /// <summary>
        /// Uses field 53 through isSameKubun. The message is set on every call, including for codes
        /// that do not start with 1.
        /// </summary>
        public bool CheckSCEPkasan(RecDnInfo ri)
        {
            bool ret = true;
            if (this.Dencd.ToString().StartsWith("1"))
            {
                ret = this.isSameKubun(53, ri);
            }
            ri.RecdnErrMSG.setcurrentMSG(RecdnInfoMSG.recdnInfo_CheckSCEPkasan_0);
            return ret;
        }
        /// <summary>
        /// Same pattern as CheckSCEPkasan, using field 54.
        /// </summary>
        public bool CheckWithNDkasan(RecDnInfo ri)
        {
            bool ret = true;
            if (this.Dencd.ToString().StartsWith("1"))
            {
                ret = this.isSameKubun(54, ri);
            }
            ri.RecdnErrMSG.setcurrentMSG(RecdnInfoMSG.recdnInfo_CheckWithNDkasan_0);
            return ret;
        }
        /// <summary>
        /// Same pattern as CheckSCEPkasan, using field 55.
        /// </summary>
        public bool CheckJidouHougou(RecDnInfo ri)
        {
            bool ret = true;
            if (this.Dencd.ToString().StartsWith("1"))
            {
                ret = this.isSameKubun(55, ri);
            }
            ri.RecdnErrMSG.setcurrentMSG(RecdnInfoMSG.recdnInfo_CheckJidouHougou_0);
            return ret;
        }
        /// <summary>
        /// Same pattern as CheckSCEPkasan, using field 67.
        /// </summary>
        public bool CheckJidouHungou(RecDnInfo ri)
        {
            bool ret = true;
            if (this.Dencd.ToString().StartsWith("1"))
            {
                ret = this.isSameKubun(67, ri);
            }
            ri.RecdnErrMSG.setcurrentMSG(RecdnInfoMSG.recdnInfo_CheckJidouHungou_0);
            return ret;
        }
        /// <summary>
        /// Field 83 of 1, 2 or 5 requires a code in the same receipt with field 83 of 3, 4 or 6
        /// respectively. Example: this code with 2 passes if a receipt code has 4. The list
        /// includes this code itself.
        /// </summary>
        public bool CheckTankiTaizai(RecDnInfo ri)
        {
            bool ret = true;
            if (this.Dencd.ToString().StartsWith("1"))
            {
                int lTai = int.Parse(ri.recmaster_s.getFieldValue(this.Dencd, 83));
                if (lTai == 1 || lTai == 2 || lTai == 5)
                {
                    string[] all = getReceptAll(ri.TJRecords).Split(new char[] { ',' });
                    ret = false;
                    foreach (string s in all)
                    {
                        if (s.StartsWith("1"))
                        {
                            int lTai2 = int.Parse(ri.recmaster_s.getFieldValue(int.Parse(s), 83));
                            if (lTai == 1 && lTai2 == 3)
                            {
                                ret = true;
                                break;
                            }
                            if (lTai == 2 && lTai2 == 4)
                            {
                                ret = true;
                                break;
                            }
                            if (lTai == 5 && lTai2 == 6)
                            {
                                ret = true;
                                break;
                            }
                        }
                    }
                }
            }
            if (!ret)
            {
                ri.RecdnErrMSG.setcurrentMSG(RecdnInfoMSG.recdnInfo_CheckTankiTaizai_0);
            }
            return ret;
        }
        /// <summary>
        /// Field 52 of 1 requires the base code's field 63 to be nonzero. A blank or unreadable
        /// field counts as 0 through TryParse.
        /// </summary>
        public bool CheckTeigen(RecDnInfo ri)
        {
            bool ret = true;
            if (this.Dencd.ToString().StartsWith("1"))
            {
                if (int.Parse(ri.recmaster_s.getFieldValue(this.Dencd, 52)) == 1)
                {
                    int tbCode = getKihonCode(ri.TJRecords);
                    int lTai;
                    int.TryParse(ri.recmaster_s.getFieldValue(tbCode, 63), out lTai);
                    if (lTai == 0)
                    {
                        ret = false;
                        ri.RecdnErrMSG.setcurrentMSG(RecdnInfoMSG.recdnInfo_CheckTeigen_0);
                    }
                }
            }
            return ret;
        }
        /// <summary>
        /// Fields 41 and 42 are the lower and upper bounds. Both must parse for the check to run,
        /// and a bound of 0 is ignored. It runs only when getminAge and getMaxAge agree, and the
        /// upper bound is inclusive, so with an upper bound of 6 an age of 6 passes.
        /// </summary>
        public bool CheckAge(RecDnInfo ri)
        {
            bool ret = true;
            if (this.Dencd.ToString().StartsWith("1"))
            {
                int lower;
                int upper;
                bool isLower = int.TryParse(ri.recmaster_s.getFieldValue(this.Dencd, 41), out lower);
                bool isUpper = int.TryParse(ri.recmaster_s.getFieldValue(this.Dencd, 42), out upper);
                int minAge = this.getminAge(ri);
                int maxAge = this.getMaxAge(ri);
                if (minAge == maxAge)
                {
                    if (isLower && isUpper)
                    {
                        if ((lower != 0 && minAge < lower) || (upper != 0 && maxAge > upper))
                        {
                            ret = false;
                        }
                    }
                }
            }
            if (!ret)
            {
                ri.RecdnErrMSG.setcurrentMSG(RecdnInfoMSG.recdnInfo_CheckAge_0);
            }
            return ret;
        }
        /// <summary>
        /// Field 44 of 1 or 4 requires a nonzero field 44 on the base code. A base value of 0 fails
        /// without a message. A base value of 3 fails with a message when the age is above 0.
        /// </summary>
        public bool CheckKijun(RecDnInfo ri)
        {
            bool ret = true;
            if (this.Dencd.ToString().StartsWith("1"))
            {
                int tper = int.Parse(ri.recmaster_s.getFieldValue(this.Dencd, 44));
                if (tper == 1 || tper == 4)
                {
                    int tbCode = getKihonCode(ri.TJRecords);
                    int bsv = int.Parse(ri.recmaster_s.getFieldValue(tbCode, 44));
                    if (bsv == 0)
                    {
                        ret = false;
                    }
                    if (bsv == 3)
                    {
                        int ps = this.getminAge(ri);
                        if (ps > 0)
                        {
                            ret = false;
                            ri.RecdnErrMSG.setcurrentMSG(RecdnInfoMSG.recdnInfo_CheckKijun_0);
                        }
                    }
                }
            }
            return ret;
        }
        /// <summary>
        /// Returns the last code from getIchirenCode, which is the code on the group's first line.
        /// Example: lines A (identification set), B and C, with C as this line, give "C,B,A" and
        /// return A. A line that starts its own group returns its own code.
        /// </summary>
        private int getKihonCode(RecdnRecTekiyo[] TJRecords)
        {
            string allstr = this.getIchirenCode(TJRecords);
            string[] ichiren = allstr.Split(new char[] { ',' });
            return int.Parse(ichiren[ichiren.Length - 1]);
        }
        /// <summary>
        /// Moves forward from this line to the first one with Ten or Times and returns "Ten,Times",
        /// each part empty when null. Example: Ten null and Times 3 give ",3". If no such line
        /// follows, the index runs past the array end.
        /// </summary>
        private string getTenTime(RecdnRecTekiyo[] TJRecords)
        {
            long pi = this.LocalNo;
            for (; (TJRecords[pi].Ten == null) && (TJRecords[pi].Times == null); pi++)
            {
            }
            return TJRecords[pi].Ten + "," + TJRecords[pi].Times;
        }
        /// <summary>
        /// Lists codes from this line back to the nearest line with recShinryoShikibetsu set,
        /// inclusive, nearest first.
        /// </summary>
        private string getIchirenCode(RecdnRecTekiyo[] TJRecords)
        {
            string ret = "";
            long pi = this.LocalNo;
            for (; (TJRecords[pi].recShinryoShikibetsu == null); pi--)
            {
                ret = ret + TJRecords[pi].Dencd + ",";
            }
            ret = ret + TJRecords[pi].Dencd;
            return ret;
        }
        /// <summary>
        /// Builds the same backward list, then adds the lines after this one while their
        /// identification stays blank, up to the array end. The final comma is trimmed. Example: A
        /// (set), B, C (this line), D and E (set) give "C,B,A,D".
        /// </summary>
        private string getIchirenAll(RecdnRecTekiyo[] TJRecords)
        {
            string ret = "";
            long pi = this.LocalNo;
            for (; (TJRecords[pi].recShinryoShikibetsu == null); pi--)
            {
                ret = ret + TJRecords[pi].Dencd + ",";
            }
            ret = ret + TJRecords[pi].Dencd + ",";
            pi = this.LocalNo + 1;
            for (; (pi < TJRecords.Length) && (TJRecords[pi].recShinryoShikibetsu == null); pi++)
            {
                ret = ret + TJRecords[pi].Dencd + ",";
            }
            return ret.TrimEnd(new char[] { ',' });
        }
        /// <summary>
        /// Collects the codes of adjacent records sharing this record's ReceptNum, with this code
        /// first. The earliest code appears twice: indices 3, 4 and 5 in one receipt, with this
        /// record at 5, give codes 5, 4, 3, 3, then 6 onward while ReceptNum matches. CheckTuusoku
        /// and CheckTankiTaizai stop at the first match, so the repeat does not change their
        /// result.
        /// </summary>
        private string getReceptAll(RecdnRecTekiyo[] TJRecords)
        {
            string ret = "";
            long pr = this.LocalNo;
            ret = ret + TJRecords[pr].Dencd + ",";
            for (; (pr > 0) && (TJRecords[pr].ReceptNum == TJRecords[pr - 1].ReceptNum); pr--)
            {
                ret = ret + TJRecords[pr - 1].Dencd + ",";
            }
            ret = ret + TJRecords[pr].Dencd + ",";
            pr = this.LocalNo;
            for (; (pr < TJRecords.Length - 1) && (TJRecords[pr].ReceptNum == TJRecords[pr + 1].ReceptNum); pr++)
            {
                ret = ret + TJRecords[pr + 1].Dencd + ",";
            }
            return ret.TrimEnd(new char[] { ',' });

        }
        private int? getIchirenTen(RecdnRecTekiyo[] TJRecords)
        {
            int? tTen = 0;
            long pi = this.LocalNo;
            for (; (TJRecords[pi].recShinryoShikibetsu == null); pi--)
            {
                if (this.Ten != null)
                {
                    tTen = tTen + this.Ten;
                }
            }
            if (this.Ten != null)
            {
                tTen = tTen + this.Ten;
            }
            pi = this.LocalNo;
            for (; (TJRecords[pi].recShinryoShikibetsu == null); pi++)
            {
                if (this.Ten != null)
                {
                    tTen = tTen + this.Ten;
                }
            }
            return tTen;
        }

        /// <summary>
        /// Returns the name of the last HORecords entry whose LineNo is at or before this line, or
        /// "" when there is none. The loop stops at the first later entry, so entries must be in
        /// LineNo order for this to pick the nearest.
        /// </summary>
        private string getHokenBangou(RecDnInfo.RecdnRecHoken[] HORecords)
        {
            string hokenNo = "";
            for (int i = 0; i < HORecords.Length; i++)
            {
                if (this.LineNo < HORecords[i].LineNo)
                {
                    break;
                }
                hokenNo = HORecords[i].name ?? "";
            }
            return hokenNo;
        }

        /// <summary>
        /// True unless all of these hold: this code has a nonzero value in the given field, its
        /// field 68 is 7 or 9, and the group's base code has a different nonzero value in that
        /// field. Example: this 2 with base 3 fails, and base 0 passes.
        /// </summary>
        private bool isSameKubun(int KubunNo, RecDnInfo ri)
        {
            bool ret = true;
            int i_kbn = int.Parse(ri.recmaster_s.getFieldValue(this.Dencd, KubunNo));
            if (i_kbn != 0)
            {
                string target = ri.recmaster_s.getFieldValue(this.Dencd, 68);
                if (target == "7" || target == "9")
                {
                    int tbCode = this.getKihonCode(ri.TJRecords);
                    int bsv;
                    int.TryParse(ri.recmaster_s.getFieldValue(tbCode, KubunNo), out bsv);
                    if (bsv != 0)
                    {
                        if (i_kbn != bsv)
                        {
                            ret = false;
                        }
                    }
                }
            }
            return ret;
        }

        private int getminAge(RecDnInfo ri)
        {
            return this.getAge(ri, 1);
        }
        private int getMaxAge(RecDnInfo ri)
        {
            return this.getAge(ri, 31);
        }

        /// <summary>
        /// Takes the birth and visit values from the last RERecords entry at or before this line,
        /// appends day 01 to the visit value, converts both with getSeireki and counts full years.
        /// Example: a visit year 30 after the birth year with an earlier month gives 29. The same
        /// month with an earlier day also subtracts one.
        /// </summary>
        private int getAge(RecDnInfo ri, int x)
        {
            int age;
            string birth = "";
            string shinryoDate = "";
            foreach (RecDnInfo.RecdnRecCommon re in ri.RERecords)
            {
                if (re.LineNo > this.LineNo)
                {
                    break;
                }
                shinryoDate = re.shinryoDate.ToString();
                birth = re.birth.ToString();
            }
            // Splitting on '/' reads year, month and day from positions 0, 1 and 2, so it depends
            // on ToShortDateString producing that order.
            string[] s1 = getSeireki(shinryoDate + "01").Split(new char[] { '/' });
            string[] s2 = getSeireki(birth).Split(new char[] { '/' });
            age = int.Parse(s1[0]) - int.Parse(s2[0]);
            if (int.Parse(s1[1]) < int.Parse(s2[1]))
            {
                age--;
            }
            else if (int.Parse(s1[1]) == int.Parse(s2[1]))
            {
                if (int.Parse(s1[2]) < int.Parse(s2[2]))
                {
                    age--;
                }

            }
            return age;
        }

        private string getSeireki(string str)
        {
            int era;
            string year = "";
            // The culture's calendar is replaced with JapaneseCalendar so that the era name in the
            // text resolves to a Gregorian year.
            System.Globalization.CultureInfo ci = new System.Globalization.CultureInfo("ja-JP", true);
            ci.DateTimeFormat.Calendar = new System.Globalization.JapaneseCalendar();
            // The input is an era digit followed by yy, mm and dd. For example, "4280315" becomes
            // 平成28年3月15日. A digit outside 1 to 5 leaves the era name empty, and ParseExact throws.
            era = int.Parse(str.Substring(0, 1));
            switch (era)
            {
                case 1:
                    year = "明治";
                    break;
                case 2:
                    year = "大正";
                    break;

                case 3:
                    year = "昭和";
                    break;

                case 4:
                    year = "平成";
                    break;

                case 5:
                    year = "令和";
                    break;
            }
            // int.Parse drops leading zeros from the month and day, which matches the
            // single-letter M and d patterns.
            year = year + int.Parse(str.Substring(1, 2)).ToString() + "年" +
                          int.Parse(str.Substring(3, 2)).ToString() + "月" +
                          int.Parse(str.Substring(5, 2)).ToString() + "日";
            DateTime dt = System.DateTime.ParseExact(year, "ggyy年M月d日", ci);
            // The result is formatted with the current thread culture, not ci.
            return dt.ToShortDateString();
        }

        /// <summary>
        /// str is one detail line, no is its index in Connection, and localno is its index among
        /// the detail records. Column 0 selects the layout, and columns 1 to 3 are read the same
        /// way for every kind.
        /// </summary>
        public RecdnRecTekiyo(string str, int no, string[] Connection, int localno)
        {

            string[] Tekiyo = str.Split(new char[] { ',' });

            // The SI and IY block has no try, so a short line or a non-numeric number column
            // throws out of the constructor.
            if (Tekiyo[0] == "SI" || Tekiyo[0] == "IY")
            {

                int lineNum = Tekiyo.Length;
                this.RecShikibetsu = Tekiyo[0];
                if (Tekiyo[0] == "SI")
                {
                    // Blank numeric columns become null; other values go through int.Parse.
                    if (Tekiyo[4] == "")
                    {
                        this.Vol = null;
                    }
                    else
                    {
                        this.Vol = int.Parse(Tekiyo[4]);
                    }
                }
                else if (Tekiyo[0] == "IY")
                {
                    this.Siyouryou = Tekiyo[4];
                }
                if (Tekiyo[5] == "")
                {
                    this.Ten = null;
                }
                else
                {
                    this.Ten = int.Parse(Tekiyo[5]);
                }
                if (Tekiyo[6] == "")
                {
                    this.Times = null;
                }
                else
                {
                    this.Times = int.Parse(Tekiyo[6]);
                }
                if (Tekiyo[7] == "")
                {
                    this.CommentCode1 = null;
                }
                else
                {
                    this.CommentCode1 = int.Parse(Tekiyo[7]);
                }
                this.CommentStr1 = Tekiyo[8];
                if (Tekiyo[9] == "")
                {
                    this.CommentCode2 = null;
                }
                else
                {
                    this.CommentCode2 = int.Parse(Tekiyo[9]);
                }
                this.CommentStr2 = Tekiyo[10];
                if (Tekiyo[11] == "")
                {
                    this.CommentCode3 = null;
                }
                else
                {
                    this.CommentCode3 = int.Parse(Tekiyo[11]);
                }
                this.CommentStr3 = Tekiyo[12];
            }
            else if (Tekiyo[0] == "TO")
            {
                int lineNum = Tekiyo.Length;
                // For TO lines a parse failure is caught, and the fields after the failing column
                // stay unset.
                try
                {
                    this.Siyouryou = Tekiyo[4];
                    if (Tekiyo[5] == "")
                    {
                        this.Ten = null;
                    }
                    else
                    {
                        this.Ten = int.Parse(Tekiyo[5]);
                    }
                    if (Tekiyo[6] == "")
                    {
                        this.Times = null;
                    }
                    else
                    {
                        this.Times = int.Parse(Tekiyo[6]);
                    }
                    if (Tekiyo[7] == "")
                    {
                        this.Tanni = null;
                    }
                    else
                    {
                        this.Tanni = int.Parse(Tekiyo[7]);
                    }
                    this.Tanka = Tekiyo[8];
                    this.TokuteiKizaiName = Tekiyo[9];
                    this.NameOrSize = Tekiyo[10];
                    if (Tekiyo[11] == "")
                    {
                        this.CommentCode1 = null;
                    }
                    else
                    {
                        this.CommentCode1 = int.Parse(Tekiyo[11]);
                    }
                    this.CommentStr1 = Tekiyo[12];
                    if (Tekiyo[13] == "")
                    {
                        this.CommentCode2 = null;
                    }
                    else
                    {
                        this.CommentCode2 = int.Parse(Tekiyo[13]);
                    }
                    this.CommentStr2 = Tekiyo[14];
                    if (Tekiyo[15] == "")
                    {
                        this.CommentCode3 = null;
                    }
                    else
                    {
                        this.CommentCode3 = int.Parse(Tekiyo[15]);
                    }
                    this.CommentStr3 = Tekiyo[16];
                }
                catch { }
            }
            else if (Tekiyo[0] == "CO")
            {
                int lineNum = Tekiyo.Length;
                // For CO lines a failure is caught in the same way, leaving the first comment slot
                // unset.
                try
                {
                    this.CommentCode1 = int.Parse(Tekiyo[3]);
                    this.CommentStr1 = Tekiyo[4];
                }
                catch { }
            }

            //摘要記録共通
            try
            {
                // LineNo and LocalNo are assigned before the identification and code columns are
                // parsed, so they stay set even if a later parse throws.
                this.LineNo = no;
                // prevRec and nextRec get the neighbouring raw lines when those exist, so the
                // first and last lines each leave one of them unset.
                if (no - 1 >= 0)
                {
                    this.prevRec = Connection[no - 1];
                }
                if (no + 1 <= Connection.Length - 1)
                {
                    this.nextRec = Connection[no + 1];
                }
                this.LocalNo = localno;

                //識別コード     
                if (Tekiyo[1] == "")
                {
                    this.recShinryoShikibetsu = null;
                    this.isTekiyo = 1;
                }
                else
                {
                    // Z1 to Z4 drop the letter, so "Z3" becomes 3. Other values must be plain
                    // integers.
                    if (Tekiyo[1] == "Z1" || Tekiyo[1] == "Z2" || Tekiyo[1] == "Z3" || Tekiyo[1] == "Z4")
                    {
                        this.recShinryoShikibetsu = int.Parse(Tekiyo[1].Substring(1));
                    }
                    else
                    {
                        this.recShinryoShikibetsu = int.Parse(Tekiyo[1]);
                    }
                    this.isTekiyo = 2;
                }

                // errmsg collects problems with the burden and code columns, separated by commas.
                // A "0" is reported like a missing value.
                if (Tekiyo[2] == "" || Tekiyo[2] == null) errmsg = "負担区分コードが存在しません,";
                else if (Tekiyo[2] == "0")
                {
                    errmsg = "負担区分コード(0),";
                }
                else this.FutanKubun = Tekiyo[2];

                if (Tekiyo[3] == "" || Tekiyo[3] == null) errmsg += "電算コードが存在しません";
                else if (Tekiyo[3] == "0")
                {
                    errmsg += "電算コード(0)";
                }
                else
                {
                    this.Dencd = int.Parse(Tekiyo[3]);
                }


                // A trailing comma remains when only the burden column had a problem, and it is
                // trimmed here.
                if (errmsg != null)
                {
                    errmsg = errmsg.TrimEnd(new char[] { ',' });
                }
            }
            catch { }
        }

        /// <summary>
        /// Checks up to four add-on slots of this code. Field 102 + 3j holds the add-on code, 100 +
        /// 3j the minimum age and 101 + 3j the maximum age, and "AA" or 0 disables a bound. When
        /// the age falls outside the range, the add-on code is reported if it appears from index i
        /// up to the next line with the identification set. The maximum is exclusive: a maximum of
        /// 6 rejects an age of 6.
        /// </summary>
        public string CheckNenreiKasan(RecDnInfo ri, int i)
        {
            string ret = "";
            if (this.Dencd.ToString().StartsWith("1"))
            {
                for (int j = 0; j < 4; j++)
                {
                    bool ok = true;
                    string tgtCode = ri.recmaster_s.getFieldValue(this.Dencd, 102 + j * 3);
                    if (int.Parse(tgtCode) != 0)
                    {
                        int minAge = 0, maxAge = 0;
                        string min = ri.recmaster_s.getFieldValue(this.Dencd, 100 + j * 3);
                        string max = ri.recmaster_s.getFieldValue(this.Dencd, 101 + j * 3);
                        // Ages are computed only when a bound is active, and the bounds apply only
                        // when the two ages agree.
                        if ((min != "AA" && int.Parse(min) != 0) || (max != "AA" && int.Parse(max) != 0))
                        {
                            minAge = this.getminAge(ri);
                            maxAge = this.getMaxAge(ri);
                        }

                        if (min != "AA" && int.Parse(min) != 0 && maxAge == minAge)
                        {
                            if (maxAge < int.Parse(min))
                            {
                                ok = false;
                            }
                        }
                        if (max != "AA" && int.Parse(max) != 0 && maxAge == minAge)
                        {
                            if (maxAge >= int.Parse(max))
                            {
                                ok = false;
                            }
                        }

                        if (!ok)
                        {
                            // The scan stops at the first line from i onward that has the
                            // identification set, including index i itself.
                            for (int k = i; k < ri.TJRecords.Length; k++)
                            {
                                if (k == ri.TJRecords.Length || ri.TJRecords[k].recShinryoShikibetsu != null)
                                {
                                    break;
                                }
                                if (int.Parse(tgtCode) == ri.TJRecords[k].Dencd)
                                {
                                    ret = ret + ri.recmaster_s.getFieldValue(this.Dencd, 102 + j * 3) + ",";
                                    ret = ret.TrimEnd(new char[] { ',' });
                                    break;
                                }
                            }

                        }
                    }
                }
            }
            if (ret != "")
            {
                ret = "患者年齢は注加算診療行為コード[" + ret + "]の上下限範囲対象外です。";
                ri.RecdnErrMSG.setcurrentMSG(RecdnInfoMSG.recdnInfo_CheckNenreiKasan_0, ret);
            }
            return ret;
        }
    }
}
