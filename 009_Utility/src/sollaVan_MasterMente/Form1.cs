/*
 * Maintains a table named コメント in the master database (Const.connMaster) and a table named
 * 使用したコメント in the client database (Const.connClient) from one form with three tabs. The first tab
 * lists used comments and deletes the rows the user selects. The second tab searches the comment
 * table: setComment fills the grid, showComment copies one row into the edit fields, and
 * btnUpdate_Click or btnDelete_Click writes the change and then reruns the search. The third tab
 * reads an Excel sheet into a grid, lets the user map its columns to table fields, backs up the
 * master database file, empties the table and inserts every sheet row. Form1_Load prepares the
 * controls and sets _isLoad; the first Activated after that fills both grids.
 */
using System;
using System.IO;
using System.Text;
using System.Data;
using System.Data.OleDb;
using System.Windows.Forms;
using Utility;

namespace sollaVan_MasterMente
{
    public partial class Form1 : Form
    {
        /// <summary>
        /// Set only at the end of a load that did not throw; Form1_Activated reads it once and
        /// clears it, so the two grids are filled on the first activation and not again when the
        /// window is reactivated later.
        /// </summary>
        private bool _isLoad = false;
        /// <summary>
        /// Except for the leading empty entry, each entry is a column name of the コメント table, and
        /// setComment puts the chosen text straight into its where clause as the column to filter
        /// on. Picking the empty entry leaves cboSearchKey.Text empty, which setComment treats as
        /// no filter.
        /// </summary>
        private string[] _SearchKeys = { "", "コメント", "分類", "KU_DENCD", "診療区分", "診療コード", "診療行為", "診療区分分類名", "開始日", "終了日", "レコード識別" };
        //レコード識別： 0 変更なし 1 抹消 2 復活 3 新規 4 変更 5 廃止
        private string[] _レコード識別 = { "変更なし", "抹消", "復活", "新規", "変更", "廃止" };

        /// <summary>
        /// コンストラクタ
        /// </summary>
        public Form1()
        {
            // Creates and lays out the controls; grid data is loaded later, in Form1_Activated.
            InitializeComponent();
        }

        #region 画面イベント

        /// <summary>
        /// フォームロードイベント
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void Form1_Load(object sender, EventArgs e)
        {
            try
            {
                //フォームタイトルにバージョンを表示
                this.Text = "電算コメントツールマスタメンテ  - ver. " + Application.ProductVersion;

                //コメント取込タブ
                txtCommentImportExcel.Text = "";
                // The import grid starts empty, and the mapping panel stays disabled until
                // txtCommentImportExcel_TextChanged finds an existing file.
                chkCommentImportExcelOpttion1stFlds.Checked = false;
                fgCommentImportExcel.Rows.Count = 0;
                lblCommentImportMsg.Text = "";
                this.pnlCommentImportExcelSub.Enabled = false;

                //検索キー・項目
                this.clearCommentTab(true);
                // Fills the search key list before the edit combo lists; both must be ready before
                // Form1_Activated runs the first search.
                this.setSearchKeyList();
                // Reads the distinct 診療区分分類名 values from the master database; a failure there is
                // reported inside that method and does not stop the rest of the load.
                this.set診療区分分類名List();
                // The record type names are added in array order, so a name's index in the list is
                // the number btnUpdate_Click stores for it.
                this.cboレコード識別.Items.AddRange(this._レコード識別);

                //使用したコメントタブ
                this.lblMsg.Text = "";

                // Set last, so an exception in any step above leaves the flag false and
                // Form1_Activated then loads nothing.
                this._isLoad = true;
            }
            catch (Exception ex)
            {
                // Every handler in this form follows this pattern: log the message, then show it
                // in a warning box, so a failure never closes the form.
                Const.Logger.Error(ex.Message);
                MessageBox.Show(ex.Message, this.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }
        /// <summary>
        /// Activatedイベント
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void Form1_Activated(object sender, EventArgs e)
        {
            try
            {
                // The flag is cleared before the loads run, so an exception in either load cannot
                // make every later activation retry it.
                if (this._isLoad)
                {
                    this._isLoad = false;

                    // Both lists are filled here instead of in Form1_Load; setComment also moves
                    // focus to the comment grid.
                    this.setUseComment();
                    this.setComment();
                }
            }
            catch (Exception ex)
            {
                Const.Logger.Error(ex.Message);
                MessageBox.Show(ex.Message, this.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }

        /// <summary>
        /// KeyPressイベント
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void Form1_KeyPress(object sender, KeyPressEventArgs e)
        {
            try
            {
                // KeyPreview is on, so the form sees every key first; marking Enter as handled
                // keeps the character from reaching the focused control, while Form1_KeyDown does
                // the actual focus movement.
                if (e.KeyChar == (char)Keys.Return)
                {
                    e.Handled = true;
                }
            }
            catch (Exception ex)
            {
                Const.Logger.Error(ex.Message);
                MessageBox.Show(ex.Message, this.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }

        /// <summary>
        /// KeyDownイベント
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void Form1_KeyDown(object sender, KeyEventArgs e)
        {
            Control c;

            try
            {
                switch (e.KeyCode)
                {
                    // Enter acts like Tab on this form, with three exceptions handled first, each
                    // of which ends the case with break.
                    case Keys.Return:
                        //LastFocused以外でもEnterによって、フォーカスを次コントロールに移動させる
                        c = this.ActiveControl;

                        //検索ワード改行押下時
                        if (c.Name == this.txtSearchWord.Name)
                        {
                            // Only moves focus to the search button; a second Enter press on the
                            // focused button is what runs the search.
                            this.btnSearch.Focus();
                            break;
                        }
                        //終了日改行押下時
                        if (c.Name == this.dtp終了日.Name)
                        {
                            // The end date is the last date field, so Enter there goes back to the
                            // first edit field instead of to the record type combo or the buttons
                            // below it.
                            this.txtコメント.Focus();
                            break;
                        }
                        //コメント一覧にフォーカスがあり、エンターが押された場合の対応をshowComment()で記載する。
                        if (c.Name == this.fgComment.Name)
                        {
                            // Enter on a grid row loads that row into the edit fields, just like a
                            // double click.
                            this.showComment();
                            break;
                        }

                        // Walks forward through the tab order from the active control and stops
                        // only at a TextBox, ComboBox or DateTimePicker that is both a tab stop
                        // and enabled; labels, buttons and grids are stepped over.
                        while (true)
                        {
                            c = this.GetNextControl(c, true);
                            if (c is TextBox || c is ComboBox || c is DateTimePicker)
                            {
                                if (c.TabStop && c.Enabled)
                                {
                                    c.Focus();
                                    break;
                                }
                            }
                        }
                        break;
                }
            }
            catch (Exception ex)
            {
                Const.Logger.Error(ex.Message);
                MessageBox.Show(ex.Message, this.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }

        #endregion

        #region コメント取込のイベントメソッド

        /// <summary>
        /// Excelファイル指定ボタンクリック
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void btnOpenDialogCommentImportExcel_Click(object sender, EventArgs e)
        {

            try
            {
                // The dialog is disposed when the using block ends, whether or not a file was
                // chosen.
                using (OpenFileDialog ofd = new OpenFileDialog())
                {
                    ofd.Title = "Excelファイル検索";
                    ofd.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory);
                    ofd.Filter = "Excelファイル|*.xlsx|すべてのファイル|*.*";

                    if (ofd.ShowDialog() == DialogResult.OK)
                    {
                        // Setting the path fires txtCommentImportExcel_TextChanged, which loads
                        // the sheet into the grid and builds the column lists.
                        this.txtCommentImportExcel.Text = ofd.FileName;

                        // Done after the path is set: if the box was unchecked, this fires
                        // chkCommentImportExcelOpttion1stFlds_CheckedChanged, which rebuilds the
                        // lists from the header row of the grid just loaded; if it was already
                        // checked, the lists built during the text change already used the
                        // headers.
                        this.chkCommentImportExcelOpttion1stFlds.Checked = true;
                        this.txtCommentImportExcel.Focus();
                    }
                }
            }
            catch (Exception ex)
            {
                Const.Logger.Error(ex.Message);
                MessageBox.Show(ex.Message, this.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }
        /// <summary>
        /// Excelファイルパスの変更イベント
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void txtCommentImportExcel_TextChanged(object sender, EventArgs e)
        {
            try
            {
                // This runs on every edit of the path box, so typing a path reloads the grid each
                // time the text names an existing file.
                string excelPath = txtCommentImportExcel.Text.Trim();
                //Excelファイルが存在しなければ展開しない
                this.pnlCommentImportExcelSub.Enabled =
                    System.IO.File.Exists(excelPath);
                // A path that does not exist only disables the mapping panel; the grid and lists
                // keep what was loaded before.
                if (!this.pnlCommentImportExcelSub.Enabled)
                {
                    return;
                }

                //念のためデータソースを外してユーザによる書き換えを抑止する
                this.fgCommentImportExcel.DataSource = null;

                // Both calls read the file at the trimmed path into the grid; the grid is then the
                // only source that setCombobox and the import read from.
                this.fgCommentImportExcel.LoadExcelSheetNames(excelPath);
                this.fgCommentImportExcel.LoadGrid(excelPath, C1.Win.C1FlexGrid.FileFormatEnum.Excel, C1.Win.C1FlexGrid.FileFlags.None);
                // Must run after the grid is loaded, because the list entries are taken from the
                // grid's columns and first row.
                this.setCombobox();
            }
            catch (Exception ex)
            {
                Const.Logger.Error(ex.Message);
                MessageBox.Show(ex.Message, this.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }

        }
        /// <summary>
        /// Combobox設定
        /// </summary>
        private void setCombobox()
        {
            try
            {
                // With no columns loaded there is nothing to map, and the lists keep their old
                // entries.
                if (this.fgCommentImportExcel.Cols.Count <= 0)
                {
                    return;
                }

                string[] items = null;
                int i = 0;

                //見た目上のカラムが英字の列
                for (int c = 1; c < this.fgCommentImportExcel.Cols.Count; c++)
                {
                    // The array grows by one for each grid column from column 1 on, so entry i
                    // always stands for grid column i + 1; the import relies on this when it reads
                    // column SelectedIndex + 1.
                    Array.Resize(ref items, i + 1);
                    if (this.chkCommentImportExcelOpttion1stFlds.Checked)
                    {
                        // With the header option on, row 0 supplies the names; for example,
                        // headers コメント and 分類 in grid columns 1 and 2 become entries 0 and 1.
                        items[i] = this.fgCommentImportExcel[0, c].ToString().Trim();
                    }
                    else
                    {
                        // Without headers the entries are 列1, 列2 and so on, numbered after their
                        // grid columns; none of them starts with a field label, so no list gets a
                        // preselection below.
                        items[i] = "列" + c;
                    }
                    i++;
                }

                // All ten mapping lists are cleared and refilled with the same entries, so any
                // earlier choices are lost whenever the file or the header option changes.
                this.cboCommentImportExcelFdComment.Items.Clear();
                this.cboCommentImportExcelFdBunrui.Items.Clear();
                this.cboCommentImportExcelFdKuDencd.Items.Clear();
                this.cboCommentImportExcelFdShinryokbn.Items.Clear();
                this.cboCommentImportExcelFdShinryoCode.Items.Clear();
                this.cboCommentImportExcelFdShinryoName.Items.Clear();
                this.cboCommentImportExcelFdStartYmd.Items.Clear();
                this.cboCommentImportExcelFdShinryokbnName.Items.Clear();
                this.cboCommentImportExcelFdEndYmd.Items.Clear();
                this.cboCommentImportExcelFdRecType.Items.Clear();

                this.cboCommentImportExcelFdComment.Items.AddRange(items);
                this.cboCommentImportExcelFdBunrui.Items.AddRange(items);
                this.cboCommentImportExcelFdKuDencd.Items.AddRange(items);
                this.cboCommentImportExcelFdShinryokbn.Items.AddRange(items);
                this.cboCommentImportExcelFdShinryoCode.Items.AddRange(items);
                this.cboCommentImportExcelFdShinryoName.Items.AddRange(items);
                this.cboCommentImportExcelFdStartYmd.Items.AddRange(items);
                this.cboCommentImportExcelFdShinryokbnName.Items.AddRange(items);
                this.cboCommentImportExcelFdEndYmd.Items.AddRange(items);
                this.cboCommentImportExcelFdRecType.Items.AddRange(items);

                // Each list preselects the first entry that begins with its label's text, ignoring
                // case; FindString gives -1 when nothing matches, which leaves the list
                // unselected. Because it matches by prefix, a header 診療区分分類名 placed before 診療区分
                // would also be chosen for the 診療区分 field.
                this.cboCommentImportExcelFdComment.SelectedIndex =
                    this.cboCommentImportExcelFdComment.FindString(this.lblCommentImportExcelFdComment.Text);
                this.cboCommentImportExcelFdBunrui.SelectedIndex =
                    this.cboCommentImportExcelFdBunrui.FindString(this.lblCommentImportExcelFdBunrui.Text);
                this.cboCommentImportExcelFdKuDencd.SelectedIndex =
                    this.cboCommentImportExcelFdKuDencd.FindString(this.lblCommentImportExcelFdKuDencd.Text);
                this.cboCommentImportExcelFdShinryokbn.SelectedIndex =
                    this.cboCommentImportExcelFdShinryokbn.FindString(this.lblCommentImportExcelFdShinryokbn.Text);
                this.cboCommentImportExcelFdShinryoCode.SelectedIndex =
                    this.cboCommentImportExcelFdShinryoCode.FindString(this.lblCommentImportExcelFdShinryoCode.Text);
                this.cboCommentImportExcelFdShinryoName.SelectedIndex =
                    this.cboCommentImportExcelFdShinryoName.FindString(this.lblCommentImportExcelFdShinryoName.Text);
                this.cboCommentImportExcelFdStartYmd.SelectedIndex =
                    this.cboCommentImportExcelFdStartYmd.FindString(this.lblCommentImportExcelFdStartYmd.Text);
                this.cboCommentImportExcelFdShinryokbnName.SelectedIndex =
                    this.cboCommentImportExcelFdShinryokbnName.FindString(this.lblCommentImportExcelFdShinryokbnName.Text);
                this.cboCommentImportExcelFdEndYmd.SelectedIndex =
                    this.cboCommentImportExcelFdEndYmd.FindString(this.lblCommentImportExcelFdEndYmd.Text);
                this.cboCommentImportExcelFdRecType.SelectedIndex =
                    this.cboCommentImportExcelFdRecType.FindString(this.lblCommentImportExcelFdRecType.Text);
            }
            catch
            {
                // Exceptions go on to the caller, which logs and shows them.
                throw;
            }
        }

        /// <summary>
        /// 先頭行をフィールド名とするチェック変更イベント
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void chkCommentImportExcelOpttion1stFlds_CheckedChanged(object sender, EventArgs e)
        {
            // Rebuilds the lists so their entries switch between header names and 列n names to
            // match the checkbox.
            this.setCombobox();
        }
        /// <summary>
        /// インポート開始ボタンクリック
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void btnCommentImportExcelExecute_Click(object sender, EventArgs e)
        {
            try
            {
                // All ten field mappings must be chosen; the checks only collect the result, so a
                // single message covers however many are missing.
                bool isValid = true;

                if (this.cboCommentImportExcelFdComment.SelectedIndex == -1)
                {
                    isValid = false;
                }
                if (this.cboCommentImportExcelFdBunrui.SelectedIndex == -1)
                {
                    isValid = false;
                }
                if (this.cboCommentImportExcelFdKuDencd.SelectedIndex == -1)
                {
                    isValid = false;
                }
                if (this.cboCommentImportExcelFdShinryokbn.SelectedIndex == -1)
                {
                    isValid = false;
                }
                if (this.cboCommentImportExcelFdShinryoCode.SelectedIndex == -1)
                {
                    isValid = false;
                }
                if (this.cboCommentImportExcelFdShinryoName.SelectedIndex == -1)
                {
                    isValid = false;
                }
                if (this.cboCommentImportExcelFdStartYmd.SelectedIndex == -1)
                {
                    isValid = false;
                }
                if (this.cboCommentImportExcelFdShinryokbnName.SelectedIndex == -1)
                {
                    isValid = false;
                }
                if (this.cboCommentImportExcelFdEndYmd.SelectedIndex == -1)
                {
                    isValid = false;
                }
                if (this.cboCommentImportExcelFdRecType.SelectedIndex == -1)
                {
                    isValid = false;
                }

                if (isValid == false)
                {
                    MessageBox.Show("フィールドを指定してください。", this.Text, MessageBoxButtons.OK, MessageBoxIcon.Hand);
                    return;
                }

                // Nothing has changed yet at this point, so answering No leaves the database as it
                // was.
                if (MessageBox.Show("インポートを開始します。よろしいですか？", this.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                    != DialogResult.Yes)
                {
                    return;
                }

                // DoEvents is called after each label change so that the message repaints while
                // the long-running work blocks the UI thread.
                Cursor.Current = Cursors.WaitCursor;

                lblCommentImportMsg.Text = "";
                Application.DoEvents();

                // Disables the whole import tab content, including the file path, for the
                // duration; the finally block enables it again on success or failure.
                this.pnlCommentImportExcelMain.Enabled = false;
                Const.Logger.Info(new string('-', 100));
                Const.Logger.Info("インポート");

                //mdb(masterDB)バックアップ
                lblCommentImportMsg.Text = "mdbをバックアップ中...";
                Application.DoEvents();
                string strFileSorce = Const.mdbMaster;
                // The backup is named after today's date and written to the application folder;
                // since File.Copy is told to overwrite, a second import on the same day replaces
                // that day's copy.
                string strFileDist = Const.AppPath + "\\sollaVan" + DateTime.Now.ToString("yyyyMMdd") + ".mdb";
                Const.Logger.Info(strFileSorce + " → " + strFileDist, "退避");
                // The copy is made before the delete below, so if the copy throws, the table is
                // not touched.
                File.Copy(strFileSorce, strFileDist, true);
                lblCommentImportMsg.Text = "";
                Application.DoEvents();

                //コメントテーブルインポート
                StringBuilder sb = new StringBuilder();
                // A single connection serves the delete and every insert.
                using (OleDbConnection conn = new OleDbConnection())
                {
                    conn.ConnectionString = Const.connMaster;
                    conn.Open();

                    OleDbCommand cmd = new OleDbCommand();

                    lblCommentImportMsg.Text = "コメントテーブルを削除中...";
                    Application.DoEvents();

                    //コメントテーブル削除
                    cmd = conn.CreateCommand();
                    // Every row is removed before the sheet is read in, so the table afterwards
                    // holds only the imported rows. The delete and the inserts are separate
                    // statements; if an insert throws, the rows already written stay and the
                    // backup copy is the only record of the earlier contents.
                    cmd.CommandText = "delete from コメント ";
                    Const.Logger.Info(cmd.CommandText, "delete");
                    cmd.ExecuteNonQuery();
                    cmd.Dispose();
                    lblCommentImportMsg.Text = "";
                    Application.DoEvents();

                    //Excel → コメントテーブル挿入
                    int firstRow = 0;
                    // When the first row holds field names, row 0 is skipped and data starts at
                    // grid row 1.
                    if (chkCommentImportExcelOpttion1stFlds.Checked)
                    {
                        firstRow = 1;
                    }
                    for (int i = firstRow; i < fgCommentImportExcel.Rows.Count; i++)
                    {
                        // Each row gets a new command, so the parameter list starts empty for
                        // every insert.
                        cmd = conn.CreateCommand();
                        sb.Length = 0;

                        sb.Append("insert into コメント ");
                        sb.Append("(コメント, 分類, KU_DENCD, 診療区分, 診療コード, 診療行為, 開始日, 診療区分分類名, 終了日, レコード識別) values ( ");
                        // OleDb binds parameters by position, not by name, so each AddWithValue
                        // must come in the same order as the question marks in the text; the names
                        // given here have no effect on binding.
                        sb.Append("?").Append(", ");
                        cmd.Parameters.AddWithValue("@コメント", Convert.ToString(fgCommentImportExcel[i, cboCommentImportExcelFdComment.SelectedIndex + 1]));
                        sb.Append("?").Append(", ");
                        cmd.Parameters.AddWithValue("@分類", Convert.ToString(fgCommentImportExcel[i, cboCommentImportExcelFdBunrui.SelectedIndex + 1]));
                        sb.Append("?").Append(", ");
                        cmd.Parameters.AddWithValue("@KU_DENCD", Convert.ToString(fgCommentImportExcel[i, cboCommentImportExcelFdKuDencd.SelectedIndex + 1]));
                        sb.Append("?").Append(", ");
                        cmd.Parameters.AddWithValue("@診療区分", Convert.ToString(fgCommentImportExcel[i, cboCommentImportExcelFdShinryokbn.SelectedIndex + 1]));
                        sb.Append("?").Append(", ");
                        cmd.Parameters.AddWithValue("@診療コード", Convert.ToString(fgCommentImportExcel[i, cboCommentImportExcelFdShinryoCode.SelectedIndex + 1]));
                        sb.Append("?").Append(", ");
                        cmd.Parameters.AddWithValue("@診療行為", Convert.ToString(fgCommentImportExcel[i, cboCommentImportExcelFdShinryoName.SelectedIndex + 1]));
                        // The start date is not a parameter: the number that comfn.ToNumber
                        // returns for the cell text is written into the statement as a literal,
                        // between the sixth and seventh placeholders, so the seventh parameter
                        // binds to 診療区分分類名, matching the column list.
                        sb.Append(comfn.ToNumber(fgCommentImportExcel[i, cboCommentImportExcelFdStartYmd.SelectedIndex + 1].ToString()).ToString()).Append(", ");
                        sb.Append("?").Append(", ");
                        cmd.Parameters.AddWithValue("@診療区分分類名", Convert.ToString(fgCommentImportExcel[i, cboCommentImportExcelFdShinryokbnName.SelectedIndex + 1]));
                        //終了年月日、レコード区分はnullを許容
                        if (fgCommentImportExcel[i, cboCommentImportExcelFdEndYmd.SelectedIndex + 1] == null)
                        {
                            // An empty end date cell is stored as 0, the same value the edit tab
                            // writes for a comment with no end date.
                            sb.Append("0").Append(", ");
                        }
                        else
                        {
                            sb.Append(comfn.ToNumber(fgCommentImportExcel[i, cboCommentImportExcelFdEndYmd.SelectedIndex + 1].ToString()).ToString()).Append(", ");
                        }
                        // An empty record type cell is also stored as 0, the index of 変更なし in
                        // _レコード識別.
                        if (fgCommentImportExcel[i, cboCommentImportExcelFdRecType.SelectedIndex + 1] == null)
                        {
                            sb.Append("0");
                        }
                        else
                        {
                            sb.Append(comfn.ToNumber(fgCommentImportExcel[i, cboCommentImportExcelFdRecType.SelectedIndex + 1].ToString()).ToString());
                        }
                        sb.Append(")");

                        // The statement text is only complete here; it is logged before running,
                        // so the log shows the last statement tried if the insert throws.
                        cmd.CommandText = sb.ToString();
                        Const.Logger.Info(cmd.CommandText, "insert");

                        // The number shown is the grid row index, which matches the sheet row when
                        // the header row is skipped.
                        lblCommentImportMsg.Text = "インポート中...  " + i.ToString() + "行目";
                        Application.DoEvents();

                        cmd.ExecuteNonQuery();
                        cmd.Dispose();
                    }

                    conn.Close();
                }

                // The list on the edit tab is reloaded without a filter so it shows the imported
                // rows.
                Const.Logger.Info(new string('-', 100));

                //コメントテーブル再取得
                this.setComment();

                lblCommentImportMsg.Text = "";
                Application.DoEvents();
                MessageBox.Show("インポートが完了しました。", this.Text, MessageBoxButtons.OK, MessageBoxIcon.Information);

            }
            catch (Exception ex)
            {
                Const.Logger.Error(ex.Message);
                MessageBox.Show(ex.Message, this.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
            finally
            {
                // Runs on success, failure or return after the confirmation, restoring the cursor
                // and the tab's controls.
                Cursor.Current = Cursors.Default;
                lblCommentImportMsg.Text = "";
                Application.DoEvents();

                this.pnlCommentImportExcelMain.Enabled = true;
            }
        }

        #endregion

        #region コメント使用履歴のイベントメソッド

        /// <summary>
        /// 使用したコメント一覧表示
        /// </summary>
        private void setUseComment()
        {
            try
            {
                // Reads the used comments from the client database, not the master one; コメント comes
                // first, so grid column 0 holds the comment text that the delete handler matches
                // on.
                StringBuilder sb = new StringBuilder { Length = 0 };
                sb.Append("select コメント, 診療区分 ");
                sb.Append("from 使用したコメント ");
                sb.Append("order by 使用日, 診療区分, コメント");

                OleDbDataAdapter da = new OleDbDataAdapter(sb.ToString(), Const.connClient);
                DataSet ds = new DataSet();
                da.Fill(ds);

                // Binding replaces the grid's rows; row 0 stays the header row, which is why the
                // loops below begin at row 1.
                this.fgUseComment.DataSource = ds.Tables[0];

                this.fgUseComment.Focus();
            }
            catch (Exception ex)
            {
                Const.Logger.Error(ex.Message);
                MessageBox.Show(ex.Message, this.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }
        /// <summary>
        /// 使用したコメント削除
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void btnDeleteUseComment_Click(object sender, EventArgs e)
        {
            try
            {
                //選択件数
                int cnt = 0;
                // The grid uses list-box selection, so any set of rows can be selected; this
                // counts them.
                for (int i = 1; i < fgUseComment.Rows.Count; i++)
                {
                    if (fgUseComment.Rows[i].Selected)
                    {
                        cnt++;
                    }
                }
                // With nothing selected the button does nothing and shows no message.
                if (cnt == 0)
                {
                    return;
                }

                //削除確認
                string msg = "以下の" + cnt.ToString() + "行が選択されています。\r\n";
                // Lists each selected row with its grid row number and at most its first 20
                // characters, so a comment of 25 characters shows only its first 20.
                for (int i = 1; i < fgUseComment.Rows.Count; i++)
                {
                    if (fgUseComment.Rows[i].Selected)
                    {
                        string preview = fgUseComment[i, 0].ToString();
                        if (preview.Length > 20)
                        {
                            preview = preview.Substring(0, 20);
                        }
                        msg += i.ToString() + "行目： " + preview + "\r\n";
                    }
                }
                msg += "削除してもよろしいですか？";
                if (MessageBox.Show(msg, this.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) != DialogResult.Yes)
                {
                    return;
                }

                // Disabled so that the selection cannot change while the rows are deleted; the
                // finally block turns them back on.
                fgUseComment.Enabled = false;
                this.btnDeleteUseComment.Enabled = false;

                //コメントデータテーブルを削除．
                Const.Logger.Info(new string('-', 100));
                Const.Logger.Info("使用したコメントの削除");

                using (OleDbConnection conn = new OleDbConnection())
                {
                    conn.ConnectionString = Const.connClient;
                    conn.Open();

                    StringBuilder sb = new StringBuilder();
                    OleDbCommand cmd = new OleDbCommand();
                    // One delete runs per selected row, in grid order, on a single connection.
                    for (int i = 1; i < fgUseComment.Rows.Count; i++)
                    {
                        if (fgUseComment.Rows[i].Selected)
                        {
                            // The delete matches on the comment text alone, so it removes every
                            // row in 使用したコメント with that text, including rows with another 診療区分 and
                            // rows not selected in the grid.
                            string comment = fgUseComment[i, 0].ToString();
                            cmd = conn.CreateCommand();

                            sb.Length = 0;
                            sb.Append("delete from 使用したコメント where コメント = ?");
                            cmd.Parameters.AddWithValue("@コメント", comment);
                            cmd.CommandText = sb.ToString();
                            Const.Logger.Error(cmd.CommandText, "delete");

                            // The row number shown is the grid row index of the selected row.
                            lblMsg.Text = "削除中...  " + i.ToString() + "行目";
                            Application.DoEvents();

                            cmd.ExecuteNonQuery();
                            cmd.Dispose();
                        }
                    }

                    conn.Close();
                }

                Const.Logger.Info(new string('-', 100));

                lblMsg.Text = "";
                Application.DoEvents();
                MessageBox.Show("削除しました。", this.Text, MessageBoxButtons.OK, MessageBoxIcon.Information);

                // Reloads the list so the deleted rows disappear from the grid.
                this.setUseComment();
            }
            catch (Exception ex)
            {
                Const.Logger.Error(ex.Message);
                MessageBox.Show(ex.Message, this.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
            finally
            {
                fgUseComment.Enabled = true;
                this.btnDeleteUseComment.Enabled = true;

            }
        }

        #endregion

        #region コメントテーブルのイベントメソッド

        /// <summary>
        /// 各項目を初期化
        /// </summary>
        private void clearCommentTab(bool isAllClear = true)
        {
            // A full clear also empties the search key and word; btnAdd_Click, btnUpdate_Click and
            // btnDelete_Click pass false so the current search stays and setComment(true) can
            // rerun it.
            if (isAllClear)
            {
                this.cboSearchKey.Text = "";
                this.txtSearchWord.Text = "";

                this.cboSearchKey.Focus();
            }

            // An empty ID label is what btnUpdate_Click and btnDelete_Click read as ID 0, meaning
            // no record is loaded.
            this.lblID.Text = "";
            this.txtコメント.Text = "";
            this.txt分類.Text = "";
            this.txt診療コード.Text = "";
            this.txt診療区分.Text = "";
            this.txt診療行為.Text = "";
            this.txtKU_DENCD.Text = "";
            this.cbo診療区分分類名.Text = "";
            // The date pickers cannot be blank, so they are reset to now; an unchecked end date is
            // what btnUpdate_Click stores as 0.
            this.dtp開始日.Value = DateTime.Now;
            this.dtp終了日.Value = DateTime.Now;
            this.dtp終了日.Checked = false;
            // Clearing the index first and then the text empties the editable combo whether or not
            // a list entry was selected.
            this.cboレコード識別.SelectedIndex = -1;
            this.cboレコード識別.Text = "";

            // Both actions stay off until btnAdd_Click or showComment turns them on.
            this.btnUpdate.Enabled = false;
            this.btnDelete.Enabled = false;
        }

        /// <summary>
        /// 検索キー一覧セット
        /// </summary>
        private void setSearchKeyList()
        {
            // Clearing first keeps the list from holding the keys twice if this runs again.
            this.cboSearchKey.Items.Clear();
            this.cboSearchKey.Items.AddRange(this._SearchKeys);
            this.cboSearchKey.Text = "";
        }
        /// <summary>
        /// 診療区分分類名一覧セット
        /// </summary>
        private void set診療区分分類名List()
        {
            // Cleared before the query, so if the query fails the list stays empty rather than
            // stale.
            this.cbo診療区分分類名.Items.Clear();

            try
            {
                using (OleDbConnection conn = new OleDbConnection())
                {
                    StringBuilder sb = new StringBuilder();
                    conn.ConnectionString = Const.connMaster;
                    conn.Open();
                    OleDbCommand cmd = new OleDbCommand();

                    cmd = conn.CreateCommand();
                    sb.Length = 0;
                    // Grouping by the one column yields each distinct 診療区分分類名 once, sorted.
                    sb.Append("select 診療区分分類名 ");
                    sb.Append("from コメント ");
                    sb.Append("group by 診療区分分類名 ");
                    sb.Append("order by 診療区分分類名 ");
                    cmd.CommandText = sb.ToString();
                    OleDbDataReader dr = cmd.ExecuteReader();
                    while (dr.Read())
                    {
                        // Values are trimmed before they are added; the combo stays editable, so a
                        // new name can still be typed.
                        this.cbo診療区分分類名.Items.Add(dr["診療区分分類名"].ToString().Trim());
                    }
                    dr.Close();
                    cmd.Dispose();

                    conn.Close();
                }
            }
            catch (Exception ex)
            {
                Const.Logger.Error(ex.Message);
                MessageBox.Show(ex.Message, this.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }

        /// <summary>
        /// 検索ボタンクリック
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void btnSearch_Click(object sender, EventArgs e)
        {
            // Passing true applies the search key and word; every other caller without true shows
            // the whole table.
            this.setComment(true);
        }
        /// <summary>
        /// コメント一覧表示
        /// </summary>
        private void setComment(bool isSearch = false)
        {
            try
            {
                StringBuilder sb = new StringBuilder();
                bool hasWord = false;
                sb.Length = 0;
                sb.Append("select ID, コメント, 分類, KU_DENCD, 診療区分, 診療コード, 診療行為, 診療区分分類名, 開始日, 終了日, レコード識別 ");
                sb.Append("from コメント ");
                // Filters only when a key is chosen and the trimmed word is not empty; otherwise
                // all rows are listed in ID order.
                if (isSearch && this.cboSearchKey.Text != "" && this.txtSearchWord.Text.Trim() != "")
                {
                    // The chosen key is written into the statement as the column name; only the
                    // search word goes in as a parameter.
                    sb.Append("where ").Append(this.cboSearchKey.Text).Append(" like ? ");
                    hasWord = true;
                }
                sb.Append("order by ID");

                OleDbDataAdapter da = new OleDbDataAdapter(sb.ToString(), Const.connMaster);
                if (hasWord)
                {
                    // The word is wrapped in % on both sides, so the match is a contains search:
                    // key 分類 with word ab selects rows whose 分類 has ab anywhere in it.
                    da.SelectCommand.Parameters.AddWithValue("@word", "%" + this.txtSearchWord.Text.Trim() + "%");
                }
                DataSet ds = new DataSet();
                da.Fill(ds);

                // ID is the first column selected, so grid column 0 holds it; showComment reads
                // the ID from there.
                this.fgComment.DataSource = ds.Tables[0];
                // Row 0 is the header, so row 1 is the first record; Enter on the grid then loads
                // that row.
                this.fgComment.Row = 1;

                this.fgComment.Focus();
            }
            catch (Exception ex)
            {
                Const.Logger.Error(ex.Message);
                MessageBox.Show(ex.Message, this.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }

        /// <summary>
        /// 新規作成ボタンクリック
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void btnAdd_Click(object sender, EventArgs e)
        {
            // Clears only the edit fields, so the ID label becomes empty and btnUpdate_Click takes
            // the insert path.
            this.clearCommentTab(false);
            // Update is enabled for a new record while delete stays disabled, since there is no ID
            // to delete yet.
            this.btnUpdate.Enabled = true;
            this.txtコメント.Focus();
        }
        /// <summary>
        /// ControlEnterイベント
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void ControlEnter(object sender, EventArgs e)
        {
            // Marks the focused text box; ControlLeave resets it when focus moves on.
            if (sender is System.Windows.Forms.TextBox)
            {
                ((System.Windows.Forms.TextBox)sender).BackColor = System.Drawing.Color.MistyRose;
            }
        }
        /// <summary>
        /// ControlLEaveイベント
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void ControlLeave(object sender, EventArgs e)
        {
            // Resets to white regardless of the color the box had before it was entered.
            if (sender is System.Windows.Forms.TextBox)
            {
                ((System.Windows.Forms.TextBox)sender).BackColor = System.Drawing.Color.White;
            }
        }

        /// <summary>
        /// メモ一覧ダブルクリック
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void fgComment_DoubleClick(object sender, EventArgs e)
        {
            // Same action as pressing Enter on the grid in Form1_KeyDown.
            this.showComment();
        }

        /// <summary>
        /// 指定されたコメントを表示する
        /// </summary>
        private void showComment()
        {
            try
            {
                // Both buttons are turned off first and turned on again only once a record is
                // found, so a failed lookup leaves nothing that can be saved or deleted.
                this.btnUpdate.Enabled = false;
                this.btnDelete.Enabled = false;

                // A count of 1 or less means only the header row is present, so there is nothing
                // to show.
                if (this.fgComment.Rows.Count <= 1)
                {
                    return;
                }

                // Reads the ID from column 0 of the current row; a value comfn.ToNumber turns into
                // 0 is treated as no selection.
                int id = (int)comfn.ToNumber(this.fgComment[this.fgComment.Row, 0].ToString());
                if (id == 0)
                {
                    return;
                }

                using (OleDbConnection conn = new OleDbConnection())
                {
                    StringBuilder sb = new StringBuilder();
                    conn.ConnectionString = Const.connMaster;
                    conn.Open();
                    OleDbCommand cmd = new OleDbCommand();

                    cmd = conn.CreateCommand();
                    sb.Length = 0;
                    sb.Append("select * ");
                    sb.Append("from コメント ");
                    // The ID is a number parsed above, so it is written into the statement
                    // directly.
                    sb.Append("where ID = ").Append(id.ToString());
                    cmd.CommandText = sb.ToString();
                    OleDbDataReader dr = cmd.ExecuteReader();
                    // Only the first matching row is read; if the ID no longer exists, the fields
                    // keep their previous contents.
                    if (dr.Read())
                    {
                        this.btnUpdate.Enabled = true;
                        this.btnDelete.Enabled = true;

                        this.lblID.Text = dr["ID"].ToString();
                        this.txtコメント.Text = dr["コメント"].ToString().Trim();
                        this.txt分類.Text = dr["分類"].ToString().Trim();
                        this.txtKU_DENCD.Text = dr["KU_DENCD"].ToString().Trim();
                        this.txt診療区分.Text = dr["診療区分"].ToString().Trim();
                        this.txt診療コード.Text = dr["診療コード"].ToString().Trim();
                        this.txt診療行為.Text = dr["診療行為"].ToString().Trim();
                        this.cbo診療区分分類名.Text = dr["診療区分分類名"].ToString().Trim();
                        // Dates are stored as numbers in yyyyMMdd form; a stored 0 leaves the
                        // start picker at whatever value it already had.
                        if (comfn.ToNumber(dr["開始日"].ToString()) != 0)
                        {
                            // The custom format 0000/00/00 inserts slashes after the fourth and
                            // sixth digits of the eight-digit number, giving text DateTime.Parse
                            // can read.
                            this.dtp開始日.Value = DateTime.Parse(comfn.ToNumber(dr["開始日"].ToString()).ToString("0000/00/00"));
                        }
                        // An end date of 0 means no end date and leaves the picker unchecked; any
                        // other value checks it.
                        this.dtp終了日.Checked = false;
                        if (comfn.ToNumber(dr["終了日"].ToString()) != 0)
                        {
                            this.dtp終了日.Value = DateTime.Parse(comfn.ToNumber(dr["終了日"].ToString()).ToString("0000/00/00"));
                            this.dtp終了日.Checked = true;
                        }
                        // The stored value is shown as its number, not as the matching name from
                        // _レコード識別; btnUpdate_Click accepts either form.
                        this.cboレコード識別.SelectedIndex = -1;
                        this.cboレコード識別.Text = dr["レコード識別"].ToString().Trim();
                        this.txtコメント.Focus();
                    }
                    dr.Close();

                    cmd.Dispose();
                    conn.Close();
                }
            }
            catch (Exception ex)
            {
                Const.Logger.Error(ex.Message);
                MessageBox.Show(ex.Message, this.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }
        /// <summary>
        /// 更新ボタンクリック
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void btnUpdate_Click(object sender, EventArgs e)
        {
            try
            {
                // An empty ID label, left by btnAdd_Click or clearCommentTab, gives 0 and selects
                // an insert; any other ID selects an update of that row.
                int id = (int)comfn.ToNumber(this.lblID.Text);
                bool isUpdate = true;

                if (id == 0)
                {
                    isUpdate = false;
                }

                string msgExecute = "";
                string strMsg = "入力された内容で";
                if (isUpdate)
                {
                    strMsg += "更新します";
                    msgExecute = "更新";
                }
                else
                {
                    strMsg += "新規登録します";
                    msgExecute = "登録";
                }
                strMsg += "、よろしいですか？";

                // Answering No leaves the fields as they are, so the user can edit and try again.
                if (MessageBox.Show(strMsg, this.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) != DialogResult.Yes)
                {
                    return;
                }

                //更新
                using (OleDbConnection conn = new OleDbConnection())
                {
                    StringBuilder sb = new StringBuilder();

                    conn.ConnectionString = Const.connMaster;
                    conn.Open();

                    OleDbCommand cmd = new OleDbCommand();
                    cmd = conn.CreateCommand();
                    sb.Length = 0;
                    // A name picked from the list is saved as its place in _レコード識別, a typed or loaded number as it is.
                    int picked = Array.IndexOf(this._レコード識別, this.cboレコード識別.Text.Trim());
                    string レコード識別 = (picked >= 0 ? picked : comfn.ToNumber(this.cboレコード識別.Text.Trim())).ToString();
                    if (isUpdate)
                    {
                        // The text fields are bound as parameters in the same order as their
                        // question marks; the dates, the record type and the ID are written into
                        // the statement as literals.
                        sb.Append("update コメント set ");
                        sb.Append("コメント = ?").Append(",");
                        cmd.Parameters.AddWithValue("@コメント", this.txtコメント.Text.Trim());
                        sb.Append("分類 = ?").Append(",");
                        cmd.Parameters.AddWithValue("@分類", this.txt分類.Text.Trim());
                        sb.Append("KU_DENCD = ?").Append(",");
                        cmd.Parameters.AddWithValue("@KU_DENCD", this.txtKU_DENCD.Text.Trim());
                        sb.Append("診療区分 = ?").Append(",");
                        cmd.Parameters.AddWithValue("@診療区分", this.txt診療区分.Text.Trim());
                        sb.Append("診療コード = ?").Append(",");
                        cmd.Parameters.AddWithValue("@診療コード", this.txt診療コード.Text.Trim());
                        sb.Append("診療行為 = ?").Append(",");
                        cmd.Parameters.AddWithValue("@診療行為", this.txt診療行為.Text.Trim());
                        sb.Append("診療区分分類名 = ?").Append(",");
                        cmd.Parameters.AddWithValue("@診療区分分類名", this.cbo診療区分分類名.Text.Trim());
                        // The picker's date is written as an eight-digit yyyyMMdd number, the same
                        // form showComment reads back.
                        sb.Append("開始日 = ").Append(this.dtp開始日.Value.ToString("yyyyMMdd")).Append(",");
                        // An unchecked end date is stored as 0, meaning no end date.
                        if (this.dtp終了日.Checked)
                        {
                            sb.Append("終了日 = ").Append(this.dtp終了日.Value.ToString("yyyyMMdd")).Append(",");
                        }
                        else
                        {
                            sb.Append("終了日 = 0").Append(",");
                        }
                        // A name picked from the list is stored as its index: choosing 新規 gives 3,
                        // while a typed or loaded 4 is stored as 4.
                        sb.Append("レコード識別 = ").Append(レコード識別);
                        sb.Append(" where ID = ").Append(id.ToString());
                    }
                    else
                    {
                        // The insert lists 診療区分分類名 before the dates, unlike the Excel import, so
                        // the seventh question mark here comes before the start date literal.
                        sb.Append("insert into コメント ( コメント, 分類, KU_DENCD, 診療区分, 診療コード, 診療行為, 診療区分分類名, 開始日, 終了日, レコード識別) values (");
                        sb.Append("?").Append(",");
                        cmd.Parameters.AddWithValue("@コメント", this.txtコメント.Text.Trim());
                        sb.Append("?").Append(",");
                        cmd.Parameters.AddWithValue("@分類", this.txt分類.Text.Trim());
                        sb.Append("?").Append(",");
                        cmd.Parameters.AddWithValue("@KU_DENCD", this.txtKU_DENCD.Text.Trim());
                        sb.Append("?").Append(",");
                        cmd.Parameters.AddWithValue("@診療区分", this.txt診療区分.Text.Trim());
                        sb.Append("?").Append(",");
                        cmd.Parameters.AddWithValue("@診療コード", this.txt診療コード.Text.Trim());
                        sb.Append("?").Append(",");
                        cmd.Parameters.AddWithValue("@診療行為", this.txt診療行為.Text.Trim());
                        sb.Append("?").Append(",");
                        cmd.Parameters.AddWithValue("@診療区分分類名", this.cbo診療区分分類名.Text.Trim());
                        // Date literals go in without quotes, as numbers.
                        sb.Append(this.dtp開始日.Value.ToString("yyyyMMdd")).Append(",");
                        if (this.dtp終了日.Checked)
                        {
                            sb.Append(this.dtp終了日.Value.ToString("yyyyMMdd")).Append(",");
                        }
                        else
                        {
                            sb.Append("0").Append(",");
                        }
                        sb.Append(レコード識別);
                        sb.Append(") ");
                    }

                    // Both branches end up in the same command, so the update and the insert share
                    // the logging and execution below.
                    cmd.CommandText = sb.ToString();
                    Const.Logger.Info(cmd.CommandText, "update");
                    cmd.ExecuteNonQuery();
                    cmd.Dispose();

                    conn.Close();
                }

                MessageBox.Show(msgExecute + "しました。", this.Text, MessageBoxButtons.OK, MessageBoxIcon.Information);
                // Keeps the search inputs and reruns the search, so the changed or new row shows
                // under the current filter, while the edit fields are emptied and the buttons
                // turned off.
                this.clearCommentTab(false);
                this.setComment(true);
            }
            catch (Exception ex)
            {
                Const.Logger.Error(ex.Message);
                MessageBox.Show(ex.Message, this.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }
        /// <summary>
        /// 削除ボタンクリック
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void btnDelete_Click(object sender, EventArgs e)
        {
            try
            {
                // With no record loaded, the ID label parses to 0 and the handler returns without
                // asking.
                int id = (int)comfn.ToNumber(this.lblID.Text);
                if (id == 0)
                {
                    return;
                }

                // Nothing is deleted unless the user answers Yes.
                if (MessageBox.Show("選択されたコメントを削除します。よろしいですか？", this.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                    != DialogResult.Yes)
                {
                    return;
                }

                //削除
                using (OleDbConnection conn = new OleDbConnection())
                {
                    StringBuilder sb = new StringBuilder();

                    conn.ConnectionString = Const.connMaster;
                    conn.Open();

                    OleDbCommand cmd = new OleDbCommand();
                    cmd = conn.CreateCommand();
                    sb.Length = 0;
                    sb.Append("delete from コメント ");
                    // The row is removed by its ID, written as a number literal.
                    sb.Append("where ID = ").Append(id.ToString());

                    cmd.CommandText = sb.ToString();
                    Const.Logger.Info(cmd.CommandText, "delete");
                    cmd.ExecuteNonQuery();
                    cmd.Dispose();

                    conn.Close();
                }

                MessageBox.Show("削除しました。", this.Text, MessageBoxButtons.OK, MessageBoxIcon.Information);
                // As after saving, the edit fields are cleared and the current search is run again
                // so the deleted row drops out of the list.
                this.clearCommentTab(false);
                this.setComment(true);
            }
            catch (Exception ex)
            {
                Const.Logger.Error(ex.Message);
                MessageBox.Show(ex.Message, this.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }
        #endregion
    }
}
