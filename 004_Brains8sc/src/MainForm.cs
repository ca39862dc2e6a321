/*
 * Drives a Windows Forms wizard for the 7SB to 8SC migration: the start page collects the DRS, log
 * and backup folders and the database type, then moves to a schema-update page or to the
 * client-update page. Load clears the path boxes and options and sets a flag, and the first
 * Activated event consumes that flag to prefill paths from a registry key and database settings
 * from win3\drs.ini under the DRS folder. The start page's "next" handler checks the folders in a
 * fixed order and tests the Oracle login when Oracle is chosen, and only then switches tabs.
 * Shared handlers highlight the focused input or chosen option and pick or open folders, using
 * xdg-open on Unix.
 */
#region

using System;
using System.IO;
using System.Data;
using System.Drawing;
using System.Diagnostics;
using System.DirectoryServices;
using System.Windows.Forms;
using System.Net.NetworkInformation;
using Microsoft.Win32;
using Utility;

#endregion

namespace Brains8sc移行ツール
{
    /// <summary>
    /// プロジェクト名:Brains8sc移行ツール
    /// 【概要】
    /// BACファイル更新処理を行う。
    /// 7SB→8SC移行時のバージョンアップ作業用ツール
    /// 【共通部】を個別にコピー、【MainForm.cs】にメソッド追加を行っている。
    /// </summary>
    public partial class MainForm : System.Windows.Forms.Form
    {
        #region  アプリケーション名定義

        // --------------------
        // アプリケーション名定義
        // --------------------
        private string _AppName = System.Reflection.Assembly.GetExecutingAssembly().GetName().Name;

        #endregion

        #region  メンバー変数定義

        // --------------------
        // メンバー変数
        // --------------------

        private string _DrsDir = "";
        /// <summary>
        /// These path and connection fields start as empty strings rather than null, so string
        /// calls on them cannot throw a NullReferenceException before they are assigned.
        /// </summary>
        private string _BackupDir = "";
        private string _ConnectionString = "";
        private string _SourceDir = "";
        /// <summary>
        /// Three file names: the MDEAL table file and its two index files.
        /// </summary>
        private string[] _SourceMdeals = { "MDEAL.DBF", "MDEAL.NDX", "MDEAL2.NDX" };
        private string _ServerDrsDir = "";

        private Utility.Log _Logger;
        /// <summary>
        /// Set at the end of MainForm_Load and cleared by the first MainForm_Activated, so the
        /// registry and ini prefill runs once, after the controls have been reset.
        /// </summary>
        private bool _isLoad;
        private int _StepCounter;

        private int _vsbValue = 1;
        private PcList[] _BrainsPcLists;
        private bool _isAbortGetPCList;
        /// <summary>
        /// Starts with a backslash so it can be appended directly to a folder path, e.g. a log
        /// folder "C:\Log" gives "C:\Log\&lt;assembly name&gt;_client.log".
        /// </summary>
        private string _clientlogfileName = "\\" + System.Reflection.Assembly.GetExecutingAssembly().GetName().Name + "_client.log";

        #endregion

        #region Designer

        // --------------------
        // デザイナー記述
        // --------------------

        private System.ComponentModel.IContainer components;

        #endregion

        // ---------------------------
        // メソッド
        // ---------------------------

        #region 初期処理、コンストラクタ

        public MainForm()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Form-level key handlers only see keys typed into child controls when the form's
        /// KeyPreview is on.
        /// </summary>
        private void MainForm_KeyPress(System.Object sender, System.Windows.Forms.KeyPressEventArgs e)
        {
            try
            {
                //----------------------------------
                // □FormのKeyPressイベントハンドラ
                //----------------------------------

                //------------------------------
                // 改行を押しても音をならせない
                if (e.KeyChar == '\r')
                {
                    // Marking Enter as handled stops the default beep; the focus move itself is
                    // done in MainForm_KeyDown.
                    e.Handled = true;
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, this.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }

        /// <summary>
        /// Turns Enter into a Tab-like move, but one that skips every control that is not a
        /// tab-stop TextBox.
        /// </summary>
        private void MainForm_KeyDown(System.Object sender, System.Windows.Forms.KeyEventArgs e)
        {
            Control c;
            bool isNext = false;

            try
            {
                //--------------------------------
                // □FormのKeyDownイベントハンドラ
                //--------------------------------

                //---------------------------------------------
                // 改行を押されたらTabキーと同じ動きをする
                if (e.KeyCode == Keys.Return)
                {
                    c = this.ActiveControl;

                    //指定したテキストボックスの時にボタンを「押せる」にする。
                    if (this.ActiveControl == txtEndIP)
                    {
                        // On the last IP box Enter moves to the PC-list button instead of another
                        // text box, so the next Enter press activates that button.
                        btnGetPCList.Focus();
                        return;
                    }

                    // Walks forward in tab order one control at a time; the loop ends only when it
                    // lands on a TextBox whose TabStop is set, so buttons, checkboxes and labels
                    // are passed over.
                    do
                    {
                        c = this.GetNextControl(c, true);
                        //Textboxにだけフォーカスを移す
                        if (c is TextBox && c.TabStop)
                        {
                            c.Focus();
                            isNext = true;
                        }
                    }
                    while (isNext == false);

                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, this.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }

        /// <summary>
        /// Resets the start page and the schema-update options; defaults that depend on the
        /// registry or drs.ini are filled in later by MainForm_Activated.
        /// </summary>
        private void MainForm_Load(System.Object sender, System.EventArgs e)
        {
            // ファイル->プロパティで取得する値を表示
            this.Text = _AppName + " - ver. " + Application.ProductVersion;


            try
            {
                //---------------------------------------
                // □画面の初期化
                //---------------------------------------

                //------------------------------
                // 情報表示エリアの初期化

                txtDrsDir.Text = "";
                txtLogDir.Text = "";
                txtBackupDir.Text = "";
                lblMsg.Text = "";

                //------------------------------
                // オプションボタン設定
                opt7sb.Checked = false;
                // All four product and database options start unchecked here; MainForm_Activated
                // then checks 8SBL and M16, and Oracle only when drs.ini asks for it.
                opt8sbl.Checked = false;
                optM16.Checked = false;
                optOracle.Checked = false;

                txtOraUid.Text = "";
                txtOraPwd.Text = "";
                txtOraDrv.Text = "";

                //------------------------------
                // パス別設定
                optToSchemaUpdate.Checked = false;
                optToClientUpdate.Checked = false;

                // Local mode is the default for the client-update page.
                optModeLocal.Checked = true;


                //------------------------------
                // 「SCHEMA Update」画面設定

                chkSchemaUpdateUseSQL.Checked = false;
                // Setting false and then true makes the value change, so CheckedChanged fires and
                // any dependent controls are updated even if the designer already left the box
                // checked; the same pattern is repeated for the next three checkboxes.
                chkSchemaUpdateUseSQL.Checked = true; ;

                chkSchemaUpdateUseSQL8sbl.Checked = false;
                chkSchemaUpdateUseSQL8sbl.Checked = true;

                chkMdealNotUse.Checked = false;
                chkMdealNotUse.Checked = true;

                chk8sblOracleSchemaUpdateOnly.Checked = false;
                chk8sblOracleSchemaUpdateOnly.Checked = true;


                //------------------------------
                // 画面生成終了フラグをTrue

                _isLoad = true;
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, this.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }

        /// <summary>
        /// Runs on every activation, but the body runs only once because _isLoad is cleared
        /// immediately.
        /// </summary>
        private void MainForm_Activated(System.Object sender, System.EventArgs e)
        {
            try
            {
                if (_isLoad)
                {
                    _isLoad = false;

                    //------------------------------
                    // オプションボタン初期値設定

                    RegistryKey registry = Registry.LocalMachine.OpenSubKey(@"Software\jaltebex\BRAINSファイル更新");

                    // Without the registry key, all three paths stay empty and neither route
                    // option is chosen.
                    if (registry != null)
                    {
                        txtDrsDir.Text = (string)registry.GetValue("DrsDir");
                        // Each path is rebuilt from the stored value; a missing LogDir or FileDir
                        // value makes the cast give null, Replace then throws, and the catch shows
                        // the message and skips the rest of this block.
                        txtLogDir.Text = ((string)registry.GetValue("LogDir")).Replace(@"BRAINSファイル更新\Log", Application.ProductName + @"\Log");
                        // Example: a FileDir of "X:\data\BRAINSファイル更新" becomes "X:\data\<product
                        // name>\Backup".
                        txtBackupDir.Text = ((string)registry.GetValue("FileDir")).Replace("BRAINSファイル更新", Application.ProductName + @"\Backup");

                        // Client update is the default route; the schema-update route below is
                        // chosen instead only under the drs.ini condition.
                        optToClientUpdate.Checked = true;

                        Utility.IniFile drsini = new Utility.IniFile(txtDrsDir.Text + @"\win3\drs.ini");
                        // Schema update is preselected only when UseODBC reads exactly 0 and the
                        // log path has no doubled backslash, as a UNC path like \\server\share
                        // would have. A missing key gives the "-1" default, which reads as 1 here,
                        // so no schema update is chosen.
                        if (Utility.comfn.ToNumber(drsini.GetValue("dbman", "UseODBC", "-1")) == 0)
                        {
                            if (txtLogDir.Text.Contains(@"\\") == false)
                            {
                                optToSchemaUpdate.Checked = true;
                            }

                        }
                        // Removing the trailing folder name gives the server DRS folder:
                        // "X:\data\BRAINSファイル更新" becomes "X:\data". The same value goes to all
                        // three server-folder boxes.
                        txt7sbOracle1st_ServerDrsDir.Text = ((string)registry.GetValue("FileDir")).Replace(@"\BRAINSファイル更新", "");
                        txt8sblOracle1st_ServerDrsDir.Text = ((string)registry.GetValue("FileDir")).Replace(@"\BRAINSファイル更新", "");
                        txt8sblM161st_ServerDrsDir.Text = ((string)registry.GetValue("FileDir")).Replace(@"\BRAINSファイル更新", "");

                    }

                    //------------------------------
                    // ハードウェアフォルダ
                    opt8sbl.Checked = true;
                    // 8SBL with M16 is the starting choice; the Oracle block below changes the
                    // database choice when drs.ini selects ODBC.
                    optM16.Checked = true;

                    //・Drsフォルダがある時は取得する。
                    Utility.IniFile drsini2 = new Utility.IniFile(txtDrsDir.Text + @"\win3\drs.ini");
                    // Here only UseODBC == 1 selects Oracle. The value 0, or a missing key, keeps
                    // the native database type. (The missing key reads as 0: ToNumber drops "-" as
                    // a date separator, so a default of "-1" would read as 1.)
                    if (Utility.comfn.ToNumber(drsini2.GetValue("dbman", "UseODBC", "0")) == 1)
                    {
                        optOracle.Checked = true;
                        // When a key is missing, "brains" is used for the user id, password and
                        // data source.
                        txtOraUid.Text = drsini2.GetValue("dbman", "OdbcUID", "brains");
                        txtOraPwd.Text = drsini2.GetValue("dbman", "OdbcPass", "brains");
                        txtOraDrv.Text = drsini2.GetValue("dbman", "OdbcDrv", "brains");
                    }

                    txtDrsDir.Focus();
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, this.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }

        #endregion

        #region コントロールイベント

        // ---------------------------
        // イベント関係
        // ---------------------------

        private void Control_Enter(System.Object sender, System.EventArgs e)
        {
            //コントロール取得時に、背景色変更
            if (sender is TextBox) ((TextBox)sender).BackColor = Color.MistyRose;
            if (sender is ComboBox) ((ComboBox)sender).BackColor = Color.MistyRose;
            if (sender is MaskedTextBox) ((MaskedTextBox)sender).BackColor = Color.MistyRose;
        }

        private void Control_Leave(System.Object sender, System.EventArgs e)
        {
            //コントロール離脱時に、背景色変更
            if (sender is TextBox) ((TextBox)sender).BackColor = Color.White;
            if (sender is ComboBox) ((ComboBox)sender).BackColor = Color.White;
            if (sender is MaskedTextBox) ((MaskedTextBox)sender).BackColor = Color.White;
        }

        /// <summary>
        /// Runs for both the option being checked and the one being unchecked: every sender is
        /// first reset to transparent, and only the checked one is highlighted.
        /// </summary>
        private void opt_CheckedChenged(System.Object sender, System.EventArgs e)
        {
            //オプションボタンイベント
            if (sender is RadioButton)
            {
                RadioButton radio = (RadioButton)sender;
                radio.BackColor = Color.Transparent;
                if (radio.Checked == true)
                {
                    radio.BackColor = Color.MistyRose;

                    // Choosing Oracle enables the Oracle login panel and moves focus to its first
                    // field.
                    if (radio.Name == "optOracle") 
                    {
                        pnlOracle.Enabled = optOracle.Checked;
                        txtOraUid.Focus();
                    }
                }

            }
        }

        #endregion

        #region 画面制御関数

        // ---------------------------
        //  画面制御関係関数
        // ---------------------------

        #region 「DMD」Button

        // EndProcess
        private void btnEnd01_Click(System.Object sender, System.EventArgs e)
        {
            // Closing the main form ends the application's message loop.
            Close();
            Dispose();
        }

        // Dirダイアログボタン
        private void btnDialogDrsDir_Click(System.Object sender, System.EventArgs e)
        {
            // The dialog opens on the current DRS folder when it exists, and otherwise at the
            // desktop root.
            using (FolderBrowserDialog Dialog = new FolderBrowserDialog())
            {
                Dialog.Description = "DRSフォルダを指定してください。";
                Dialog.RootFolder = System.Environment.SpecialFolder.Desktop;

                //指定Dirがあれば、そのDirから
                if (txtDrsDir.Text.Trim() != null && Directory.Exists(txtDrsDir.Text.Trim()))
                {
                    Dialog.SelectedPath = txtDrsDir.Text;
                }

                // 新しいフォルダボタンを無効にする場合はfalseにする
                Dialog.ShowNewFolderButton = true;

                if (Dialog.ShowDialog(this) == DialogResult.OK)
                {
                    txtDrsDir.Text = Dialog.SelectedPath;
                    txtDrsDir.Focus();
                }
            }
        }

        // Logダイアログボタン
        private void btnDialogLogDir_Click(System.Object sender, System.EventArgs e)
        {
            // Same flow as the DRS picker, applied to the log folder box.
            using (FolderBrowserDialog Dialog = new FolderBrowserDialog())
            {
                Dialog.Description = "ログフォルダを指定してください。";
                Dialog.RootFolder = System.Environment.SpecialFolder.Desktop;

                //指定Dirがあれば、そのDirから
                if (txtLogDir.Text.Trim() != null && Directory.Exists(txtLogDir.Text.Trim()))
                {
                    Dialog.SelectedPath = txtLogDir.Text;
                }

                // 新しいフォルダボタンを無効にする場合はfalseにする
                Dialog.ShowNewFolderButton = true;

                if (Dialog.ShowDialog(this) == DialogResult.OK)
                {
                    txtLogDir.Text = Dialog.SelectedPath;
                    txtLogDir.Focus();
                }
            }
        }

        // 退避先ダイアログボタン
        private void btnDialogBackupDir_Click(System.Object sender, System.EventArgs e)
        {
            // Same flow as the DRS picker, applied to the backup folder box.
            using (FolderBrowserDialog Dialog = new FolderBrowserDialog())
            {
                Dialog.Description = "退避先フォルダを指定してください。";
                Dialog.RootFolder = System.Environment.SpecialFolder.Desktop;

                //指定Dirがあれば、そのDirから
                if (txtBackupDir.Text.Trim() != null && Directory.Exists(txtBackupDir.Text.Trim()))
                {
                    Dialog.SelectedPath = txtBackupDir.Text;
                }

                // 新しいフォルダボタンを無効にする場合はfalseにする
                Dialog.ShowNewFolderButton = true;

                if (Dialog.ShowDialog(this) == DialogResult.OK)
                {
                    txtBackupDir.Text = Dialog.SelectedPath;
                    txtBackupDir.Focus();
                }
            }
        }

        // サーバDRSフォルダ選択ボタン
        // 【8sbl+M16で共通で使用】
        // 【7sb+Oracleで共通で使用】
        private void btnOpenDialog7sbOracle1st_ServerDrsDir_Click(System.Object sender, System.EventArgs e)
        {
            // The 8SBL M16 page's button chooses its own server folder.
            TextBox txt = sender == btnOpenDialog8sblM161st_ServerDrsDir ? txt8sblM161st_ServerDrsDir : txt7sbOracle1st_ServerDrsDir;
            // The chosen folder goes back into whichever text box was selected above, and focus
            // moves there.
            using (FolderBrowserDialog Dialog = new FolderBrowserDialog())
            {
                Dialog.Description = "サーバのDRSフォルダを指定してください。";
                Dialog.RootFolder = System.Environment.SpecialFolder.Desktop;

                //指定Dirがあれば、そのDirから
                if (txtDrsDir.Text.Trim() != null && Directory.Exists(txt.Text.Trim()))
                {
                    Dialog.SelectedPath = txt.Text;
                }

                // 新しいフォルダボタンを無効にする場合はfalseにする
                Dialog.ShowNewFolderButton = true;

                if (Dialog.ShowDialog(this) == DialogResult.OK)
                {
                    txt.Text = Dialog.SelectedPath;
                    txt.Focus();
                }
            }
        }

        /// <summary>
        /// Separate picker for the 8SBL Oracle page's server DRS folder, following the same flow.
        /// </summary>
        private void btnOpenDialog8sblOracle1st_ServerDrsDir_Click(System.Object sender, System.EventArgs e)
        {
            using (FolderBrowserDialog Dialog = new FolderBrowserDialog())
            {
                Dialog.Description = "サーバのDRSフォルダを指定してください。";
                Dialog.RootFolder = System.Environment.SpecialFolder.Desktop;

                //指定Dirがあれば、そのDirから
                if (txtDrsDir.Text.Trim() != null && Directory.Exists(txt8sblOracle1st_ServerDrsDir.Text.Trim()))
                {
                    Dialog.SelectedPath = txt8sblOracle1st_ServerDrsDir.Text;
                }

                // 新しいフォルダボタンを無効にする場合はfalseにする
                Dialog.ShowNewFolderButton = true;

                if (Dialog.ShowDialog(this) == DialogResult.OK)
                {
                    txt8sblOracle1st_ServerDrsDir.Text = Dialog.SelectedPath;
                    txt8sblOracle1st_ServerDrsDir.Focus();
                }
            }
        }

        // OpenDrsボタン
        // (Here and below: Mono 6 no longer hands a folder on to xdg-open itself, so it is named there.)
        private void btnOpenDrsDir_Click(System.Object sender, System.EventArgs e)
        {
            // Nothing happens when the folder does not exist. On Unix the path is quoted so that a
            // path with spaces reaches xdg-open as one argument; elsewhere the folder path itself
            // is started and the shell opens it.
            if (txtDrsDir.Text != null && Directory.Exists(txtDrsDir.Text.Trim()))
            {
                Process.Start(Environment.OSVersion.Platform == PlatformID.Unix ? new ProcessStartInfo("xdg-open", "\"" + txtDrsDir.Text.Trim() + "\"") : new ProcessStartInfo(txtDrsDir.Text.Trim()));
            }
        }

        // OpenLogボタン
        private void btnOpenLogDir_Click(System.Object sender, System.EventArgs e)
        {
            // Same as the DRS folder button, for the log folder.
            if (txtLogDir.Text != null && Directory.Exists(txtLogDir.Text.Trim()))
            {
                Process.Start(Environment.OSVersion.Platform == PlatformID.Unix ? new ProcessStartInfo("xdg-open", "\"" + txtLogDir.Text.Trim() + "\"") : new ProcessStartInfo(txtLogDir.Text.Trim()));
            }
        }

        // Openバックアップボタン
        private void btnOpenBackupDir_Click(System.Object sender, System.EventArgs e)
        {
            // Same as the DRS folder button, for the backup folder.
            if (txtBackupDir.Text != null && Directory.Exists(txtBackupDir.Text.Trim()))
            {
                Process.Start(Environment.OSVersion.Platform == PlatformID.Unix ? new ProcessStartInfo("xdg-open", "\"" + txtBackupDir.Text.Trim() + "\"") : new ProcessStartInfo(txtBackupDir.Text.Trim()));
            }
        }

        // Openサーバフォルダボタン
        private void btnOpen7sbOracle1st_ServerDrsDir_Click(System.Object sender, System.EventArgs e)
        {
            // The 8SBL M16 page's button opens its own server folder.
            TextBox txt = sender == btnOpen8sblM161st_ServerDrsDir ? txt8sblM161st_ServerDrsDir : txt7sbOracle1st_ServerDrsDir;
            if (txt.Text != null && Directory.Exists(txt.Text.Trim()))
            {
                Process.Start(Environment.OSVersion.Platform == PlatformID.Unix ? new ProcessStartInfo("xdg-open", "\"" + txt.Text.Trim() + "\"") : new ProcessStartInfo(txt.Text.Trim()));
            }
        }

        /// <summary>
        /// Opens the 8SBL Oracle page's server DRS folder with the same platform switch.
        /// </summary>
        private void btnOpen8sblOracle1st_ServerDrsDir_Click(System.Object sender, System.EventArgs e)
        {
            if (txt8sblOracle1st_ServerDrsDir.Text != null && Directory.Exists(txt8sblOracle1st_ServerDrsDir.Text.Trim()))
            {
                Process.Start(Environment.OSVersion.Platform == PlatformID.Unix ? new ProcessStartInfo("xdg-open", "\"" + txt8sblOracle1st_ServerDrsDir.Text.Trim() + "\"") : new ProcessStartInfo(txt8sblOracle1st_ServerDrsDir.Text.Trim()));
            }
        }

        //Oracle接続テスト
        private void btnOracleTest_Click(object sender, EventArgs e)
        {

            //Oracle
            if (CheckOracleConnection(txtOraUid.Text.Trim(), txtOraPwd.Text.Trim(), txtOraDrv.Text.Trim()))
            {
                // The success box is shown only when the connection opened; failures are already
                // reported inside CheckOracleConnection.
                MessageBox.Show("接続OK!!", "oralce接続テスト", MessageBoxButtons.OK, MessageBoxIcon.Information);
            }

        }
        /// <summary>
        /// Opens and closes one OLE DB connection through the OraOLEDB.Oracle provider, with Drv as
        /// the data source. It returns true only if Open succeeded; any exception is shown in a
        /// warning box and false is returned. Both the test button and the start page's next button
        /// use it.
        /// </summary>
        public bool CheckOracleConnection(string Uid, string Pwd, string Drv)
        {
            bool bRet = false;
            try
            {
                using (System.Data.OleDb.OleDbConnection conn = new System.Data.OleDb.OleDbConnection())
                {
                    System.Data.OleDb.OleDbConnectionStringBuilder builder = new System.Data.OleDb.OleDbConnectionStringBuilder();
                    builder.Provider = "OraOLEDB.Oracle";
                    builder.DataSource = Drv;
                    builder["User ID"] = Uid;
                    builder["PassWord"] = Pwd;

                    conn.ConnectionString = builder.ConnectionString;
                    // Open throws if the login or data source is rejected, so bRet stays false.
                    conn.Open();
                    conn.Close();
                    conn.Dispose();
                    bRet = true;
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, "Oracle接続テスト", MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
            return bRet;
        }
        #endregion

        #region 7SB Oracle接続　BACファイル更新(最初の移行時)

        //7sb Oracle接続、最初の移行用の「次へ」ボタン
        private void btnNext01_Click(System.Object sender, System.EventArgs e)
        {
            // Checks run in order: DRS folder, log folder, backup folder, then the Oracle login.
            // The first failure shows a warning, focuses the field concerned and returns without
            // switching tabs.
            try
            {
                //-------------------------
                // パスの存在チェック
                //-------------------------

                string dir = txtDrsDir.Text.Trim();
                // Drsフォルダチェック
                if (Directory.Exists(dir) != true)
                {
                    MessageBox.Show("DRSフォルダを確認して下さい。", this.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    txtDrsDir.Focus();
                    return;
                }

                //------------------------------
                // ログ格納フォルダ設定
                dir = txtLogDir.Text.Trim();

                // A missing log folder is created only when its path contains the assembly name,
                // as paths rebuilt from the registry do; any other missing path is reported
                // instead of being created.
                if (dir.Contains(_AppName) == true && Directory.Exists(dir) != true)
                {
                    Directory.CreateDirectory(dir);
                }
                // ログ格納フォルダが指定されていない時
                if (Directory.Exists(dir) != true)
                {
                    MessageBox.Show("ログ出力先フォルダを確認して下さい。", this.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    txtLogDir.Focus();
                    return;
                }

                //------------------------------
                // バックアップ格納フォルダ設定
                dir = txtBackupDir.Text.Trim();
                // Same rule as for the log folder: only a backup path containing the assembly name
                // is created automatically.
                if (dir.Contains(_AppName) == true && Directory.Exists(dir) != true) 
                {
                    Directory.CreateDirectory(dir);
                }                

                // 退避先フォルダが指定されていない時
                if (Directory.Exists(dir) != true)
                {
                    MessageBox.Show("バックアップ先フォルダを確認して下さい。", this.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    txtBackupDir.Focus();
                    return;
                }

                //NOTE: 20161121 パスをSQLサーバからオラクルに戻す Oracle
                if (optOracle.Checked == true && CheckOracleConnection(txtOraUid.Text.Trim(), txtOraPwd.Text.Trim(), txtOraDrv.Text.Trim()) != true)
                {
                        MessageBox.Show("接続できませんでした。BRAINS接続情報を確認して下さい。", this.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                        txtOraUid.Focus();
                        return;                   
                }

                // Runs only after every check has passed, so a rejected start page leaves the log
                // folder untouched.
                deleteTempFiles(txtLogDir.Text.Trim());

                // 画面戻りの場合はPCリストを保持する。
                if (txtStartIP.Text == "" &&  txtEndIP.Text == "")
                {
                    lblGetPCList.Text = "";
                    txtStartIP.Text = "";
                    txtEndIP.Text = "";
                    lblPCListCount.Text = "";
                    lblPCListSelectCount.Text = "";
                    lblPCListUpdatedCount.Text = "";
                    optModeLocal.Checked = true;
                    chkShutDown.Checked = false;
                    pnlShutdown.Enabled = false;
                    // Defaults: a 60 shutdown time, and the shutdown action preselected as the
                    // first of two combo entries.
                    txtShutdownTime.Text = "60";
                    cboShutDown.Items.Clear();
                    cboShutDown.Items.Add("シャットダウン");
                    cboShutDown.Items.Add("再起動");
                    cboShutDown.SelectedIndex = 0;
                    // Clears PC-list panels 1 through 5.
                    for (int i = 1; i <= 5; i++)
                    {
                        clearPnlPCList(i);
                    }
                }

                //--------------------------
                // 次の画面へ
                //--------------------------
                if (optToSchemaUpdate.Checked == true)
                {
                    if (opt7sb.Checked == true && optOracle.Checked == true)
                    {
                        TabControl1.SelectedTab = tabPage7sbOracle1st;
                    }
                    else if (opt8sbl.Checked == true && optOracle.Checked == true)
                    {
                        TabControl1.SelectedTab = tabPage8sblOracle1st;
                    }
                    else if (opt8sbl.Checked == true && optM16.Checked == true)
                    {
                        TabControl1.SelectedTab = tabPage8sblM161st;
                    }
                    else
                    {
                        TabControl1.SelectedTab = tabPage7sbM161st;
                    }
                }

                // Assigned after the schema-update choice, so if both route options were checked
                // the client-update page would win; with neither checked the start page stays
                // shown.
                if (optToClientUpdate.Checked == true)
                {
                    TabControl1.SelectedTab = tabPageClientUpdate;
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, this.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }

        #endregion
        #region 7SB M16接続　BACファイル更新(最初の移行時)

        //前へボタン
        private void btnPrev02_Click(object sender, EventArgs e)
        {
            // Returns to the start page; because the IP boxes are then filled, the next pass
            // through btnNext01 keeps the PC list.
            TabControl1.SelectedTab = tabPageStart;
        }
        //次へボタン
        private void btnNext02_Click(object sender, EventArgs e)
        {
            // Goes straight to the client-update page without any further checks.
            TabControl1.SelectedTab = tabPageClientUpdate;
        }


        #endregion

        #endregion
    }
}
