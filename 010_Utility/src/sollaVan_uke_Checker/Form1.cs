/*
 * Both grids are filled by Data.showData from the work tables, fg as read and fgEdit as rewritten.
 * Clicking a row in either grid stores its 患者番号 and 行番号 in _id and _recno; 保存 and 再変換 load and
 * update that line by those two values, and ShowGrids resets them to 0. _ymd starts as the current
 * month and is replaced by the IR record's month on 読込, then given to the rule lookups in 再変換.
 * Each handler runs through Run, so any exception becomes a log entry and a message box.
 */
using System;
using System.Drawing;
using System.IO;
using System.Text;
using System.Windows.Forms;
using C1.Win.C1FlexGrid;
using Utility;

namespace sollaVan_uke_Checker
{
    /// <summary>
    /// 電算レセプトコメントチェック: reads a UKE file into the work database (Utility.Data), shows the
    /// claim as read (grid "fg") and with its comments rewritten by rule (grid "fgEdit"), the patient
    /// of the chosen line, and saves a line's comment by hand or again by rule.
    /// </summary>
    public class Form1 : Form
    {
        private TextBox txtUke = new TextBox { Name = "txtUke", Location = new Point(80, 10), Width = 560 };
        private Button btnOpenDialog = new Button { Name = "btnOpenDialog", Text = "...", Location = new Point(645, 9), Width = 30 };
        private Button btnRead = new Button { Name = "btnRead", Text = "読込", Location = new Point(685, 9) };
        private Button btnClear = new Button { Name = "btnClear", Text = "クリア", Location = new Point(765, 9) };
        private Label lblMsg = new Label { Name = "lblMsg", Location = new Point(10, 40), AutoSize = true };
        private Label lblPatient = new Label { Name = "lblPatient", Location = new Point(10, 62), AutoSize = true };
        private C1FlexGrid fg = new C1FlexGrid { Name = "fg", Location = new Point(10, 85), Size = new Size(960, 250) };
        private C1FlexGrid fgEdit = new C1FlexGrid { Name = "fgEdit", Location = new Point(10, 345), Size = new Size(960, 250) };
        private TextBox txtCommentCode = new TextBox { Name = "txtCommentCode", Location = new Point(80, 607), Width = 100 };
        private TextBox txtCommentString = new TextBox { Name = "txtCommentString", Location = new Point(185, 607), Width = 455 };
        private Button btnSave = new Button { Name = "btnSave", Text = "保存", Location = new Point(645, 606) };
        private Button btnChange = new Button { Name = "btnChange", Text = "再変換", Location = new Point(725, 606) };

        /// <summary>The claim's month (yyyyMM01), as insertUke takes it from the IR record.</summary>
        private int _ymd = (int)comfn.ToNumber(DateTime.Now.ToString("yyyyMM01"));
        /// <summary>The chosen line: 患者番号 and 行番号 (0 when none).</summary>
        private double _id = 0;
        private int _recno = 0;

        public Form1()
        {
            this.Text = "電算レセプトコメントチェック";
            this.ClientSize = new Size(980, 640);
            foreach (C1FlexGrid g in new[] { fg, fgEdit })
            {
                g.ColumnInfo = "0,0,0,0,0,90,Columns:";
                // Cells are read-only; a comment is changed only through the text boxes below.
                g.AllowEditing = false;
                g.AutoResize = true;
                g.SelectionMode = SelectionModeEnum.Row;
                // Both grids share one handler, which reads the clicked grid from sender.
                g.Click += new EventHandler(this.fg_Click);
            }
            this.Controls.AddRange(new Control[] {
                new Label { Text = "UKE", Location = new Point(10, 13), AutoSize = true }, txtUke, btnOpenDialog, btnRead, btnClear,
                lblMsg, lblPatient, fg, fgEdit,
                new Label { Text = "コメント", Location = new Point(10, 610), AutoSize = true }, txtCommentCode, txtCommentString, btnSave, btnChange });
            btnOpenDialog.Click += new EventHandler(this.btnOpenDialog_Click);
            btnRead.Click += new EventHandler(this.btnRead_Click);
            btnClear.Click += new EventHandler(this.btnClear_Click);
            btnSave.Click += new EventHandler(this.btnSave_Click);
            btnChange.Click += new EventHandler(this.btnChange_Click);
        }

        private void btnOpenDialog_Click(object sender, EventArgs e)
        {
            using (OpenFileDialog ofd = new OpenFileDialog())
            {
                ofd.Title = "UKEファイル検索";
                ofd.Filter = "UKEファイル|*.UKE|すべてのファイル|*.*";
                if (ofd.ShowDialog() == DialogResult.OK)
                {
                    txtUke.Text = ofd.FileName;
                }
            }
        }

        /// <summary>
        /// 読込: empties the work database, reads the UKE file into it and shows both grids.
        /// </summary>
        private void btnRead_Click(object sender, EventArgs e)
        {
            Run(delegate
            {
                string uke = txtUke.Text.Trim();
                Data.deleteTable();
                Data.insertUke(uke, lblMsg);
                // The file is read a second time, as Shift-JIS, only to find the claim month.
                foreach (string line in File.ReadAllLines(uke, Encoding.GetEncoding("Shift-JIS")))
                {
                    string[] td = line.Split(',');
                    // Only an IR line whose month field exists and is not zero counts; "yyyyMM"
                    // plus "01" gives yyyyMM01. With several IR lines the last wins; with none,
                    // _ymd keeps its earlier value.
                    if (td[Const.UKE_RecType].ToUpper() == "IR" && td.Length > Const.UKE_IR_SeiYM && comfn.ToNumber(td[Const.UKE_IR_SeiYM]) != 0)
                    {
                        _ymd = (int)comfn.ToNumber(td[Const.UKE_IR_SeiYM] + "01");
                    }
                }
                ShowGrids();
            });
        }

        /// <summary>
        /// クリア: empties the work database.
        /// </summary>
        private void btnClear_Click(object sender, EventArgs e)
        {
            Run(delegate
            {
                Data.deleteTable();
                ShowGrids();
            });
        }

        /// <summary>
        /// A line chosen in either grid: its patient, and its comment as it will be sent.
        /// </summary>
        private void fg_Click(object sender, EventArgs e)
        {
            Run(delegate
            {
                C1FlexGrid g = (C1FlexGrid)sender;
                // Row 0 is the heading row, and -1 means no row is chosen.
                if (g.Row < 1)
                {
                    return;
                }
                // Columns are found by heading text, so their position in the grid does not
                // matter.
                _id = comfn.ToNumber(Convert.ToString(g[g.Row, Col(g, "患者番号")]));
                _recno = (int)comfn.ToNumber(Convert.ToString(g[g.Row, Col(g, "行番号")]));
                lblPatient.Text = Data.getPatientInfo(_id.ToString());
                // 保存 loads with the same argument, so the boxes show the comment of the record it
                // will update; blank when there is none.
                Data.uke u = Data.getTempData(_id, _recno, 2);
                txtCommentCode.Text = u == null ? "" : u.CommentCode1;
                txtCommentString.Text = u == null ? "" : u.CommentString1;
            });
        }

        /// <summary>
        /// 保存: the chosen line's comment as entered.
        /// </summary>
        private void btnSave_Click(object sender, EventArgs e)
        {
            Run(delegate
            {
                Data.uke u = Data.getTempData(_id, _recno, 2);
                if (u == null)
                {
                    return;
                }
                // Only the Edit_ fields change; the rest of the record is written back as loaded.
                u.Edit_CommentCode1 = txtCommentCode.Text.Trim();
                u.Edit_CommentString1 = txtCommentString.Text.Trim();
                Data.UpdateEditTable(u);
                // Only fgEdit is refreshed; fg keeps the data as read.
                Data.showData(fgEdit);
            });
        }

        /// <summary>
        /// 再変換: the chosen line's comment rewritten again by rule from the line as read.
        /// </summary>
        private void btnChange_Click(object sender, EventArgs e)
        {
            Run(delegate
            {
                Data.uke u = Data.getTempData(_id, _recno, 1);
                if (u == null)
                {
                    return;
                }
                // getData and getShinryokouiName run before changeComments, so the rewrite works
                // on the line refreshed for month _ymd.
                u.Status = "";
                Data.getData(ref u, _ymd);
                u.Name = Data.getShinryokouiName(u.Code, _ymd);
                Data.changeComments(ref u, _ymd);
                Data.UpdateEditTable(u);
                Data.showData(fgEdit);
                // The boxes show the rewritten comment, ready to be changed and saved again.
                txtCommentCode.Text = u.Edit_CommentCode1;
                txtCommentString.Text = u.Edit_CommentString1;
            });
        }

        private void ShowGrids()
        {
            Data.showData(fg);
            Data.showData(fgEdit);
            lblPatient.Text = "";
            txtCommentCode.Text = "";
            txtCommentString.Text = "";
            // Clearing the choice means 保存 and 再変換 do nothing useful until a row is clicked again.
            _id = 0;
            _recno = 0;
        }

        /// <summary>The column whose heading is name.</summary>
        private static int Col(C1FlexGrid g, string name)
        {
            // Scans the headings left to right and returns the first match, or -1 when none
            // matches.
            for (int c = 0; c < g.Cols.Count; c++)
            {
                if (Convert.ToString(g[0, c]) == name)
                {
                    return c;
                }
            }
            return -1;
        }

        /// <summary>Runs a command; an error is logged and shown.</summary>
        private void Run(MethodInvoker job)
        {
            try
            {
                // The wait cursor is restored in finally, even when the command fails.
                Cursor.Current = Cursors.WaitCursor;
                job();
            }
            catch (Exception ex)
            {
                // The exception is not rethrown, so the form stays open with whatever the command
                // had done before failing.
                Const.Logger.Error(ex.Message);
                MessageBox.Show(ex.Message, this.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
            finally
            {
                Cursor.Current = Cursors.Default;
            }
        }
    }
}
