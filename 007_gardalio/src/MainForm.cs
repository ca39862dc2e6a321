/*
 * Keeps folder paths and database connection settings, and runs two jobs on them: rebuilding the
 * drstbl_info table from a shift_jis CSV through OleDb in one transaction, and moving kh*.* and
 * rdtyou40.* files into a dated subfolder before copying the files of default_kh back.
 * MainForm_Load clears the controls, then either proposes defaults from the registry and Drs.ini
 * when Env.Read finds no saved settings, or loads them with showSetting, opens the log and reads
 * the command line. The first Activated after a successful load picks the tab, minimizes when the
 * timer is on, and runs the KH job when the command line asks for it. Both jobs call
 * btnSaveSetting_Click first, which validates and writes the settings, and then re-read them with
 * Env.Read. The drstbl_info timer runs only while the window is minimized with the timer box
 * checked, because MainForm_Resize switches it on and off.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text;
using System.Windows.Forms;
using System.Data.OleDb;

namespace gardalio
{
    public partial class MainForm : Form
    {
        /// <summary>
        /// Set only at the end of a Load that found saved settings; the first Activated clears it,
        /// so its start-up steps run once and are skipped when Load returned early to ask for
        /// settings.
        /// </summary>
        private bool mLoad;
        /// <summary>
        /// Set from the command line; it makes the first Activated call ExecuteKH("auto"), which
        /// closes the form afterwards, and it changes the message FormClosing writes to the log.
        /// </summary>
        private bool mExecKH;

        /// <summary>
        /// Folder of the running assembly; the default Log folder and the default_kh source folder
        /// are built under it.
        /// </summary>
        string appPath = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location);

        #region --- Initial process

        public MainForm()
        {
            this.InitializeComponent();
        }

        /// <summary>
        /// Clears every setting control first, so the CheckedChanged handlers fired by the resets
        /// leave a known state before saved or default values are filled in.
        /// </summary>
        private void MainForm_Load(object sender, EventArgs e)
        {
            // Title is built from the assembly's product name and version, and later message boxes
            // use it as their caption.
            this.Text = System.Windows.Forms.Application.ProductName + " - ver. " + System.Windows.Forms.Application.ProductVersion;

            try
            {
                #region > clear setting

                txtDrsDir.Text = "";
                txtLogDir.Text = "";

                txtServerDrsDir.Text = "";

                optBrainsDB_M16.Checked = false;
                optBrainsDB_Oracle.Checked = false;
                txtBrainsDBinfoOracleUid.Text = "";
                txtBrainsDBinfoOraclePwd.Text = "";
                txtBrainsDBinfoOracleDns.Text = "";

                txtDrstblInfo_SourceCsv.Text = "";
                // The designer starts this box checked, so setting it false fires
                // chkUseTimerDrstbl_info_CheckedChanged, which disables and blanks the interval
                // box and hides the tray icon.
                chkUseTimerDrstbl_info.Checked = false;
                txtDrstblInfo_TimerInterval.Text = "";

                txtKHSourceDir.Text = "";
                txtKHDestDir.Text = "";

                //タスクトレイの表示非表示
                notifyIcon1.Text = System.Windows.Forms.Application.ProductName;
                // The tray icon stays hidden until the timer setting is turned on, either by
                // showSetting or by the checkbox handler.
                notifyIcon1.Visible = false;

                // The timer is held off during start-up; only MainForm_Resize enables it, and only
                // for a minimized window with the timer box checked.
                timerDrstbl_info.Enabled = false;

                lblMsg.Text = "";

                #endregion

                #region > read setting data

                // A null result means no settings have been saved; defaults are proposed and the
                // method returns before the log is opened and before mLoad is set, so Activated
                // does none of its start-up work.
                if (Env.Read(true) == null)
                {
                    comfn.MessageBoxShow("環境を設定してください。", this.Text, true);
                    tabControl1.SelectedTab = tabEnv;

                    #region > Default setting values on the environment setting tab

                    // Default log folder is appPath\Log, created here so that the Directory.Exists
                    // check in btnSaveSetting_Click passes when the user saves.
                    txtLogDir.Text = appPath + "\\Log";

                    if (!System.IO.Directory.Exists(txtLogDir.Text))
                    {
                        System.IO.Directory.CreateDirectory(txtLogDir.Text);
                    }

                    // Registry Setting
                    Microsoft.Win32.RegistryKey RegDrs =
                        Microsoft.Win32.Registry.LocalMachine.CreateSubKey(@"Software\jaltebex\BRAINSファイル更新");
                    // Any exception from the registry access falls through to the catch at the end
                    // of Load, so the remaining defaults are then not filled in.
                    if (RegDrs != null)
                    {
                        // A missing registry value becomes an empty string, which sends the code
                        // below into the search of the fixed DRS folders.
                        txtDrsDir.Text = (RegDrs.GetValue("DrsDir") ?? "").ToString();
                        // Removes the folder name from the stored path, leaving its parent as the
                        // server DRS folder. (The paths keep their case: on Mono they are
                        // case-sensitive.)
                        txtServerDrsDir.Text = (RegDrs.GetValue("FileDir") ?? "").ToString().Replace(@"\BRAINSファイル更新", "");
                    }

                    // BRAINS path
                    if (txtDrsDir.Text.Trim() == "")
                    {
                        // Becomes true only when one of the two candidate folders exists;
                        // otherwise txtDrsDir stays empty and the save check will ask for it.
                        bool blnFind = false;
                        string DrsDir;

                        // C:\DRS is tried first; D:\DRS is used only if C:\DRS does not exist.
                        // Full paths, the same on Windows; on Mono a drive path is relative.
                        DrsDir = Path.GetFullPath(@"C:\DRS");
                        if (Directory.Exists(DrsDir))
                        {
                            blnFind = true;
                        }
                        else
                        {
                            DrsDir = Path.GetFullPath(@"D:\DRS");
                            if (Directory.Exists(DrsDir))
                            {
                                blnFind = true;
                            }
                        }

                        // When neither folder exists nothing is written, so the user must pick the
                        // DRS folder before saving.
                        if (blnFind)
                        {
                            txtDrsDir.Text = DrsDir;
                        }
                    }
                    else
                    {
                        //  Get DB-connection system from Drs.ini
                        //     UseODBC
                        //     0: M16
                        //     1: Oracle
                        //   OdbcDrv / OdbcUID / OdbcPass : Oracle connection info
                        IniFile drsIni = new IniFile(txtDrsDir.Text.Trim() + @"\win3\Drs.ini");

                        // The ini is read at DRS folder\win3\Drs.ini; a missing key gives "",
                        // which ToNumber is expected to turn into something other than 1, so M16
                        // stays selected.
                        string srtUseODBC = drsIni.GetValue("dbman", "UseODBC", "");

                        // M16 is checked first and Oracle only afterwards; both radio buttons sit
                        // on tabEnv, so checking Oracle unchecks M16 and the shared handler
                        // enables the Oracle panel.
                        optBrainsDB_M16.Checked = true;
                        if (comfn.ToNumber(srtUseODBC) == 1)
                        {
                            optBrainsDB_Oracle.Checked = true;
                            // The three fields are filled after Oracle is checked because
                            // optBrainsDB_M16_CheckedChanged blanks them whenever Oracle is not
                            // the checked button.
                            txtBrainsDBinfoOracleDns.Text = drsIni.GetValue("dbman", "OdbcDrv", "");
                            txtBrainsDBinfoOracleUid.Text = drsIni.GetValue("dbman", "OdbcUID", "");
                            txtBrainsDBinfoOraclePwd.Text = drsIni.GetValue("dbman", "OdbcPass", "");
                        }
                    }

                    // Focus goes to the DRS folder box, the first value the save check requires.
                    txtDrsDir.Focus();

                    #endregion

                    // Returning here leaves mLoad false, so Activated neither selects a job tab
                    // nor starts the command-line KH run.
                    return;
                }
                // Copies the saved values into the controls; with Oracle it also tests the
                // connection, and with M16 it removes the drstbl_info tab.
                this.showSetting();
                #endregion

                #region > selesct tab page

                // A saved log folder that no longer exists is replaced by appPath\Log, which is
                // created when missing, so Log.Open gets an existing folder.
                if (!System.IO.Directory.Exists(txtLogDir.Text))
                {
                    if (!System.IO.Directory.Exists(appPath + "\\Log"))
                    {
                        System.IO.Directory.CreateDirectory(appPath + "\\Log");
                    }
                    txtLogDir.Text = appPath + "\\Log";
                }

                // Log.Write calls before this point are not made in this path; the log is opened
                // only once the folder is settled.
                Log.Open(txtLogDir.Text, System.Windows.Forms.Application.ProductName);

                Log.Write("起動しました。", "", "", false);

                // Arguments are joined from index 1, because GetCommandLineArgs puts the program
                // path at index 0; each argument is prefixed with a space.
                string cmds = "";
                string[] args = System.Environment.GetCommandLineArgs();
                if (args != null)
                {
                    for (int i = 1; i < args.Length; i++)
                    {
                        cmds += " " + args[i].ToString();
                    }
                }

                if (cmds != "")
                {
                    bool blnExec = false;
                    // Pieces are tested in order: "exec" must appear in this or an earlier piece
                    // before a piece with "kh" sets mExecKH. For " /exec /kh" the pieces are " ",
                    // "exec ", "kh", so mExecKH becomes true; " /kh /exec" leaves it false.
                    foreach (string s in cmds.Split('/'))
                    {
                        if (s.ToLower().Contains("exec")) blnExec = true;
                        if (blnExec && s.ToLower().Contains("kh")) mExecKH = true;
                    }
                }

                // Tells the next Activated to run the start-up steps once.
                mLoad = true;


                #endregion
            }
            catch (Exception ex)
            {
                comfn.MessageBoxShow(ex.Message, this.Name + ".Load()", true);
            }
        }

        /// <summary>
        /// Activated fires each time the window gains focus; the mLoad flag limits the work to the
        /// first activation after a successful load.
        /// </summary>
        private void MainForm_Activated(object sender, EventArgs e)
        {
            try
            {
                if (mLoad)
                {
                    mLoad = false;

                    // select tap
                    if (optBrainsDB_M16.Checked)
                    {
                        // With M16 the drstbl_info tab has been removed by showSetting, so the KH
                        // tab is chosen; otherwise the drstbl_info tab gets focus.
                        tabControl1.SelectedTab = tabKH;
                        txtKHDestDir.Focus();
                    }
                    else
                    {
                        tabControl1.SelectedTab = tabDrstbl_info;
                        txtDrstblInfo_SourceCsv.Focus();
                    }

                    // タイマーの場合は最小化
                    if (chkUseTimerDrstbl_info.Checked)
                    {
                        Log.Write("タイマー使用のため、最小化します。", "", "", false);
                        // Minimizing fires MainForm_Resize, which hides the taskbar button and
                        // starts the timer.
                        this.WindowState = FormWindowState.Minimized;

                    }

                    if (mExecKH)
                    {
                        tabControl1.SelectedTab = tabKH;
                        // Runs after the tab choice and the minimize; the "auto" sender skips the
                        // confirmation and the result messages and closes the form when done.
                        ExecuteKH("auto");
                    }
                }
            }
            catch (Exception ex)
            {
                comfn.MessageBoxShow(ex.Message, this.Name + ".Activated()", true);
            }
        }

        /// <summary>
        /// KeyPreview is set in the designer, so the form sees keys first; Enter is marked handled
        /// so the focused control never receives it, and MainForm_KeyDown moves the focus instead.
        /// </summary>
        private void MainForm_KeyPress(object sender, KeyPressEventArgs e)
        {
            try
            {
                if (e.KeyChar == '\r')
                {
                    e.Handled = true;
                }
            }
            catch (Exception ex)
            {
                comfn.MessageBoxShow(ex.Message, this.Name + ".KeyPress()", true);
            }
        }

        private void MainForm_KeyDown(object sender, KeyEventArgs e)
        {
            Control c;
            bool blnLoop = false;

            try
            {
                switch (e.KeyCode)
                {
                    case Keys.Return:
                        c = this.ActiveControl;
                        // Walks the tab order forward from the active control and stops at the
                        // first enabled tab-stop TextBox, ComboBox or MaskedTextBox; buttons and
                        // labels are passed over.
                        while (!blnLoop)
                        {
                            c = this.GetNextControl(c, true);
                            if (c is System.Windows.Forms.TextBox || c is System.Windows.Forms.ComboBox || c is System.Windows.Forms.MaskedTextBox)
                            {
                                if (c.Enabled && c.TabStop)
                                {
                                    c.Focus();
                                    blnLoop = true;
                                }
                            }
                        }
                        break;
                    case Keys.Escape:
                        // With the timer off Escape closes the form; with it on the window is only
                        // minimized, which keeps the timer running.
                        if (!chkUseTimerDrstbl_info.Checked)
                        {
                            this.Close();
                            this.Dispose();
                        }
                        else
                        {
                            this.WindowState = FormWindowState.Minimized;
                        }
                        break;
                }


            }
            catch (Exception ex)
            {
                comfn.MessageBoxShow(ex.Message, this.Name + ".KeyDown()", true);
            }
        }

        /// <summary>
        /// While the timer is on, a user close of a window that is not minimized is cancelled and
        /// turned into a minimize, so monitoring continues; a close of a minimized window, or for
        /// another reason, goes on.
        /// </summary>
        private void MainForm_FormClosing(object sender, FormClosingEventArgs e)
        {
            string MsgTxt;

            try
            {
                if (chkUseTimerDrstbl_info.Checked)
                {
                    if (this.WindowState != FormWindowState.Minimized)
                    {
                        if (e.CloseReason == CloseReason.UserClosing)
                        {
                            e.Cancel = true;
                            this.WindowState = FormWindowState.Minimized;
                            return;
                        }
                    }
                }

                // Every close runs the full save; if a check fails, a message is shown and nothing
                // is written, but the close is not cancelled. The sender is not btnSaveSetting, so
                // no "saved" message appears and the tabs are not rearranged.
                this.btnSaveSetting_Click(sender, e);

                // The log's closing message depends on whether the command line started the KH
                // run.
                if (!mExecKH)
                {
                    Log.Write("終了が選択されました。アプリを終了します。", "", "", false);
                }
                else
                {
                    Log.Write("コマンドラインから実行のため、アプリを終了します。", "", "", false);
                }
                Log.Write(new string('-', 100), "", "", false);
            }
            catch (Exception ex)
            {
                comfn.MessageBoxShow(ex.Message, this.Name + ".FormClosing()", true);
            }
        }

        /// <summary>
        /// The timer is first switched off and then back on only for a minimized window with the
        /// timer box checked, so restoring the window stops monitoring and minimizing starts it.
        /// </summary>
        private void MainForm_Resize(object sender, EventArgs e)
        {
            try
            {
                this.ShowInTaskbar = true;
                this.timerDrstbl_info.Enabled = false;

                if (chkUseTimerDrstbl_info.Checked)
                {
                    if (this.WindowState == FormWindowState.Minimized)
                    {
                        this.ShowInTaskbar = false;
                        this.timerDrstbl_info.Enabled = true;
                    }
                }
            }
            catch (Exception ex)
            {
                // Errors here are only written to the log, not shown, so a resize never raises a
                // dialog.
                Log.Write(ex.Message, this.Name + ".Resize()", "", false);
            }
        }

        /// <summary>
        /// Shared Enter handler: text boxes take comfn.BackColorEnter while they have focus, and
        /// ControlLeave restores comfn.BackColorLeave.
        /// </summary>
        private void ControlEnter(object sender, EventArgs e)
        {
            if (sender is System.Windows.Forms.TextBox)
                (sender as System.Windows.Forms.TextBox).BackColor = comfn.BackColorEnter;
            if (sender is System.Windows.Forms.MaskedTextBox)
                (sender as System.Windows.Forms.MaskedTextBox).BackColor = comfn.BackColorEnter;
        }

        private void ControlLeave(object sender, EventArgs e)
        {
            if (sender is System.Windows.Forms.TextBox)
                (sender as System.Windows.Forms.TextBox).BackColor = comfn.BackColorLeave;
            if (sender is System.Windows.Forms.MaskedTextBox)
                (sender as System.Windows.Forms.MaskedTextBox).BackColor = comfn.BackColorLeave;
        }


        /// <summary>
        /// Returns true only when a connection opens with the MSDAORA.1.Oracle provider and the
        /// three values; any failure shows its message and returns false, so callers need not
        /// catch. ExecuteDrstbl_info builds its own string with OraOLEDB.Oracle instead.
        /// </summary>
        private bool ConnectionTest(string Dns, string Uid, string Pwd)
        {
            bool blnRet = false;
            String strConn;

            try
            {
                using (OleDbConnection con = new OleDbConnection())
                {
                    OleDbConnectionStringBuilder csb = new OleDbConnectionStringBuilder();
                    csb["Provider"] = "MSDAORA.1.Oracle";
                    // Null arguments become empty strings so the builder gets a value for every
                    // key.
                    csb["Data Source"] = Dns ?? "";
                    csb["User ID"] = Uid ?? "";
                    csb["PassWord"] = Pwd ?? "";
                    strConn = csb.ConnectionString;

                    con.ConnectionString = strConn;
                    con.Open();
                    con.Close();

                    blnRet = true;
                }
            }
            catch (Exception ex)
            {
                comfn.MessageBoxShow(ex.Message, this.Name + ".ConnectionTest()", true);
            }
            return blnRet;
        }


        /// <summary>
        /// The values are trimmed before testing, as btnSaveSetting_Click does before it saves
        /// them.
        /// </summary>
        private void btnBrainsDBinfoOracleConTest_Click(object sender, EventArgs e)
        {
            if (!ConnectionTest(txtBrainsDBinfoOracleDns.Text.Trim(), txtBrainsDBinfoOracleUid.Text.Trim(), txtBrainsDBinfoOraclePwd.Text.Trim()))
            {
                MessageBox.Show("接続できません。環境を設定してください。", this.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
            }
            else
            {
                MessageBox.Show("接続できました。", this.Text, MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
        }

        /// <summary>
        /// Writes the exit lines to the log before Close, which fires FormClosing and its save.
        /// </summary>
        private void 終了ToolStripMenuItem_Click(object sender, EventArgs e)
        {
            Log.Write("終了が選択されました。アプリを終了します。", "", "", false);
            Log.Write(new string('-', 100), "", "", false);
            this.Close();
            this.Dispose();
        }

        private void 画面を表示ToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // Restoring to Normal fires MainForm_Resize, which stops the timer until the window is
            // minimized again.
            this.WindowState = FormWindowState.Normal;
            this.ShowInTaskbar = true;
        }

        private void NotifyIcon1_DoubleClick(object sender, EventArgs e)
        {
            this.画面を表示ToolStripMenuItem_Click(sender, e);
        }

        /// <summary>
        /// Opens the directory part of the path, not the path itself: for D:\data\DRSTBL_INFO.csv
        /// it opens D:\data. On Unix the folder goes to xdg-open in quotes; elsewhere the folder
        /// path itself is started and the shell opens it.
        /// </summary>
        private void btnOpenDrstblInfo_SourceCsvDir_Click(object sender, EventArgs e)
        {
            if (Directory.Exists(Path.GetDirectoryName(txtDrstblInfo_SourceCsv.Text.Trim())))
            {
                // Mono 6 no longer hands a folder on to xdg-open itself, so it is named there (as in 006).
                System.Diagnostics.Process.Start(Environment.OSVersion.Platform == PlatformID.Unix ? new System.Diagnostics.ProcessStartInfo("xdg-open", "\"" + Path.GetDirectoryName(txtDrstblInfo_SourceCsv.Text.Trim()) + "\"") : new System.Diagnostics.ProcessStartInfo(Path.GetDirectoryName(txtDrstblInfo_SourceCsv.Text.Trim())));
            }
        }

        /// <summary>
        /// Opens the parent part of the source folder path, for example C:\DRS\data opens C:\DRS,
        /// and only when that parent exists.
        /// </summary>
        private void btnOpenKHSourceDir_Click(object sender, EventArgs e)
        {
            if (Directory.Exists(Path.GetDirectoryName(txtKHSourceDir.Text.Trim())))
            {
                System.Diagnostics.Process.Start(Environment.OSVersion.Platform == PlatformID.Unix ? new System.Diagnostics.ProcessStartInfo("xdg-open", "\"" + Path.GetDirectoryName(txtKHSourceDir.Text.Trim()) + "\"") : new System.Diagnostics.ProcessStartInfo(Path.GetDirectoryName(txtKHSourceDir.Text.Trim())));
            }
        }

        /// <summary>
        /// Same as the source button, applied to the destination folder box.
        /// </summary>
        private void btnOpenKHDestDir_Click(object sender, EventArgs e)
        {
            if (Directory.Exists(Path.GetDirectoryName(txtKHDestDir.Text.Trim())))
            {
                System.Diagnostics.Process.Start(Environment.OSVersion.Platform == PlatformID.Unix ? new System.Diagnostics.ProcessStartInfo("xdg-open", "\"" + Path.GetDirectoryName(txtKHDestDir.Text.Trim()) + "\"") : new System.Diagnostics.ProcessStartInfo(Path.GetDirectoryName(txtKHDestDir.Text.Trim())));
            }
        }

        /// <summary>
        /// Uses the directory part of the DRS folder, so C:\DRS opens C:\.
        /// </summary>
        private void btnOpenDrsDir_Click(object sender, EventArgs e)
        {
            if (Directory.Exists(Path.GetDirectoryName(txtDrsDir.Text.Trim())))
            {
                System.Diagnostics.Process.Start(Environment.OSVersion.Platform == PlatformID.Unix ? new System.Diagnostics.ProcessStartInfo("xdg-open", "\"" + Path.GetDirectoryName(txtDrsDir.Text.Trim()) + "\"") : new System.Diagnostics.ProcessStartInfo(Path.GetDirectoryName(txtDrsDir.Text.Trim())));
            }
        }

        /// <summary>
        /// Opens the directory part of the log folder path, in the same way as the other folder
        /// buttons.
        /// </summary>
        private void btnOpenLogDir_Click(object sender, EventArgs e)
        {
            if (Directory.Exists(Path.GetDirectoryName(txtLogDir.Text.Trim())))
            {
                System.Diagnostics.Process.Start(Environment.OSVersion.Platform == PlatformID.Unix ? new System.Diagnostics.ProcessStartInfo("xdg-open", "\"" + Path.GetDirectoryName(txtLogDir.Text.Trim()) + "\"") : new System.Diagnostics.ProcessStartInfo(Path.GetDirectoryName(txtLogDir.Text.Trim())));
            }
        }

        /// <summary>
        /// Opens the directory part of the server DRS folder path, when it exists.
        /// </summary>
        private void btnOpenServerDrsDir_Click(object sender, EventArgs e)
        {
            if (Directory.Exists(Path.GetDirectoryName(txtServerDrsDir.Text.Trim())))
            {
                System.Diagnostics.Process.Start(Environment.OSVersion.Platform == PlatformID.Unix ? new System.Diagnostics.ProcessStartInfo("xdg-open", "\"" + Path.GetDirectoryName(txtServerDrsDir.Text.Trim()) + "\"") : new System.Diagnostics.ProcessStartInfo(Path.GetDirectoryName(txtServerDrsDir.Text.Trim())));
            }
        }

        /// <summary>
        /// Starts in the application folder unless the current CSV path has an existing folder.
        /// CheckFileExists is off, so a name that does not exist yet can be chosen; the save check
        /// rejects a nonexistent CSV later.
        /// </summary>
        private void btnOpenDialogDrstblInfo_SourceCsv_Click(object sender, EventArgs e)
        {
            using (var OpenFileDialog1 = new OpenFileDialog())
            {
                OpenFileDialog1.FileName = "DRSTBL_INFO.csv";
                OpenFileDialog1.InitialDirectory = Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location);
                if (txtDrstblInfo_SourceCsv.Text.Trim() != "" && Directory.Exists(Path.GetDirectoryName(txtDrstblInfo_SourceCsv.Text.Trim())))
                {
                    OpenFileDialog1.InitialDirectory = Path.GetDirectoryName(txtDrstblInfo_SourceCsv.Text);
                }

                OpenFileDialog1.Filter = "csvファイル(*.csv)|*.csv|すべてのファイル(*.*)|*.*";
                OpenFileDialog1.Title = "開くファイルを選択してください";

                OpenFileDialog1.RestoreDirectory = true;
                OpenFileDialog1.CheckFileExists = false;
                if (OpenFileDialog1.ShowDialog() == DialogResult.OK)
                {
                    this.txtDrstblInfo_SourceCsv.Text = OpenFileDialog1.FileName;
                    this.txtDrstblInfo_SourceCsv.Focus();
                }
            }
        }

        /// <summary>
        /// The designer disables this button and makes txtKHSourceDir read-only, so the source
        /// folder is normally filled by tabControl1_SelectedIndexChanged.
        /// </summary>
        private void btnOpenDialogKHSourceDir_Click(object sender, EventArgs e)
        {
            FolderBrowserDialog FolderBrowserDialog1 = new FolderBrowserDialog();
            FolderBrowserDialog1.Description = "KH*.DBFの参照先フォルダを指定してください。";
            FolderBrowserDialog1.RootFolder = Environment.SpecialFolder.Desktop;
            if (txtKHSourceDir.Text.Trim() != null && Directory.Exists(txtKHSourceDir.Text.Trim()))
            {
                FolderBrowserDialog1.SelectedPath = txtKHSourceDir.Text;
            }
            FolderBrowserDialog1.ShowNewFolderButton = true;
            if (FolderBrowserDialog1.ShowDialog(this) == DialogResult.OK)
            {
                txtKHSourceDir.Text =  FolderBrowserDialog1.SelectedPath;
            }
        }

        /// <summary>
        /// Picks the destination folder; it may not exist yet, because ExecuteKH creates it when
        /// its parent exists.
        /// </summary>
        private void btnOpenDialogKHDestDir_Click(object sender, EventArgs e)
        {
            FolderBrowserDialog FolderBrowserDialog1 = new FolderBrowserDialog();
            FolderBrowserDialog1.Description = "KH*.DBFの移動先フォルダを指定してください。";
            FolderBrowserDialog1.RootFolder = Environment.SpecialFolder.Desktop;
            if (txtKHDestDir.Text.Trim() != null && Directory.Exists(txtKHDestDir.Text.Trim()))
            {
                FolderBrowserDialog1.SelectedPath = txtKHDestDir.Text;
            }
            FolderBrowserDialog1.ShowNewFolderButton = true;
            if (FolderBrowserDialog1.ShowDialog(this) == DialogResult.OK)
            {
                txtKHDestDir.Text = FolderBrowserDialog1.SelectedPath;
            }
        }

        /// <summary>
        /// A new DRS folder is only put into the box; Drs.ini is not read again here.
        /// </summary>
        private void btnOpenDialogDrsDir_Click(object sender, EventArgs e)
        {
            FolderBrowserDialog FolderBrowserDialog1 = new FolderBrowserDialog();
            FolderBrowserDialog1.Description = "DRSフォルダを指定してください。";
            FolderBrowserDialog1.RootFolder = Environment.SpecialFolder.Desktop;
            if (txtDrsDir.Text.Trim() != null && Directory.Exists(txtDrsDir.Text.Trim()))
            {
                FolderBrowserDialog1.SelectedPath = txtDrsDir.Text;
            }
            FolderBrowserDialog1.ShowNewFolderButton = true;
            if (FolderBrowserDialog1.ShowDialog(this) == DialogResult.OK)
            {
                txtDrsDir.Text = FolderBrowserDialog1.SelectedPath;
            }
        }

        /// <summary>
        /// A changed log folder takes effect at the next save, which reopens the log when the
        /// folder differs from the stored one.
        /// </summary>
        private void btnOpenDialogLogDir_Click(object sender, EventArgs e)
        {
            FolderBrowserDialog FolderBrowserDialog1 = new FolderBrowserDialog();
            FolderBrowserDialog1.Description = "ログフォルダを指定してください。";
            FolderBrowserDialog1.RootFolder = Environment.SpecialFolder.Desktop;
            if (txtLogDir.Text.Trim() != null && Directory.Exists(txtLogDir.Text.Trim()))
            {
                FolderBrowserDialog1.SelectedPath = txtLogDir.Text;
            }
            FolderBrowserDialog1.ShowNewFolderButton = true;
            if (FolderBrowserDialog1.ShowDialog(this) == DialogResult.OK)
            {
                txtLogDir.Text = FolderBrowserDialog1.SelectedPath;
            }
        }

        /// <summary>
        /// Picks the server DRS folder, which the save check requires to exist.
        /// </summary>
        private void btnOpenDialogServerDrsDir_Click(object sender, EventArgs e)
        {
            FolderBrowserDialog FolderBrowserDialog1 = new FolderBrowserDialog();
            FolderBrowserDialog1.Description = "サーバーのDRSフォルダを指定してください。";
            FolderBrowserDialog1.RootFolder = Environment.SpecialFolder.Desktop;
            if (txtServerDrsDir.Text.Trim() != null && Directory.Exists(txtServerDrsDir.Text.Trim()))
            {
                FolderBrowserDialog1.SelectedPath = txtServerDrsDir.Text;
            }
            FolderBrowserDialog1.ShowNewFolderButton = true;
            if (FolderBrowserDialog1.ShowDialog(this) == DialogResult.OK)
            {
                txtServerDrsDir.Text = FolderBrowserDialog1.SelectedPath;
            }
        }

        /// <summary>
        /// Shared by both radio buttons: the Oracle panel is enabled only while Oracle is checked,
        /// and leaving Oracle blanks the three fields, so a later save stores no Oracle values.
        /// </summary>
        private void optBrainsDB_M16_CheckedChanged(object sender, EventArgs e)
        {
            pnlBrainsDBinfo_Oracle.Enabled = optBrainsDB_Oracle.Checked;
            if (optBrainsDB_Oracle.Checked)
            {
                txtBrainsDBinfoOracleUid.Focus();
            }
            else 
            {
                txtBrainsDBinfoOracleUid.Text = "";
                txtBrainsDBinfoOraclePwd.Text = "";
                txtBrainsDBinfoOracleDns.Text = "";
            }
        }

        /// <summary>
        /// The interval box and the tray icon follow the checkbox; unchecking blanks the interval.
        /// The timer itself is started only by MainForm_Resize.
        /// </summary>
        private void chkUseTimerDrstbl_info_CheckedChanged(object sender, EventArgs e)
        {
            txtDrstblInfo_TimerInterval.Enabled = chkUseTimerDrstbl_info.Checked;

            notifyIcon1.Visible = chkUseTimerDrstbl_info.Checked;

            if (chkUseTimerDrstbl_info.Checked)
            {
                txtDrstblInfo_TimerInterval.Focus();
            }
            else 
            {
                txtDrstblInfo_TimerInterval.Text = "";
            }
        }

        private void tabControl1_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (tabControl1.SelectedTab == tabEnv)
            {
                txtDrsDir.Focus();
            }
            if (tabControl1.SelectedTab == tabDrstbl_info)
            {
                txtDrstblInfo_SourceCsv.Focus();
            }
            // On opening the KH tab, an empty source folder is filled from
            // DrsFileTable.getFiletblKHdir for the DRS folder, and an empty destination then
            // becomes source + \KH退避, for example C:\DRS\data gives C:\DRS\data\KH退避.
            if (tabControl1.SelectedTab == tabKH)
            {
                if (txtKHSourceDir.Text.Trim() == "")
                {
                    txtKHSourceDir.Text = DrsFileTable.getFiletblKHdir(txtDrsDir.Text.Trim());
                }

                if (txtKHSourceDir.Text.Trim() != "" && txtKHDestDir.Text.Trim() == "")
                {
                    txtKHDestDir.Text = txtKHSourceDir.Text.Trim() + @"\KH退避";
                }
                txtKHDestDir.Focus();
            }
        }

        /// <summary>
        /// Checks run in a fixed order and the first failure shows a message, moves focus and
        /// returns before anything is written. The DRS, log and server DRS folders are required;
        /// the KH folders and the CSV are checked only when filled in.
        /// </summary>
        private void btnSaveSetting_Click(object sender, EventArgs e)
        {
            try
            {
                if (!Directory.Exists(txtDrsDir.Text.Trim()))
                {
                    comfn.MessageBoxShow("DRSフォルダを設定してください。", this.Text, true);
                    txtDrsDir.Focus();
                    return;
                }

                if (!Directory.Exists(txtLogDir.Text.Trim()))
                {
                    comfn.MessageBoxShow("Logフォルダを設定してください。", this.Text, true);
                    txtLogDir.Focus();
                    return;
                }

                if (!Directory.Exists(txtServerDrsDir.Text.Trim()))
                {
                    comfn.MessageBoxShow("サーバーのDRSフォルダを設定してください。", this.Text, true);
                    txtServerDrsDir.Focus();
                    return;
                }

                if (txtKHSourceDir.Text.Trim() != "" && (!Directory.Exists(txtKHSourceDir.Text.Trim())))
                {
                    comfn.MessageBoxShow("KH*.DBFの参照先フォルダを設定してください。", this.Text, true);
                    tabControl1.SelectedTab = tabKH;
                    txtKHSourceDir.Focus();
                    return;
                }

                if (txtKHDestDir.Text.Trim() != "" && (!Directory.Exists(txtKHDestDir.Text.Trim())))
                {
                    comfn.MessageBoxShow("KH*.DBFの移動先フォルダを設定してください。", this.Text, true);
                    tabControl1.SelectedTab = tabKH;
                    txtKHDestDir.Focus();
                    return;
                }

                // An Oracle setting is saved only after a live connection succeeds; ConnectionTest
                // shows its own error first, then this message.
                if (optBrainsDB_Oracle.Checked &&
                    (!ConnectionTest(txtBrainsDBinfoOracleDns.Text.Trim(), txtBrainsDBinfoOracleUid.Text.Trim(), txtBrainsDBinfoOraclePwd.Text.Trim())))
                {
                    MessageBox.Show("接続できません。設定を確認してください。", this.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                    txtBrainsDBinfoOracleUid.Focus();
                    return;
                }

                // With the timer on, the interval must be a number of at least 1 second; an empty
                // box fails the check.
                if (chkUseTimerDrstbl_info.Checked && comfn.ToNumber(txtDrstblInfo_TimerInterval.Text) < 1)
                {
                    comfn.MessageBoxShow("タイマー間隔を設定してください。", this.Text, true);
                    tabControl1.SelectedTab = tabDrstbl_info;
                    txtDrstblInfo_TimerInterval.Focus();
                    return;
                }

                if (txtDrstblInfo_SourceCsv.Text != "" && (!File.Exists(txtDrstblInfo_SourceCsv.Text)))
                {
                    comfn.MessageBoxShow("csvが存在しません。。設定を確認してください。", this.Text, true);
                    tabControl1.SelectedTab = tabDrstbl_info;
                    txtDrstblInfo_SourceCsv.Focus();
                    return;
                }


                //ログフォルダ変更用
                string oldLogDir = "";
                // The stored log folder is read before writing, so the log is reopened only when
                // it changes; a failed read leaves "" here, which always differs from the
                // validated new folder and forces a reopen.
                try
                {
                    EnvXml enx = Env.Read(true);
                    if (enx != null)
                    {
                        oldLogDir = enx.LogDir;
                    }
                }
                catch
                {
                }


                #region > save setting

                // Each save writes a fresh EnvXml; the Oracle values and the interval are set only
                // when their option is on and are otherwise left unset here.
                EnvXml env = new EnvXml();

                env.DrsDir = txtDrsDir.Text.Trim();
                env.LogDir = txtLogDir.Text.Trim();

                env.ServerDrsDir = txtServerDrsDir.Text.Trim();

                env.M16 = optBrainsDB_M16.Checked;

                env.Oracle = optBrainsDB_Oracle.Checked;
                if (env.Oracle)
                {
                    env.OraUid = txtBrainsDBinfoOracleUid.Text.Trim();
                    env.OraPwd = txtBrainsDBinfoOraclePwd.Text.Trim();
                    env.OraDns = txtBrainsDBinfoOracleDns.Text.Trim();
                }

                env.DrstblInfo_SourceCsv = txtDrstblInfo_SourceCsv.Text.Trim();
                env.DrstblInfo_UseTimer = chkUseTimerDrstbl_info.Checked;
                if (env.DrstblInfo_UseTimer)
                {
                    // Seconds are stored as an int; showSetting multiplies them by 1000 for the
                    // timer.
                    env.DrstblInfo_TimerInterval = (int)comfn.ToNumber(txtDrstblInfo_TimerInterval.Text);
                }

                env.KHSourceDir = txtKHSourceDir.Text.Trim();
                env.KHDestDir = txtKHDestDir.Text.Trim();

                Env.Write(env);

                // Only the Save button itself gets the message and the tab rearrangement; the jobs
                // and FormClosing call this with other senders.
                if (sender == btnSaveSetting)
                {
                    MessageBox.Show("保存しました。", this.Text, MessageBoxButtons.OK, MessageBoxIcon.Information);
                }

                if (sender == btnSaveSetting)
                {
                    // remove
                    tabControl1.TabPages.Remove(tabDrstbl_info);

                    if (!env.M16)
                    {
                        tabControl1.TabPages.Insert(0, tabDrstbl_info);
                    }

                }

                // Re-reads what was just written into the controls; with Oracle this runs
                // ConnectionTest again.
                this.showSetting();

                if (oldLogDir != txtLogDir.Text.Trim())
                {
                    Log.Open(txtLogDir.Text, System.Windows.Forms.Application.ProductName);
                }

                txtDrsDir.Focus();

                #endregion
            }
            catch (Exception ex)
            {
                comfn.MessageBoxShow(ex.Message, this.Name + ".btnSaveSetting_Click()", true);
            }
        }

        /// <summary>
        /// Nothing is changed when no settings are stored. The radio buttons are only set to true,
        /// never to false; checking one unchecks the other because both sit on tabEnv.
        /// </summary>
        private void showSetting()
        {
            EnvXml env = Env.Read(true);
            if (env == null)
            {
                return;
            }
            txtDrsDir.Text = env.DrsDir;
            txtLogDir.Text = env.LogDir;

            txtServerDrsDir.Text = env.ServerDrsDir;

            if (env.M16)
            {
                optBrainsDB_M16.Checked = true;
            }
            if (env.Oracle)
            {
                optBrainsDB_Oracle.Checked = true;
                txtBrainsDBinfoOracleUid.Text = env.OraUid;
                txtBrainsDBinfoOraclePwd.Text = env.OraPwd;
                txtBrainsDBinfoOracleDns.Text = env.OraDns;
                // The connection is tested at load and after every save; a failure shows both
                // ConnectionTest's error and this message, but the values stay in place.
                if (!ConnectionTest(txtBrainsDBinfoOracleDns.Text.Trim(), txtBrainsDBinfoOracleUid.Text.Trim(), txtBrainsDBinfoOraclePwd.Text.Trim()))
                {
                    comfn.MessageBoxShow("接続できません。環境を設定してください。", this.Text, true);
                }
            }

            txtKHSourceDir.Text = env.KHSourceDir;
            txtKHDestDir.Text = env.KHDestDir;

            txtDrstblInfo_SourceCsv.Text = env.DrstblInfo_SourceCsv;

            chkUseTimerDrstbl_info.Checked = env.DrstblInfo_UseTimer;
            // The tray icon is shown exactly when timer monitoring is on.
            notifyIcon1.Visible = chkUseTimerDrstbl_info.Checked; //タスクトレイの表示非表示
            if (chkUseTimerDrstbl_info.Checked)
            {
                if (env.DrstblInfo_TimerInterval > 0)
                {
                    // Seconds become milliseconds: 30 gives 30000. With 0 the timer keeps its
                    // previous Interval.
                    timerDrstbl_info.Interval = 1000 * env.DrstblInfo_TimerInterval;
                }
                txtDrstblInfo_TimerInterval.Text = env.DrstblInfo_TimerInterval.ToString();
            }

            if (env.M16)
            {
                tabControl1.TabPages.Remove(tabDrstbl_info);
            }

        }

        /// <summary>
        /// The string passed as sender marks a manual run: it asks for confirmation and shows the
        /// result messages.
        /// </summary>
        private void btnExecDrstbl_info_Click(object sender, EventArgs e)
        {
            this.ExecuteDrstbl_info("btnExecDrstbl_info");
        }

        private void timerDrstbl_info_Tick(object sender, EventArgs e)
        {
            // The timer is stopped during the run, which pumps messages with DoEvents and may
            // sleep 10 seconds, so no second tick starts a run on top of it; the run catches its
            // own errors, so the timer is always switched back on.
            this.timerDrstbl_info.Enabled = false;

            this.ExecuteDrstbl_info("timerDrstbl_info");

            this.timerDrstbl_info.Enabled = true;
        }

        /// <summary>
        /// The sender string picks the mode: "btnExecDrstbl_info" asks first and reports in
        /// dialogs, while "timerDrstbl_info" first compares the table's first row with the CSV and
        /// restores only when they differ.
        /// </summary>
        private void ExecuteDrstbl_info(string sender)
        {
            lblMsg.Text = "";
            try
            {
                // A missing CSV stops both modes with a dialog, including the timer run.
                if (!File.Exists(txtDrstblInfo_SourceCsv.Text))
                {
                    comfn.MessageBoxShow("csvが存在しません。。設定を確認してください。", this.Text, true);
                    tabControl1.SelectedTab = tabDrstbl_info;
                    txtDrstblInfo_SourceCsv.Focus();
                    return;
                }
                // The connection check uses the text boxes, while the restore below uses the
                // values read back from the settings.
                if (!ConnectionTest(txtBrainsDBinfoOracleDns.Text.Trim(), txtBrainsDBinfoOracleUid.Text.Trim(), txtBrainsDBinfoOraclePwd.Text.Trim()))
                {
                    MessageBox.Show("接続できません。設定を確認してください。", this.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                    tabControl1.SelectedTab = tabEnv;
                    txtBrainsDBinfoOracleUid.Focus();
                    return;
                }

                // Settings are saved before the run; if validation fails nothing is written, and
                // Env.Read then returns the previously stored settings, which the run uses.
                this.btnSaveSetting_Click(sender, new System.EventArgs());

                EnvXml env = Env.Read(true);
                if (env == null)
                {
                    return;
                }

                if (sender == "btnExecDrstbl_info")
                {
                    if (MessageBox.Show(@"DRSTBL_INFOの復旧を実行します。よろしいですか？",
                        "実行", MessageBoxButtons.YesNo, MessageBoxIcon.Question) != DialogResult.Yes)
                    {
                        return;
                    }
                }

                // The tabs are locked for the run; the finally block unlocks them on every exit,
                // including the early returns.
                tabControl1.Enabled = false;

                if (sender == "btnExecDrstbl_info")
                {
                    Log.Write(@"開始しました。", "drstbl_info", "", false);

                    Log.Write(@"[sender] " + sender.ToString(), "drstbl_info", "", false);
                }

                System.Text.StringBuilder sb = new System.Text.StringBuilder();


                // oracle
                OleDbConnectionStringBuilder csb = new OleDbConnectionStringBuilder();
                csb["Provider"] = "OraOLEDB.Oracle";
                csb["Data Source"] = env.OraDns ?? "";
                csb["User ID"] = env.OraUid ?? "";
                csb["PassWord"] = env.OraPwd ?? "";
                string strConn = csb.ConnectionString;

                // Check for changing drstbl_info
                if (sender == "timerDrstbl_info")
                {

                    // drstbl_infoのrecno=1に、csvの先頭行にあるDとIとRのテーブルが格納されているか読み込む
                    string strOra_DIR = "";
                    string strOra_NdxName = "";
                    // oracle
                    using (OleDbConnection con = new OleDbConnection())
                    {
                        con.ConnectionString = strConn;
                        con.Open();

                        using (OleDbCommand cmd = new OleDbCommand())
                        {
                            cmd.Connection = con;
                            cmd.CommandText = "select * from drstbl_info where recno = 1";
                            OleDbDataReader dr = null;
                            dr = cmd.ExecuteReader();
                            // With no recno 1 row both strings stay empty, so the comparison below
                            // uses an empty NDXNAME0C15.
                            if (dr.Read())
                            {
                                strOra_NdxName = dr["NDXNAME0C15"].ToString().Trim();
                                // The first seven columns are joined with commas, only for the NG
                                // log line.
                                for (int i = 0; i < 7; i++)
                                {
                                    strOra_DIR = strOra_DIR + dr[i].ToString().Trim() + ",";
                                }
                                // Drops the trailing comma: "a,b,c,d,e,f,g," becomes
                                // "a,b,c,d,e,f,g".
                                strOra_DIR = strOra_DIR.Substring(0, strOra_DIR.Length - 1);
                            }

                        }
                        con.Close();
                        con.Dispose();
                    }

                    // csvの先頭行にあるDとIとRのテーブルが格納されているか読み込む    
                    string strCsv_DIR = "";
                    using (StreamReader sr = new StreamReader(env.DrstblInfo_SourceCsv, Encoding.GetEncoding("shift_jis")))
                    {
                        while (sr.Peek() > -1)
                        {
                            // Double quotes become single quotes before the split, so for
                            // 1,"a","b","X01" the fourth field is 'X01' and, with the quotes
                            // removed, X01.
                            string[] stDatas = sr.ReadLine().Trim().Replace("\"", @"'").Split(new char[] { ',' });
                            if (stDatas != null)
                            {
                                if (comfn.ToNumber(stDatas[0]) == 1)
                                {
                                    strCsv_DIR = stDatas[3].ToString().Replace("'", "").Trim();
                                    break;
                                }
                            }
                        }
                        sr.Close();
                    }

                    // 一致すればexit
                    if (strOra_NdxName == strCsv_DIR)
                    {
                        return;
                    }

                    Log.Write(@"開始しました。", "drstbl_info", "", false);
                    Log.Write(@"[sender] " + sender.ToString(), "drstbl_info", "", false);
                    Log.Write(@"NG：" + strOra_DIR, "drstbl_info", "TBLチェック", false);

                    // 10秒間休止
                    System.Threading.Thread.Sleep(10000);
                }




                // The restore runs in one transaction: all rows are deleted and one row is
                // inserted per CSV line, and any exception rolls back the delete as well, so the
                // table keeps its earlier contents.
                using (OleDbConnection con = new OleDbConnection())
                {
                    con.ConnectionString = strConn;
                    con.Open();
                    OleDbTransaction tran;
                    tran = con.BeginTransaction();

                    using (OleDbCommand cmd = new OleDbCommand())
                    {
                        try
                        {
                            cmd.Connection = con;
                            cmd.Transaction = tran;

                            cmd.CommandText = @"delete from drstbl_info";
                            Log.Write(cmd.CommandText, "drstbl_info", "SQL", false);
                            lblMsg.Text = cmd.CommandText;
                            // DoEvents lets the status label repaint before each command, since
                            // the whole loop runs on the UI thread.
                            Application.DoEvents();
                            cmd.ExecuteNonQuery();

                            using (var sr = new StreamReader(env.DrstblInfo_SourceCsv, Encoding.GetEncoding("shift_jis")))
                            {
                                while (sr.Peek() > -1)
                                {
                                    string strLine = sr.ReadLine().Trim();
                                    // Every value goes in as a VarWChar parameter; empty or NULL
                                    // fields arrive as DBNull.
                                    List<object> values = ParseCsvValues(strLine);

                                    // The builder and parameter list are reset for each line,
                                    // because one command is reused for all inserts.
                                    sb.Length = 0;
                                    sb.Append(@"insert into drstbl_info values (");
                                    cmd.Parameters.Clear();
                                    for (int i = 0; i < values.Count; i++)
                                    {
                                        if (i > 0)
                                        {
                                            sb.Append(",");
                                        }
                                        sb.Append("?");
                                        // OleDb binds the ? markers by position, so the parameters
                                        // must be added in field order. For 1,'a',,NULL the
                                        // command is insert into drstbl_info values (?,?,?,?) with
                                        // "1", "a", DBNull, DBNull.
                                        OleDbParameter prm = cmd.Parameters.Add("p" + i.ToString(), OleDbType.VarWChar);
                                        prm.Value = values[i];
                                    }
                                    sb.Append(")");
                                    cmd.CommandText = sb.ToString();
                                    // The log and the label show the raw CSV line, not the bound
                                    // values.
                                    string strLogText = @"insert into drstbl_info values (" + strLine + ")";
                                    Log.Write(strLogText, "drstbl_info", "SQL", false);
                                    lblMsg.Text = strLogText;
                                    Application.DoEvents();
                                    cmd.ExecuteNonQuery();
                                }
                                sr.Close();
                            }
                            // Commit happens only after every line has been inserted.
                            tran.Commit();

                        }
                        catch (Exception ex)
                        {
                            // Dialogs appear only in manual mode, and the return skips the
                            // completion lines in the log.
                            tran.Rollback();
                            if (sender == "btnExecDrstbl_info")
                            {
                                comfn.MessageBoxShow(ex.Message, "drstbl_info", true);
                                comfn.MessageBoxShow("ロールバックしました。", "drstbl_info", true);
                            }
                            Log.Write(new string('-', 100), "", "", false);
                            return;
                        }
                    }
                    con.Close();
                    con.Dispose();

                }

                lblMsg.Text = "";
                Application.DoEvents();

                Log.Write(@"実行しました。", "drstbl_info", "", false);
                Log.Write(new string('-', 100), "", "", false);

                // The success dialog is shown only for manual runs; timer runs report to the log
                // alone.
                if (sender == "btnExecDrstbl_info")
                {
                    MessageBox.Show(@"DRSTBL_INFO復旧を実行しました。", this.Text, MessageBoxButtons.OK, MessageBoxIcon.Information);
                }
            }
            catch (Exception ex)
            {
                // Outer errors, including a bad CSV line in timer mode, show a dialog in both
                // modes.
                comfn.MessageBoxShow(ex.Message, "ExecuteDrstbl_info", false);
            }
            finally
            {
                lblMsg.Text = "";
                tabControl1.Enabled = true;
            }
        }

        /// <summary>
        /// Splits one CSV line on commas. Leading blanks are skipped; a field opening with " or '
        /// runs to the matching quote, a doubled quote gives one quote, and text after the closing
        /// quote up to the comma is dropped. Unquoted fields are trimmed, and empty or NULL in any
        /// case becomes DBNull.
        /// </summary>
        private static List<object> ParseCsvValues(string line)
        {
            List<object> values = new List<object>();
            int pos = 0;
            while (true)
            {
                while (pos < line.Length && char.IsWhiteSpace(line[pos])) pos++;
                StringBuilder field = new StringBuilder();
                if (pos < line.Length && (line[pos] == '"' || line[pos] == '\''))
                {
                    char q = line[pos++];
                    while (pos < line.Length)
                    {
                        if (line[pos] == q)
                        {
                            if (pos + 1 < line.Length && line[pos + 1] == q) { field.Append(q); pos += 2; continue; }
                            pos++;
                            break;
                        }
                        field.Append(line[pos++]);
                    }
                    while (pos < line.Length && line[pos] != ',') pos++;
                    // A quoted field is kept as text even when empty, so '' gives "" rather than
                    // DBNull.
                    values.Add(field.ToString());
                }
                else
                {
                    while (pos < line.Length && line[pos] != ',') field.Append(line[pos++]);
                    string raw = field.ToString().Trim();
                    if (raw == "" || string.Equals(raw, "NULL", StringComparison.OrdinalIgnoreCase))
                        values.Add(DBNull.Value);
                    else
                        values.Add(raw);
                }
                // A trailing comma gives a final empty field: 1, 'O''K' x ,null, yields "1",
                // "O'K", DBNull, DBNull, and an empty line yields one DBNull.
                if (pos >= line.Length) break;
                pos++;
            }
            return values;
        }

        /// <summary>
        /// The string sender marks a manual run with confirmation and result dialogs.
        /// </summary>
        private void btnExecKH_Click(object sender, EventArgs e)
        {
            this.ExecuteKH("btnExecKH");
        }

        /// <summary>
        /// With "btnExecKH" the run asks first and reports in dialogs; with "auto", from the
        /// command line, it does neither and closes the form at the end, which runs FormClosing.
        /// </summary>
        private void ExecuteKH(string sender)
        {
            lblMsg.Text = "";
            try
            {
                if (!Directory.Exists(txtKHSourceDir.Text.Trim()))
                {
                    comfn.MessageBoxShow("KH*.DBFの参照先フォルダを設定してください。", this.Text, true);
                    tabControl1.SelectedTab = tabKH;
                    txtKHSourceDir.Focus();
                    return;
                }

                // A destination that does not exist is created when its parent folder exists.
                if (!Directory.Exists(txtKHDestDir.Text.Trim()))
                {
                    if (Directory.Exists(Directory.GetParent(txtKHDestDir.Text.Trim()).ToString()))
                    {
                        Directory.CreateDirectory(txtKHDestDir.Text.Trim());
                    }
                }

                if (!Directory.Exists(txtKHDestDir.Text.Trim()))
                {
                    comfn.MessageBoxShow("KH*.DBFの参照先フォルダを設定してください。", this.Text, true);
                    tabControl1.SelectedTab = tabKH;
                    txtKHSourceDir.Focus();
                    return;
                }

                // Settings are saved first; the run continues with the text box values read below.
                this.btnSaveSetting_Click(sender, new System.EventArgs());

                if (Env.Read(true) == null)
                {
                    return;
                }

                if (sender == "btnExecKH")
                {
                    if (MessageBox.Show(@"KH削除を実行します。よろしいですか？",
                        "実行", MessageBoxButtons.YesNo, MessageBoxIcon.Question) != DialogResult.Yes)
                    {
                        return;
                    }
                }

                tabControl1.Enabled = false;

                Log.Write(@"開始しました。", "KH削除", "", false);
                Log.Write(@"[sender] " + sender.ToString(), "KH削除", "", false);

                bool blnKH = false;
                bool blnRT = false;

                string khSourceDir = txtKHSourceDir.Text.Trim();
                string khDestDir = txtKHDestDir.Text.Trim();
                // Paths are joined with a backslash.
                string fsp = @"\";

                // KH

                #region > KH

                string strTranDir = khDestDir + fsp + DateTime.Now.ToString("yyyyMMdd");
                // Moved files go into destination\yyyyMMdd, created here when new; if it already
                // exists, _01, _02 and so on are tried until a free name is found, and that folder
                // is created only once a file is about to be moved.
                if (!Directory.Exists(strTranDir))
                {
                    Directory.CreateDirectory(strTranDir);
                }
                else
                {
                    // Change the transfer directory name
                    int i = 0;
                    while (Directory.Exists(strTranDir))
                    {
                        i++;
                        strTranDir = txtKHDestDir.Text.Trim() + @"\" + DateTime.Now.ToString("yyyyMMdd") + @"_" + i.ToString("00");
                    }
                }

                Log.Write(@"[移動元] " + khSourceDir, "KH削除", "", false);
                Log.Write(@"[移動先] " + strTranDir, "KH削除", "", false);

                string[] sourceFiles;
                // Each match is moved, not copied; a failing move ends the run through the catch,
                // and files already moved stay in the dated folder.
                sourceFiles = Directory.GetFiles(khSourceDir, @"kh*.*");
                if (sourceFiles.Length != 0)
                {
                    foreach (string fileOld in sourceFiles)
                    {
                        if (!Directory.Exists(strTranDir))
                        {
                            Directory.CreateDirectory(strTranDir);
                        }

                        string fileNew = strTranDir + @"\" + Path.GetFileName(fileOld);
                        lblMsg.Text = @"[移動] " + fileOld + @" → " + fileNew;
                        Application.DoEvents();
                        Log.Write(fileOld + @" → " + fileNew, "KH削除", "移動", false);

                        System.IO.File.Move(fileOld, fileNew);

                        blnKH = true;
                    }
                }
                if (!blnKH)
                {
                    Log.Write("KH*.DBFなし", "KH削除", "", false);
                }
                #endregion
                // rdtyou40

                #region > rdtyou40

                string[] sourceFiles2;
                // The same move is done for rdtyou40.* into the same dated folder.
                sourceFiles2 = Directory.GetFiles(khSourceDir, @"rdtyou40.*");
                if (sourceFiles2.Length != 0)
                {
                    foreach (string fileOld in sourceFiles2)
                    {
                        if (!Directory.Exists(strTranDir))
                        {
                            Directory.CreateDirectory(strTranDir);
                        }

                        string fileNew = strTranDir + @"\" + Path.GetFileName(fileOld);
                        lblMsg.Text = @"[移動] " + fileOld + @" → " + fileNew;
                        Application.DoEvents();
                        Log.Write(fileOld + @" → " + fileNew, "KH削除", "移動", false);

                        System.IO.File.Move(fileOld, fileNew);

                        blnRT = true;
                    }
                }
                if (!blnRT)
                {
                    Log.Write("rdtyou40.*なし", "KH削除", "", false);
                }


                #endregion

                // default_kh
                #region > default_kh

                string defaultKhDir = appPath + @"\default_kh";

                Log.Write(@"> ダミーDBFをコピー", "KH削除", "", false);
                Log.Write(@"[移動元] " + defaultKhDir, "KH削除", "", false);
                Log.Write(@"[移動先] " + khSourceDir, "KH削除", "", false);


                string[] sourceFiles3;
                sourceFiles3 = Directory.GetFiles(defaultKhDir, @"*.*");
                if (sourceFiles3.Length != 0)
                {
                    foreach (string fileOld in sourceFiles3)
                    {
                        string fileNew = khSourceDir + @"\" + Path.GetFileName(fileOld);
                        lblMsg.Text = @"[移動] " + fileOld + @" → " + fileNew;
                        Application.DoEvents();
                        Log.Write(fileOld + @" → " + fileNew, "KH削除", "コピー", false);

                        System.IO.File.Copy(fileOld, fileNew, true);
                    }
                }


                #endregion

                lblMsg.Text = "";
                Application.DoEvents();
     
                Log.Write("実行しました。", "KH削除", "", false);
                Log.Write(new string('-', 100), "", "", false);

                if (sender == "btnExecKH")
                {
                    // The completion text says whether either kind of file was found.
                    if (blnKH | blnRT)
                    {
                        MessageBox.Show(@"KH削除を実行しました。", this.Text, MessageBoxButtons.OK, MessageBoxIcon.Information);
                    }
                    else
                    {
                        MessageBox.Show(@"KH削除を実行しましたが、対象のファイルはありませんでした。", this.Text, MessageBoxButtons.OK, MessageBoxIcon.Information);
                    }
                }
                // Closing runs FormClosing, which saves again and logs the command-line exit
                // message.
                if ((sender == "auto"))
                {
                    this.Close();
                }
            }
            catch (Exception ex)
            {
                // Errors are shown in a dialog in both modes, and an "auto" run then stays open.
                comfn.MessageBoxShow(ex.Message, "ExecuteKH", false);
            }
            finally
            {
                // The label is cleared and the tabs unlocked on every exit, including the early
                // returns.
                lblMsg.Text = "";
                tabControl1.Enabled = true;
            }
        }

        #endregion


    }
}
