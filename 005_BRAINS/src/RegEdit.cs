/*
 * Maintains this application's registry data under HKLM\Software: history entries, stored as value
 * names, and per-facility subkeys. Load resets every radio button and raises mLoad, and the first
 * Activated after that fills both grids through showHistory and showSubkey. History actions work
 * on the key named by the subkey field and fall back to the application root key when that key is
 * missing. Subkey actions always work on the root key. Each add or delete asks for confirmation,
 * writes through Log.Write and reloads the affected grid.
 */
using System;
using System.Windows.Forms;
using System.Reflection;
using System.Drawing;
using Microsoft.Win32;
using System.IO;
using BRAINSファイル更新CDコピー;

namespace BRAINSファイル更新
{
    public partial class RegEdit : Form
    {
        /// <summary>
        /// Raised at the end of RegEdit_Load and cleared by the next Activated. Activated fires
        /// every time the form regains focus, including after each message box closes, so this flag
        /// limits the grid fill to the first activation.
        /// </summary>
        public bool mLoad = false;
        /// <summary>
        /// Name of the facility subkey whose key holds the history values. An empty string makes
        /// the history code use the application root key. It is read in RegEdit_Load for the
        /// caption, so the caller sets it before the form loads.
        /// </summary>
        public string subkey = "";

        public RegEdit()
        {
            InitializeComponent();
        }

        /// <summary>
        /// KeyPressイベント
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void RegEdit_KeyPress(object sender, KeyPressEventArgs e)
        {
            try
            {
                // Marks Enter as handled so it inserts no character into the focused control.
                if (e.KeyChar == (char)(Keys.Return))
                {
                    e.Handled = true;
                }
            }
            catch (Exception ex)
            {
                comfn.MessageBoxShow(ex.Message, ".KeyPress()", true);
            }
        }

        /// <summary>
        /// KeyDownイベント
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void RegEdit_KeyDown(object sender, KeyEventArgs e)
        {
            try
            {
                switch (e.KeyCode)
                {
                    case Keys.Return:
                        // KeyPreview is on, so Enter in either text box reaches the form first.
                        // Focus moves to the matching add button rather than acting at once. If no
                        // control has focus, ActiveCtrl is null and the exception is reported by
                        // the catch below.
                        Control ActiveCtrl = this.ActiveControl;
                        if (ActiveCtrl.Name == "txtAdd")
                        {
                            btnAdd.Focus();
                        }
                        if (ActiveCtrl.Name == "txtAddSubkey")
                        {
                            btnAddSubkey.Focus();
                        }
                        break;
                    // Escape closes and disposes the form, as btnEnd does.
                    case Keys.Escape:
                        this.Close();
                        this.Dispose();
                        break;
                }
            }
            catch (Exception ex)
            {
                comfn.MessageBoxShow(ex.Message, ".KeyDown()", true);
            }
        }

        /// <summary>
        /// 終了ボタンクリックイベント
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void btnEnd_Click(object sender, EventArgs e)
        {
            this.Close();
            this.Dispose();
        }

        /// <summary>
        /// 削除レジストリオプションボタンクリックイベント
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void optDelete_CheckedChanged(object sender, EventArgs e)
        {
            // All four radio buttons sit directly on the form, so checking one unchecks the other
            // three. Each handler enables only its own panel, so at most one panel is usable at a
            // time.
            pnlDelete.Enabled = optDelete.Checked;
        }

        /// <summary>
        /// 追加レジストリオプションボタンクリックイベント
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void optAdd_CheckedChanged(object sender, EventArgs e)
        {
            // Entering add mode also puts the caret in the text box, so the user can type straight
            // away.
            pnlAdd.Enabled = optAdd.Checked;
            if (optAdd.Checked)
            {
                txtAdd.Focus();
            }
        }

        /// <summary>
        /// 削除サブキーオプションボタンクリックイベント
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void optDeleteSubkey_CheckedChanged(object sender, EventArgs e)
        {
            pnlDeleteSubkey.Enabled = optDeleteSubkey.Checked;
        }

        /// <summary>
        /// 追加サブキーオプションボタンクリックイベント
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void optAddSubkey_CheckedChanged(object sender, EventArgs e)
        {
            pnlAddSubkey.Enabled = optAddSubkey.Checked;
            if (optAddSubkey.Checked)
            {
                txtAddSubkey.Focus();
            }
        }

        /// <summary>
        /// Loadイベント
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void RegEdit_Load(object sender, EventArgs e)
        {
            try
            {
                // Clears the "yyyymmdd" design-time text from the history text box.
                txtAdd.Text = "";
                // The radio buttons start unchecked, so setting Checked to false alone would raise
                // no CheckedChanged event. Setting each one true and then false fires the handler
                // twice, which leaves every panel disabled.
                optDelete.Checked = true;
                optDelete.Checked = false;
                optAdd.Checked = true;
                optAdd.Checked = false;
                txtAddSubkey.Text = "";
                optDeleteSubkey.Checked = true;
                optDeleteSubkey.Checked = false;
                optAddSubkey.Checked = true;
                optAddSubkey.Checked = false;
                // The caption takes subkey before the null check below, so it keeps the original
                // name even if subkey is then cleared. An empty subkey gives a caption ending in
                // "[]".
                this.Text += "[" + subkey + "]";
                // When Env.getSubkeys() returns null, subkey is reset to empty, so the history
                // actions use the application root key.
                if (Env.getSubkeys() == null)
                {
                    subkey = "";
                }
                // Set last: if any earlier step throws, the flag stays false and Activated never
                // fills the grids.
                mLoad = true;
            }
            catch (Exception ex)
            {
                comfn.MessageBoxShow(ex.Message, ".Load()", true);
            }
        }

        /// <summary>
        /// Activatedイベント
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void RegEdit_Activated(object sender, EventArgs e)
        {
            if (mLoad)
            {
                mLoad = false;
                showHistory();                          // 実行履歴表示

                // Delete mode is the default. With no history rows it switches to add mode, which
                // also focuses txtAdd.
                optDelete.Checked = true;
                if (dgvHistory.Rows.Count == 0)
                {
                    optDelete.Checked = false;
                    optAdd.Checked = true;
                }

                showSubkey();                           // 医療機関名サブキー一覧表示
            }
        }

        /// <summary>
        /// 実行履歴表示
        /// </summary>
        private void showHistory()
        {
            try
            {
                // DataSource must be cleared first, because Rows.Clear throws while the grid is
                // data-bound.
                dgvHistory.DataSource = null;
                dgvHistory.Columns.Clear();
                dgvHistory.Rows.Clear();
                // Stays disabled unless at least one history entry is bound below.
                btnDelete.Enabled = false;

                // The assembly name forms the key path, HKLM\Software\...\<AppName>\<subkey>.
                string AppName = Assembly.GetExecutingAssembly().GetName().Name;
                string SubkeyPath = "";
                if (subkey != "")
                {
                    SubkeyPath = "\\" + subkey;
                }
                // Opened read-only, since this method only lists values.
                RegistryKey crkey = Registry.LocalMachine.OpenSubKey(@"Software\jaltebex\" + AppName + SubkeyPath);

                // A subkey name with no matching key falls back to the root key, the same rule
                // used by btnDelete_Click and btnAdd_Click.
                if (crkey == null)
                {
                    crkey = Registry.LocalMachine.OpenSubKey(@"Software\jaltebex\" + AppName);
                }

                if (crkey != null)
                {
                    int Cnt = 0;
                    RegEditHistory[] reghistory = null;
                    foreach (string item in crkey.GetValueNames())
                    {
                        // Every value name except the four configuration names, compared
                        // case-insensitively, counts as one history entry. Only the name is used;
                        // the value data is ignored.
                        if (item.ToLower() != "drsdir" && item.ToLower() != "filedir" && item.ToLower() != "logdir" && item.ToLower() != "lastcompleteoption")
                        {
                            // The array grows by one per entry, so it stays null when nothing
                            // qualifies. The null check below then leaves the grid empty and
                            // btnDelete disabled.
                            Array.Resize(ref reghistory, Cnt + 1);
                            reghistory[Cnt] = new RegEditHistory(item);
                            Cnt++;
                        }
                    }

                    if (reghistory != null)
                    {
                        // btnDelete_Click reads the first bound column of this grid as the
                        // registry value name.
                        dgvHistory.DataSource = reghistory;
                        dgvHistory.ReadOnly = true;
                        dgvHistory.AllowUserToAddRows = false;
                        dgvHistory.MultiSelect = false;
                        dgvHistory.SelectionMode = DataGridViewSelectionMode.FullRowSelect;
                        dgvHistory.RowHeadersVisible = false;
                        dgvHistory.ColumnHeadersHeight = 30;
                        dgvHistory.ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter;
                        dgvHistory.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing;
                        dgvHistory.RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing;
                        dgvHistory.AllowUserToResizeColumns = true;
                        dgvHistory.AllowUserToResizeRows = false;
                        dgvHistory.DefaultCellStyle.Font = new Font("メイリオ", 12, FontStyle.Regular);
                        dgvHistory.DefaultCellStyle.ForeColor = Color.White;
                        dgvHistory.DefaultCellStyle.BackColor = Color.LightSlateGray;
                        dgvHistory.DefaultCellStyle.SelectionBackColor = Color.IndianRed;
                        foreach (DataGridViewRow row in dgvHistory.Rows) row.Height = dgvHistory.DefaultCellStyle.Font.Height + 8;   // fits the rows to the font

                        // Safe because a non-null array here holds at least one entry.
                        dgvHistory.Rows[0].Selected = true;
                        btnDelete.Enabled = true;
                    }
                }
            }
            catch (Exception ex)
            {
                comfn.MessageBoxShow(ex.Message, ".showHistory()", true);
            }
        }

        /// <summary>
        /// 削除ボタン押下後の処理
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void btnDelete_Click(object sender, EventArgs e)
        {
            try
            {
                // The grid uses full-row single selection, so at most one row can be selected.
                if (dgvHistory.SelectedRows.Count == 0)
                {
                    return;
                }
                string RegKey = dgvHistory[0, dgvHistory.SelectedRows[0].Index].Value.ToString();
                if (MessageBox.Show("インストーラバージョン[" + RegKey + "]\r\n" +
                                @"の実行履歴をレジストリより削除します。" + "\r\n" +
                                @"よろしいですか？",
                                this.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) != DialogResult.Yes)
                {
                    return;
                }

                // The environment data is read before any registry change. If it is null, the
                // delete is abandoned, because DrsDir is needed for the installer log path.
                EnvXml envxml = Env.ReadEnvXml(subkey);
                if (envxml == null)
                {
                    return;
                }

                string AppName = Assembly.GetExecutingAssembly().GetName().Name;
                string SubkeyPath = "";
                if (subkey != "")
                {
                    SubkeyPath = "\\" + subkey;
                }
                // The key is opened writable here, which DeleteValue requires.
                RegistryKey crkey = Registry.LocalMachine.OpenSubKey(@"Software\jaltebex\" + AppName + SubkeyPath, true);

                if (crkey == null)
                {
                    crkey = Registry.LocalMachine.OpenSubKey(@"Software\jaltebex\" + AppName, true);
                }

                // If neither key exists, nothing is deleted and the grid is not reloaded.
                if (crkey != null)
                {
                    // DeleteValue with one argument throws when the name is absent. A stale row
                    // therefore ends in the catch below without writing a log entry.
                    crkey.DeleteValue(RegKey);
                    Log.Write(@"[レジストリキー削除] " + crkey.ToString() + "\\" + RegKey, subkey, true);
                    MessageBox.Show(@"レジストリより削除しました。",
                        this.Text, MessageBoxButtons.OK, MessageBoxIcon.Information);

                    //レジストリ削除（念のため）
                    try
                    {
                        crkey.DeleteValue(RegKey);
                    }
                    catch
                    {
                        //何もしない
                    }

                    //インストーラログファイルが存在したら、削除
                    string LogFile = envxml.DrsDir + @"\installer" + RegKey + ".log";
                    // The log path is DrsDir + "\installer" + name + ".log". For example, the
                    // entry 20180430 maps to <DrsDir>\installer20180430.log. Declining keeps the
                    // file, but the registry value is already gone.
                    if (File.Exists(LogFile))
                    {
                        if (MessageBox.Show("インストーラログファイル[" + LogFile + "]が存在します。" + "\r\n" +
                                            "こちらも削除しますか？",
                            this.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
                        {
                            FileAttributes attributes = FileAttributes.Normal;
                            attributes = File.GetAttributes(@LogFile);
                            // File.Delete refuses read-only files, so only the ReadOnly flag is
                            // cleared and the other attributes are kept.
                            if ((attributes & FileAttributes.ReadOnly) == FileAttributes.ReadOnly)
                            {
                                File.SetAttributes(LogFile, attributes & ~FileAttributes.ReadOnly);
                            }
                            File.Delete(@LogFile);
                            Log.Write(@"[インストーラログファイル削除] " + LogFile, subkey, true);
                            MessageBox.Show(@"インストーラログファイルを削除しました。",
                                this.Text, MessageBoxButtons.OK, MessageBoxIcon.Information);
                        }
                    }

                    // The grid is reloaded whether or not the log file was removed.
                    showHistory();
                }
            }
            catch (Exception ex)
            {
                comfn.MessageBoxShow(ex.Message, ".btnDelete_Click()", true);
            }
        }

        /// <summary>
        /// 追加ボタン押下後の処理
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void btnAdd_Click(object sender, EventArgs e)
        {
            try
            {
                // Any non-empty text after trimming is written as a value name exactly as typed.
                // Whitespace-only input does nothing.
                string RegKey = txtAdd.Text.Trim();
                if (RegKey == "")
                {
                    return;
                }
                if (MessageBox.Show("インストーラバージョン[" + RegKey + "]\r\n" +
                                @"の実行履歴をレジストリに追加します。" + "\r\n" +
                                @"よろしいですか？",
                                this.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) != DialogResult.Yes)
                {
                    return;
                }

                string AppName = Assembly.GetExecutingAssembly().GetName().Name;
                string SubkeyPath = "";
                if (subkey != "")
                {
                    SubkeyPath = "\\" + subkey;
                }
                // The key is opened writable. If neither key exists, crkey is null, and the
                // SetValue call throws into the catch below.
                RegistryKey crkey = Registry.LocalMachine.OpenSubKey(@"Software\jaltebex\" + AppName + SubkeyPath, true);

                if (crkey == null)
                {
                    crkey = Registry.LocalMachine.OpenSubKey(@"Software\jaltebex\" + AppName, true);
                }

                // An existing name is overwritten with the data "true", so adding a duplicate adds
                // no second row.
                crkey.SetValue(RegKey, "true");                 // キーが無くても自動的に追加
                Log.Write(@"[レジストリキー追加] " + crkey.ToString() + "\\" + RegKey, subkey, true);

                MessageBox.Show(@"追加しました。",
                this.Text, MessageBoxButtons.OK, MessageBoxIcon.Information);
                txtAdd.Text = "";

                // The grid is reloaded so the new entry appears and btnDelete is re-enabled.
                showHistory();
            }
            catch (Exception ex)
            {
                comfn.MessageBoxShow(ex.Message, ".btnAdd_Click()", true);
            }
        }

        /// <summary>
        /// 医療機関名サブキー一覧表示
        /// </summary>
        private void showSubkey()
        {
            try
            {
                // Same reset as showHistory. DataSource has to be null before Rows.Clear can run.
                dgvSubkey.DataSource = null;
                dgvSubkey.Columns.Clear();
                dgvSubkey.Rows.Clear();
                btnDeleteSubkey.Enabled = false;

                string AppName = Assembly.GetExecutingAssembly().GetName().Name;
                // Always the root key, whatever the subkey field holds, because facility subkeys
                // live directly under it.
                RegistryKey crkey = Registry.LocalMachine.OpenSubKey(@"Software\jaltebex\" + AppName);
                if (crkey != null)
                {
                    int Cnt = 0;
                    RegEditSubkey[] regsubkey = null;
                    // Every child key becomes one row, with no filtering, unlike the value filter
                    // in showHistory.
                    foreach (string item in crkey.GetSubKeyNames())
                    {
                        Array.Resize(ref regsubkey, Cnt + 1);
                        regsubkey[Cnt] = new RegEditSubkey(item);
                        Cnt++;
                    }

                    if (regsubkey != null)
                    {
                        dgvSubkey.DataSource = regsubkey;
                        dgvSubkey.ReadOnly = true;
                        dgvSubkey.AllowUserToAddRows = false;
                        dgvSubkey.MultiSelect = false;
                        dgvSubkey.SelectionMode = DataGridViewSelectionMode.FullRowSelect;
                        dgvSubkey.RowHeadersVisible = false;
                        dgvSubkey.ColumnHeadersHeight = 30;
                        dgvSubkey.ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter;
                        dgvSubkey.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing;
                        dgvSubkey.RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing;
                        dgvSubkey.AllowUserToResizeColumns = true;
                        dgvSubkey.AllowUserToResizeRows = false;
                        dgvSubkey.DefaultCellStyle.Font = new Font("メイリオ", 12, FontStyle.Regular);
                        dgvSubkey.DefaultCellStyle.ForeColor = Color.White;
                        dgvSubkey.DefaultCellStyle.BackColor = Color.LightSlateGray;
                        dgvSubkey.DefaultCellStyle.SelectionBackColor = Color.IndianRed;
                        foreach (DataGridViewRow row in dgvSubkey.Rows) row.Height = dgvSubkey.DefaultCellStyle.Font.Height + 8;   // fits the rows to the font

                        // At least one row exists here, because regsubkey is only non-null after
                        // one iteration.
                        dgvSubkey.Rows[0].Selected = true;
                        btnDeleteSubkey.Enabled = true;
                    }
                }
            }
            catch (Exception ex)
            {
                comfn.MessageBoxShow(ex.Message, ".showSubkey()", true);
            }
        }

        /// <summary>
        /// サブキー削除ボタン押下後の処理
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void btnDeleteSubkey_Click(object sender, EventArgs e)
        {
            try
            {
                if (dgvSubkey.SelectedRows.Count == 0)
                {
                    return;
                }
                // The first bound column holds the subkey name passed to DeleteSubKeyTree.
                string RegKey = dgvSubkey[0, dgvSubkey.SelectedRows[0].Index].Value.ToString();
                if (MessageBox.Show("サブキー[" + RegKey + "]\r\n" +
                                @"をレジストリより削除します。" + "\r\n" +
                                @"よろしいですか？",
                                this.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) != DialogResult.Yes)
                {
                    return;
                }

                string AppName = Assembly.GetExecutingAssembly().GetName().Name;
                // The root key is opened writable. If it is missing, the method ends without
                // deleting or reloading.
                RegistryKey crkey = Registry.LocalMachine.OpenSubKey(@"Software\jaltebex\" + AppName, true);

                if (crkey != null)
                {
                    // Removes the subkey together with all its values, both history and
                    // configuration. A name that no longer exists throws into the catch.
                    crkey.DeleteSubKeyTree(RegKey);
                    // The log call receives the deleted subkey's name, not the form's subkey
                    // field.
                    Log.Write(@"[レジストリサブキー削除] " + crkey.ToString() + "\\" + RegKey, RegKey, true);
                    MessageBox.Show(@"レジストリより削除しました。",
                        this.Text, MessageBoxButtons.OK, MessageBoxIcon.Information);

                    // Only the subkey grid is reloaded. The subkey field and the history grid stay
                    // as they were, even if the deleted key was the one in use.
                    showSubkey();
                }
            }
            catch (Exception ex)
            {
                comfn.MessageBoxShow(ex.Message, ".btnDeleteSubkey_Click()", true);
            }
        }

        /// <summary>
        /// サブキー追加ボタン押下後の処理
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void btnAddSubkey_Click(object sender, EventArgs e)
        {
            try
            {
                string RegKey = txtAddSubkey.Text.Trim();
                if (RegKey == "")
                {
                    return;
                }
                if (MessageBox.Show("サブキー[" + RegKey + "]\r\n" +
                                @"をレジストリに追加します。" + "\r\n" +
                                @"よろしいですか？",
                                this.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) != DialogResult.Yes)
                {
                    return;
                }

                string AppName = Assembly.GetExecutingAssembly().GetName().Name;
                // CreateSubKey opens the root key writable and creates it if missing, so this
                // works on a machine with no existing key.
                RegistryKey crkey = Registry.LocalMachine.CreateSubKey(@"Software\jaltebex\" + AppName);
                // An existing subkey of that name is simply opened, so adding it again is not an
                // error.
                crkey.CreateSubKey(RegKey);                     // キーが無くても自動的に追加
                Log.Write(@"[レジストリサブキー追加] " + crkey.ToString() + "\\" + RegKey, RegKey, true);

                // The environment data is read with an empty subkey name, the same value that
                // selects the root key elsewhere on this form. Its four settings are copied into
                // the new subkey, overwriting any existing values of those names. If the result is
                // null, the subkey is left without them.
                EnvXml envxml = Env.ReadEnvXml("");
                if (envxml != null)
                {
                    RegistryKey reg = Registry.LocalMachine.CreateSubKey(@"Software\jaltebex\" + AppName + "\\" + RegKey);
                    reg.SetValue("DrsDir", envxml.DrsDir);
                    reg.SetValue("LogDir", envxml.LogDir);
                    reg.SetValue("FileDir", envxml.FileDir);
                    // RegistryKey.SetValue rejects a null value, so a missing LastCompleteOption
                    // is stored as an empty string.
                    if (envxml.LastCompleteOption == null)
                    {
                        envxml.LastCompleteOption = "";
                    }
                    reg.SetValue("LastCompleteOption", envxml.LastCompleteOption);
                }

                MessageBox.Show(@"追加しました。",
                this.Text, MessageBoxButtons.OK, MessageBoxIcon.Information);
                txtAdd.Text = "";
                showSubkey();
                txtAddSubkey.Text = "";
                // Unchecking raises CheckedChanged, which disables the add-subkey panel and leaves
                // no mode selected.
                optAddSubkey.Checked = false;
            }
            catch (Exception ex)
            {
                comfn.MessageBoxShow(ex.Message, ".btnAddSubkey_Click()", true);
            }
        }
    }
}
