/*
 * Builds the client update screen's list of computers by pinging an address range in this
 * computer's own network, then shows that list five entries at a time in reusable panels scrolled
 * by vsb. The list lives in _BrainsPcLists, and _vsbValue records which list position the panels
 * currently show. Panel edits reach the list only through SetPcData, so it must run with the old
 * position before DispPcData draws a new one, as vsb_ValueChanged and the test button do.
 * countPcData recounts the selected and updated entries over the whole list. Besides the list, the
 * file checks a DRS folder for the update log and repoints or adds the nb8sc shortcuts in the
 * start menu and on each user's desktop.
 */
using System;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Net;
using System.Net.NetworkInformation;
using System.Windows.Forms;
using IWshRuntimeLibrary;
using Utility;

namespace Brains8sc移行ツール
{
    /// <summary>
    /// クライアント更新画面の一括モード（ネットワーク上のPC一覧）、ショートカット、更新済み判定。
    /// The PC list is shown five PCs at a time in the panels pnlPC01 to pnlPC05; the scroll bar
    /// value is the list position (1-based) of the first panel.
    /// </summary>
    public partial class MainForm : Form
    {
        #region 一括モード

        //更新モード（この端末のみ／一括）
        private void optModeNetwork_CheckedChanged(object sender, EventArgs e)
        {
            // Both radio buttons share this handler. The address range and the PC list are used
            // in network mode only.
            bool network = optModeNetwork.Checked;
            pnlNetworkMode.Enabled = network;
            pnlPCList.Enabled = network;
            // The abort button is enabled only while a search runs; btnGetPCList_Click turns it on
            // and its finally block turns it off again.
            btnAbortGetPCList.Enabled = false;

            if (network)
            {
                // The range is searched in this computer's own network: its address without the
                // last number, e.g. "192.168.1." for 192.168.1.20.
                string prefix = "";
                try
                {
                    string hostIP = (string)ip.GetNetworkConfig()["IPAddress"];
                    if (!string.IsNullOrEmpty(hostIP))
                    {
                        // An address with no dot gives LastIndexOf -1, so Substring(0, 0) leaves
                        // the prefix empty, and btnGetPCList_Click then refuses the range.
                        prefix = hostIP.Substring(0, hostIP.LastIndexOf('.') + 1);
                    }
                }
                catch (Exception ex)
                {
                    // The error goes to the search status label and the prefix stays empty, so a
                    // later search is rejected until a prefix can be read.
                    lblGetPCList.Text = ex.Message;
                }
                // lblStartIP is not just a caption: btnGetPCList_Click reads the prefix back from
                // it to build every address, while lblEndIP only shows it.
                lblStartIP.Text = prefix;
                lblEndIP.Text = "～ " + prefix;
                txtStartIP.Focus();
            }
        }

        //ネットワークコンピュータ一覧を取得
        private void btnGetPCList_Click(object sender, EventArgs e)
        {
            string prefix = lblStartIP.Text.Trim();
            int startIP = (int)comfn.ToNumber(txtStartIP.Text.Trim());
            int endIP = (int)comfn.ToNumber(txtEndIP.Text.Trim());
            // The accepted range is 1 to 254 with start not above end; for example 10 to 20 scans
            // eleven addresses, and a start above 254 always fails the start > end test.
            if (prefix == "" || startIP < 1 || endIP > 254 || startIP > endIP)
            {
                MessageBox.Show("IPアドレスの範囲を確認して下さい。", this.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                txtStartIP.Focus();
                return;
            }

            try
            {
                Cursor.Current = Cursors.WaitCursor;
                // The flag is cleared first, so an abort clicked during an earlier search cannot
                // stop this one at once.
                _isAbortGetPCList = false;
                btnAbortGetPCList.Enabled = true;
                pnlNetworkMode.Enabled = false;
                // These controls stay disabled during the scan, and the finally block restores
                // them even when an exception ends it.
                btnExecClientUpdate.Enabled = false;

                // The sign-in entered in the first panel is the default for every PC found.
                string user = txtUser01.Text.Trim();
                string password = txtPassword01.Text.Trim();

                // The list is emptied before the scroll bar goes back to the top, so that nothing
                // of the panels is kept into the new list.
                _BrainsPcLists = null;
                // Setting the value can raise vsb_ValueChanged; with the list already null,
                // SetPcData returns at once and DispPcData just clears all five panels.
                vsb.Value = 1;
                // Set directly as well, because no ValueChanged event comes when the scroll bar
                // already stood at 1.
                _vsbValue = 1;
                for (int i = 1; i <= 5; i++)
                {
                    clearPnlPCList(i);
                }
                lblPCListCount.Text = "0";
                lblPCListSelectCount.Text = "0";
                lblPCListUpdatedCount.Text = "0";

                // count is both the number of PCs found so far and the next free index in
                // _BrainsPcLists.
                int count = 0;
                for (int n = startIP; n <= endIP; n++)
                {
                    // The abort button is read between two addresses.
                    Application.DoEvents();
                    if (_isAbortGetPCList)
                    {
                        break;
                    }

                    string address = prefix + n.ToString();
                    lblGetPCList.Text = address + " を検索中... (" + count.ToString() + "台)";
                    // The second DoEvents lets the status label repaint before the ping blocks the
                    // UI thread.
                    Application.DoEvents();

                    try
                    {
                        using (Ping ping = new Ping())
                        {
                            // With a 500 ms timeout, a PC that does not answer, or a ping that
                            // throws, is skipped and never enters the list.
                            if (ping.Send(address, 500).Status != IPStatus.Success)
                            {
                                continue;
                            }
                        }
                    }
                    catch
                    {
                        continue;
                    }

                    // The computer name, without its domain; an address with no name stays as
                    // it is.
                    string pc = address;
                    try
                    {
                        string host = Dns.GetHostEntry(address).HostName;
                        IPAddress parsed;
                        // A reverse lookup that yields a numeric address keeps it; otherwise only
                        // the first label is kept and uppercased, e.g. "pc01.example.local"
                        // becomes "PC01". If the lookup throws, pc stays the IP address.
                        pc = IPAddress.TryParse(host, out parsed) ? host : host.Split('.')[0].ToUpper();
                    }
                    catch
                    {
                    }

                    PcList m = new PcList();
                    m.PC = pc;
                    m.IP = address;
                    // The names are compared case-insensitively; only the entry matching this
                    // computer's name gets NetworkMode false.
                    m.NetworkMode = pc.ToLower() != comfn.getPcName().ToLower();
                    // This computer is updated in its own DRS folder; another one through its
                    // shared DRS folder.
                    m.DrsDir = m.NetworkMode ? @"\\" + pc + @"\drs" : txtDrsDir.Text.Trim();
                    m.ProductName = comfn.getRegistryProductName(pc);
                    // Updated holds exactly "更新済" only when the folder exists and holds the client
                    // log; countPcData counts entries by that exact text.
                    m.Updated = Directory.Exists(m.DrsDir) && checkClientUpdated(m.DrsDir) ? "更新済" : "";
                    // Only PCs with a DRS folder that are not updated yet are selected.
                    m.check = Directory.Exists(m.DrsDir) && m.Updated == "";
                    m.User = user;
                    m.Password = password;

                    // The array grows by one element per PC found, so its length always equals
                    // count; when nothing is found it stays null and DispPcData clears every
                    // panel.
                    Array.Resize(ref _BrainsPcLists, count + 1);
                    _BrainsPcLists[count] = m;
                    count++;
                }

                // An aborted search still keeps and shows the PCs found before the abort.
                lblGetPCList.Text = (_isAbortGetPCList ? "中止しました。" : "終了しました。") + count.ToString() + "台見つかりました。";
                lblPCListCount.Text = count.ToString();
                countPcData();

                // One scroll step moves the list by one PC; the last position shows the last five.
                vsb.Maximum = Math.Max(1, count - 4);
                // With 12 PCs Maximum is 8, and position 8 shows entries 8 to 12; with five or
                // fewer PCs it is 1. Drawing from position 1 also stores 1 in _vsbValue.
                DispPcData(1);
            }
            catch (Exception ex)
            {
                // Entries already added stay in _BrainsPcLists, but the panels and the counts are
                // not redrawn after such an error.
                MessageBox.Show(ex.Message, this.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
            finally
            {
                Cursor.Current = Cursors.Default;
                btnAbortGetPCList.Enabled = false;
                pnlNetworkMode.Enabled = true;
                btnExecClientUpdate.Enabled = true;
            }
        }

        //一覧取得の中止
        private void btnAbortGetPCList_Click(object sender, EventArgs e)
        {
            // Only the flag is set here; the scan loop reads it after DoEvents, so the stop takes
            // effect once the current address's ping and lookup have finished.
            _isAbortGetPCList = true;
        }

        //リモート更新テスト
        private void btnNetworkModeTest_Click(object sender, EventArgs e)
        {
            // Runs the test batch of the Tool folder on each selected PC the way the update runs
            // its registration batch (ExecBatFile2: Tool copied to win3, bellaTec.exe started
            // through WMIC, its check file awaited), and changes nothing else.
            if (_BrainsPcLists == null)
            {
                return;
            }
            // The visible five panels are written back first, so boxes ticked or paths edited
            // there since the last scroll take part in the test.
            SetPcData(_vsbValue);

            string pcs = "";
            foreach (PcList m in _BrainsPcLists)
            {
                // The selected PCs are listed for the confirmation; when none is selected the
                // method returns without a message.
                if (m.check) pcs += m.PC + "[" + m.IP + "]\r\n";
            }
            if (pcs == "")
            {
                return;
            }
            if (MessageBox.Show("選択されたPCのリモート更新テストを実行します。\r\n" + pcs + "\r\nよろしいですか？", this.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) != DialogResult.Yes)
            {
                return;
            }

            string result = "";
            try
            {
                Cursor.Current = Cursors.WaitCursor;
                // The tab control is disabled so the page cannot be changed while PCs are
                // processed; the finally block enables it again even on an error.
                TabControl1.Enabled = false;
                foreach (PcList m in _BrainsPcLists)
                {
                    if (!m.check) continue;

                    // These shared fields are set again for each PC, and each PC gets its own Log,
                    // named from _AppName and the PC name.
                    _DrsDir = m.DrsDir;
                    _BackupDir = txtBackupDir.Text.Trim();
                    _Logger = new Log(txtLogDir.Text.Trim(), _AppName + "_" + m.PC);
                    _Logger.Info(new string('-', 100));
                    _Logger.Info("リモート更新テスト");
                    _Logger.Info(">> " + m.PC + "[" + m.IP + "] " + m.DrsDir);
                    try
                    {
                        // The batch path is built from the PC's own DRS folder. A failure on one
                        // PC is logged and reported as NG, and the loop goes on with the next PC.
                        ExecBatFile2(m, _DrsDir + @"\win3\remotetest.bat");
                        result += "OK  " + m.PC + "\r\n";
                    }
                    catch (Exception ex)
                    {
                        _Logger.Error(ex);
                        result += "NG  " + m.PC + " " + ex.Message + "\r\n";
                    }
                }
            }
            finally
            {
                Cursor.Current = Cursors.Default;
                lblMsg.Text = "";
                TabControl1.Enabled = true;
            }
            MessageBox.Show("リモート更新テストは終了しました。\r\n" + result, this.Text, MessageBoxButtons.OK, MessageBoxIcon.Information);
        }

        //PCのDRSフォルダを開く
        private void btnDrsDir01_Click(object sender, EventArgs e)
        {
            // PcPanelNo returns the last two characters of the sender's name, so the button of
            // panel 03 finds txtDrsDir03; Find with true also searches nested panels.
            TextBox txt = (TextBox)pnlPCList.Controls.Find("txtDrsDir" + PcPanelNo(sender), true)[0];
            // A path that does not exist as a folder opens nothing.
            if (txt.Text != null && Directory.Exists(txt.Text.Trim()))
            {
                // Mono 6 no longer hands a folder on to xdg-open itself, so it is named there.
                Process.Start(Environment.OSVersion.Platform == PlatformID.Unix ? new ProcessStartInfo("xdg-open", "\"" + txt.Text.Trim() + "\"") : new ProcessStartInfo(txt.Text.Trim()));
            }
        }

        //PCを開く
        private void pbPC01_DoubleClick(object sender, EventArgs e)
        {
            Label lbl = (Label)pnlPCList.Controls.Find("lblPC" + PcPanelNo(sender), true)[0];
            if (lbl.Text.Trim() != "")
            {
                // A UNC path to the computer name shown in the panel, e.g. "\\PC01".
                string computer = @"\\" + lbl.Text.Trim();
                Process.Start(Environment.OSVersion.Platform == PlatformID.Unix ? new ProcessStartInfo("xdg-open", "\"" + computer + "\"") : new ProcessStartInfo(computer));
            }
        }

        //PCの選択
        private void chkPC01_CheckedChanged(object sender, EventArgs e)
        {
            CheckBox chk = (CheckBox)sender;
            // The panel number 1 to 5 comes from the last two characters of the check box name.
            int no = int.Parse(PcPanelNo(sender));
            ((Panel)pnlPCList.Controls.Find("pnlPC" + no.ToString("00"), true)[0]).BackColor = chk.Checked ? Color.IndianRed : Color.LightGray;

            // The list entry shown in this panel follows the box at once, so the counts stay right.
            int idx = _vsbValue - 1 + (no - 1);
            // The list index is the panel's offset from the first shown position; with _vsbValue
            // 3, panel 2 maps to index 3, the fourth entry. Panels past the end of the list are
            // ignored.
            if (_BrainsPcLists != null && idx < _BrainsPcLists.Length)
            {
                _BrainsPcLists[idx].check = chk.Checked;
                countPcData();
            }
        }

        //シャットダウン
        private void chkShutDown_CheckedChanged(object sender, EventArgs e)
        {
            chkShutDown.ForeColor = chkShutDown.Checked ? Color.IndianRed : SystemColors.WindowText;
            pnlShutdown.Enabled = chkShutDown.Checked;
        }

        //PC一覧のスクロール
        private void vsb_ValueChanged(object sender, EventArgs e)
        {
            // _vsbValue still holds the old position here, so SetPcData saves the panels into the
            // entries they were showing before DispPcData redraws at vsb.Value and stores the new
            // position.
            SetPcData(_vsbValue);
            DispPcData(vsb.Value);
        }

        //戻るボタン
        private void btnPrev04_Click(object sender, EventArgs e)
        {
            TabControl1.SelectedTab = tabPageStart;
        }

        /// <summary>
        /// 画面の入力（選択、DRSフォルダ、ユーザ、パスワード）をPC一覧に戻す
        /// </summary>
        /// <param name="top">先頭パネルに表示している一覧の位置(1～)</param>
        private void SetPcData(int top)
        {
            if (_BrainsPcLists == null) return;
            for (int i = 1; i <= 5; i++)
            {
                // Same mapping as in chkPC01_CheckedChanged: with top 3, panel 1 reads into index
                // 2.
                int idx = top - 1 + (i - 1);
                // Stops at the end of the list, so empty trailing panels are never written back.
                if (idx < 0 || idx >= _BrainsPcLists.Length) break;
                string no = i.ToString("00");
                PcList m = _BrainsPcLists[idx];
                m.check = ((CheckBox)pnlPCList.Controls.Find("chkPC" + no, true)[0]).Checked;
                m.DrsDir = pnlPCList.Controls.Find("txtDrsDir" + no, true)[0].Text.Trim();
                m.User = pnlPCList.Controls.Find("txtUser" + no, true)[0].Text.Trim();
                m.Password = pnlPCList.Controls.Find("txtPassword" + no, true)[0].Text.Trim();
            }
        }

        /// <summary>
        /// PC一覧を表示する
        /// </summary>
        /// <param name="top">先頭パネルに表示する一覧の位置(1～)、0は現在の位置</param>
        private void DispPcData(int top)
        {
            if (top == 0) top = _vsbValue;
            // _vsbValue is updated before any check box is set, because setting Checked raises
            // chkPC01_CheckedChanged, which must map each panel to the entry now shown in it.
            _vsbValue = top;
            for (int i = 1; i <= 5; i++)
            {
                int idx = top - 1 + (i - 1);
                if (_BrainsPcLists == null || idx < 0 || idx >= _BrainsPcLists.Length)
                {
                    clearPnlPCList(i);
                    continue;
                }
                string no = i.ToString("00");
                PcList m = _BrainsPcLists[idx];
                pnlPCList.Controls.Find("lblPC" + no, true)[0].Text = m.PC;
                pnlPCList.Controls.Find("lblIP" + no, true)[0].Text = m.IP;
                pnlPCList.Controls.Find("lblProductName" + no, true)[0].Text = m.ProductName;
                pnlPCList.Controls.Find("txtDrsDir" + no, true)[0].Text = m.DrsDir;
                pnlPCList.Controls.Find("txtUser" + no, true)[0].Text = m.User;
                pnlPCList.Controls.Find("txtPassword" + no, true)[0].Text = m.Password;
                pnlPCList.Controls.Find("lblUpdated" + no, true)[0].Text = m.Updated;
                // The PC picture for a PC whose DRS folder is there, the crossed one otherwise.
                bool drs = Directory.Exists(m.DrsDir);
                pnlPCList.Controls.Find("pbPC" + no, true)[0].Visible = drs;
                pnlPCList.Controls.Find("pbPCfalse" + no, true)[0].Visible = !drs;
                ((CheckBox)pnlPCList.Controls.Find("chkPC" + no, true)[0]).Checked = m.check;
                // Panels that clearPnlPCList hid are shown again once they have an entry.
                pnlPCList.Controls.Find("pnlPC" + no, true)[0].Visible = true;
            }
        }

        /// <summary>
        /// PC一覧のパネルを空にする
        /// </summary>
        /// <param name="no">パネル番号(1～5)</param>
        private void clearPnlPCList(int no)
        {
            // The user and password boxes are left as they are; the whole panel is hidden instead.
            string n = no.ToString("00");
            pnlPCList.Controls.Find("lblPC" + n, true)[0].Text = "";
            pnlPCList.Controls.Find("lblIP" + n, true)[0].Text = "";
            pnlPCList.Controls.Find("lblProductName" + n, true)[0].Text = "";
            pnlPCList.Controls.Find("txtDrsDir" + n, true)[0].Text = "";
            pnlPCList.Controls.Find("lblUpdated" + n, true)[0].Text = "";
            ((CheckBox)pnlPCList.Controls.Find("chkPC" + n, true)[0]).Checked = false;
            pnlPCList.Controls.Find("pnlPC" + n, true)[0].Visible = false;
        }

        /// <summary>選択台数、更新済台数の表示</summary>
        private void countPcData()
        {
            int selected = 0;
            int updated = 0;
            if (_BrainsPcLists != null)
            {
                foreach (PcList m in _BrainsPcLists)
                {
                    if (m.check) selected++;
                    // Only the exact text set by btnGetPCList_Click counts as updated.
                    if (m.Updated == "更新済") updated++;
                }
            }
            lblPCListSelectCount.Text = selected.ToString();
            lblPCListUpdatedCount.Text = updated.ToString();
        }

        /// <summary>The panel number ("01" to "05") at the end of a panel control's name.</summary>
        private static string PcPanelNo(object sender)
        {
            string name = ((Control)sender).Name;
            // For example "btnDrsDir03" gives "03".
            return name.Substring(name.Length - 2);
        }

        #endregion

        /// <summary>
        /// クライアント更新済みか
        ///   更新が最後まで済んだPCのDRSフォルダには、そのログ（_clientlogfileName）が置かれる。
        /// </summary>
        private bool checkClientUpdated(string drsDir)
        {
            // The log name is appended to drsDir as it is, with no separator added between them.
            return File.Exists(drsDir + _clientlogfileName);
        }

        /// <summary>
        /// ディレクトリを丸ごとコピーする（退避なし）
        /// </summary>
        private void CopyDirectory(string sourceDirName, string destDirName, Log log)
        {
            CopyDirectory(sourceDirName, destDirName, log, "");
        }

        /// <summary>
        /// ショートカット
        ///   スタートメニューと各ユーザのデスクトップで、nb8sblのショートカットをnb8scに向け、
        ///   nb7sbのショートカットを削除し、nb8scのショートカットがなければwin3からコピーする。
        /// </summary>
        /// <param name="pc">コンピュータ名</param>
        private bool execShortcuts(string pc)
        {
            // The method either returns true or throws, since the catch block rethrows every
            // exception.
            bool ret = false;
            try
            {
                _Logger.Info(new string('-', 100));
                // The step number is only read here, not advanced.
                _Logger.Info(_StepCounter.ToString() + ". [この端末] ショートカット " + pc);

                string lnkName = "ﾏﾙﾁﾒﾃﾞｨｱ患者登録 ｶﾙﾃ記入(nb8sc).lnk";
                string lnkSource = _DrsDir + @"\win3\" + lnkName;
                string userName = Environment.UserName.ToLower();
                string desktopDir = Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory).ToLower();

                // When no user list is returned, no folder is touched and the method still returns
                // true.
                string[] users = comfn.getUserLists() ?? new string[0];
                foreach (string user in users)
                {
                    // Pass 1: the start menu, once (for this user); pass 2: the user's desktop.
                    for (int i = 1; i <= 2; i++)
                    {
                        string dir = "";
                        // The start menu pass runs only for the user matching the current user, so
                        // that shared folder is handled once.
                        if (i == 1 && user.ToLower() == userName)
                        {
                            dir = Path.GetFullPath(@"C:\ProgramData\Microsoft\Windows\Start Menu\Programs\BRAINS202204");
                        }
                        else if (i == 2)
                        {
                            dir = desktopDir.Replace(userName, user.ToLower());
                        }
                        // Missing folders, including a desktop path the Replace did not change
                        // into an existing folder, are skipped.
                        if (dir.Trim() == "" || !Directory.Exists(dir)) continue;
                        _Logger.Info(dir, "ショートカット");

                        bool has8sc = false;
                        foreach (string f in Directory.GetFiles(dir, "*.lnk", SearchOption.TopDirectoryOnly))
                        {
                            // The shortcut is opened through the Windows Script Host shell to read
                            // and change its target.
                            WshShortcut shortcut = (WshShortcut)new WshShellClass().CreateShortcut(f);
                            string target = shortcut.TargetPath.Trim().ToLower();
                            if (target.Contains("nb8sbl.exe"))
                            {
                                // The target was lowercased above, so the saved path is lowercase
                                // too; "...\nb8sbl.exe" becomes "...\nb8sc.exe", and the folder
                                // then counts as already holding an nb8sc shortcut.
                                shortcut.TargetPath = target.Replace("nb8sbl", "nb8sc");
                                shortcut.Save();
                                _Logger.Info(f + "(nb8sbl.exe→nb8sc.exe)", "リンク先変更");
                                has8sc = true;
                            }
                            else if (target.Contains("nb7sb.exe"))
                            {
                                _Logger.Info(f, "削除");
                                // Shortcuts to nb7sb.exe are removed outright.
                                File.Delete(f);
                            }
                            else if (target.Contains("nb8sc.exe"))
                            {
                                has8sc = true;
                            }
                        }

                        // The nb8sc shortcut is added only where none points to nb8sc.exe yet.
                        if (!has8sc && File.Exists(lnkSource))
                        {
                            // The copy overwrites a file of the same name, whose target did not
                            // point to nb8sc.exe.
                            _Logger.Info(lnkSource + " → " + dir + @"\" + lnkName, "copy");
                            File.Copy(lnkSource, dir + @"\" + lnkName, true);
                        }
                    }
                }
                ret = true;
            }
            catch (Exception)
            {
                throw;
            }
            finally
            {
                // The message label is cleared and repainted whether the method returns or throws.
                lblMsg.Text = "";
                Application.DoEvents();
            }
            return ret;
        }
    }
}
