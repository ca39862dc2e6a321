/*
 * Runs the first-stage server migration of the MDEAL data for 7sb in two variants, an M16 path and
 * an Oracle path, each started from a button on a tabbed, wizard-style form. Each click handler
 * first checks that the prepared source files exist, asks for confirmation, starts a new log and
 * backs up file.tbl, position.ini and drs.ini from the DRS win3 folder. It then runs a fixed chain
 * of steps and stops at the first step that returns false. The handler sets the fields _DrsDir,
 * _BackupDir, _ServerDrsDir, _SourceDir, _ConnectionString, _Logger and _StepCounter before the
 * steps run, and the steps read them; _StepCounter numbers each step's log lines. On success the
 * log is copied into the DRS folder and opened, and the form closes; an exception is logged and
 * shown instead, and the finally block restores the UI.
 */
namespace Brains8sc移行ツール
{
    using System;
    using System.Data.OleDb;
    using System.IO;
    using System.Management;
    using System.Text;
    using System.Windows.Forms;
    using Utility;

    public partial class MainForm : Form
    {
        // Methods
        private void btnExec7sbM161st_Click(object sender, EventArgs e)
        {
            // M16 variant of the run. All work happens on the UI thread, so Application.DoEvents
            // is called after each label change to let the status text repaint before the next
            // blocking file or process call.
            try
            {
                this._SourceDir = _AppPath + @"\SchemaUpdate\7sb\mdeal\";
                // Every name in _SourceMdeals must exist under the prepared mdeal folder before
                // anything is touched. The first missing one is reported and the click ends before
                // the log is created, so no file or setting has changed at that point.
                for (int k = 0; k < this._SourceMdeals.Length; k++)
                {
                    string sourceName = this._SourceDir + @"\" + this._SourceMdeals[k];
                    if (!File.Exists(sourceName))
                    {
                        MessageBox.Show(sourceName + "が存在しません。", base.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                        return;
                    }
                }
                // Declining returns before the cursor, label or tab control change; the finally
                // block still runs but only resets them to the values they already had.
                if (MessageBox.Show("[7SB M16] サーバ\r\n実行します。\r\nよろしいですか？", base.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) != DialogResult.Yes)
                {
                    return;
                }
                Cursor.Current = Cursors.WaitCursor;
                this.lblMsg.Text = "";
                Application.DoEvents();
                // Disabling the tab control stops a second run or a tab switch while the steps
                // execute. Every exit path re-enables it in the finally block, including the early
                // returns after failed steps.
                this.TabControl1.Enabled = false;
                this._DrsDir = this.txtDrsDir.Text.Trim();
                // Backups go under a folder named after this PC, so runs on several machines can
                // share one backup root without overwriting each other.
                this._BackupDir = this.txtBackupDir.Text.Trim() + @"\" + comfn.getPcName();
                // This PC is the server: its DRS folder without the drive, as file.tbl names it
                // (\drs for C:\drs); where a path has no drive (Mono), the folder itself.
                this._ServerDrsDir = this._DrsDir.Substring(Path.GetPathRoot(this._DrsDir).Length - 1);
                this._Logger = new Log(this.txtLogDir.Text.Trim(), Application.ProductName + "_スキーマアップデート");
                this._Logger.Info(new string('-', 100), "", "", "");
                this._Logger.Info("", "", "", "");
                this._Logger.Info("スキーマアップデート実行", "", "", "");
                this._Logger.Info("", "", "", "");
                this._Logger.Info("コンピュータ名: " + comfn.getPcName(), "", "", "");
                this._Logger.Info("DRSフォルダ: " + this._DrsDir, "", "", "");
                this._Logger.Info("ログフォルダ: " + this.txtLogDir.Text.Trim(), "", "", "");
                this._Logger.Info("退避先フォルダ: " + this._BackupDir, "", "", "");
                // The chosen NB and DB options are written to the log header so that a log read
                // later shows which combination was run.
                if (this.opt7sb.Checked)
                {
                    this._Logger.Info("[NB]=" + this.opt7sb.Text, "", "", "");
                }
                if (this.opt8sbl.Checked)
                {
                    this._Logger.Info("[NB]=" + this.opt8sbl.Text, "", "", "");
                }
                if (this.optM16.Checked)
                {
                    this._Logger.Info("[DB]=" + this.optM16.Text, "", "", "");
                }
                if (this.optOracle.Checked)
                {
                    this._Logger.Info("[DB]=" + this.optOracle.Text, "", "", "");
                }
                this._Logger.Info(new string('-', 100), "", "", "");
                this._Logger.Info("START!!", "", "", "");
                string[] win3Files = new string[] { "file.tbl", "position.ini", "drs.ini" };
                for (int i = 0; i < win3Files.Length; i++)
                {
                    string fileName = this._DrsDir + @"\win3\" + win3Files[i];
                    // Removing the colon turns the drive letter into a folder. For example, with
                    // _DrsDir C:\drs and _BackupDir D:\bk\PC1, file.tbl is saved as
                    // D:\bk\PC1\C\drs\win3\file.tbl. An existing backup is overwritten, and a
                    // missing win3 file makes File.Copy throw into the catch before any step has
                    // run.
                    string backupName = this._BackupDir + @"\" + fileName.Replace(":", "");
                    if (!Directory.Exists(Path.GetDirectoryName(backupName)))
                    {
                        Directory.CreateDirectory(Path.GetDirectoryName(backupName));
                    }
                    this.lblMsg.Text = "[退避]" + fileName + " → " + backupName;
                    Application.DoEvents();
                    this._Logger.Info("[退避]" + fileName + " → " + backupName, "", "", "");
                    File.Copy(fileName, backupName, true);
                }
                this._StepCounter = 0;
                string updDir = "";
                // If both options are checked, the 8sbl test runs later and wins. If neither is
                // checked, updDir stays empty and is passed to execUpdateFileCopy as it is.
                if (this.opt7sb.Checked)
                {
                    updDir = "7sb";
                }
                if (this.opt8sbl.Checked)
                {
                    updDir = "8sbl";
                }
                // The counter is raised before each step so that the step logs its own number, for
                // example "1. [サーバ] MDEAL差し替え". The first two steps return nothing, so they can
                // stop the chain only by throwing.
                this._StepCounter++;
                this.transMdeal7sbM16();
                this._StepCounter++;
                this.Mdeal_Ext();
                this._StepCounter++;
                // The M16 path always calls the schema update with false. Each call returning
                // false ends the click: the finally block restores the UI, but no completion
                // message appears and the form stays open.
                if (!this.execSCSchemaUpdate(false))
                {
                    return;
                }
                this._StepCounter++;
                if (!this.copyDummyKim())
                {
                    return;
                }
                this._StepCounter++;
                if (!this.addFiletblKim())
                {
                    return;
                }
                this._StepCounter++;
                if (!this.addFiletblTemplate())
                {
                    return;
                }
                this._StepCounter++;
                if (!this.addPositionIni())
                {
                    return;
                }
                this._StepCounter++;
                if (!this.addDrsIni())
                {
                    return;
                }
                this._StepCounter++;
                if (!this.execUpdateFileCopy(updDir, null))
                {
                    return;
                }
                this._StepCounter++;
                // Shortcuts are created for this machine's name, the same name used in the backup
                // folder.
                if (!this.execShortcuts(comfn.getPcName()))
                {
                    return;
                }
                this.lblMsg.Text = "";
                Application.DoEvents();
                this._Logger.Info("END!!", "", "", "");
                StringBuilder msg = new StringBuilder();
                msg.Length = 0;
                msg.Append("[M16 スキーマアップデート]は完了しました。").Append("\r\n");
                msg.Append("ログを確認してください。").Append("\r\n");
                msg.Append("終了します。").Append("\r\n");
                MessageBox.Show(msg.ToString(), base.Text, MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                // The target path is _DrsDir followed directly by _clientlogfileName, with no
                // separator added, so that name is used exactly as stored.
                this._Logger.Copy(this._DrsDir + this._clientlogfileName);
                this._Logger.Open();
                // Closing and disposing the form still lets the finally block run afterwards on
                // the disposed controls.
                base.Close();
                base.Dispose();
            }
            catch (Exception exception)
            {
                // Any exception from a step lands here, after the earlier steps have already
                // changed files. Nothing is rolled back; the backups made so far are what remains
                // for recovery.
                this._Logger.Error(exception);
                MessageBox.Show(exception.Message, base.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
            }
            finally
            {
                Cursor.Current = Cursors.Default;
                this.lblMsg.Text = "";
                Application.DoEvents();
                this.TabControl1.Enabled = true;
            }
        }

        /// <summary>
        /// Replaces the server's MDEAL files for M16 unless a comparison of record counts shows the
        /// replacement has already been done. Failures are rethrown to the click handler, whose
        /// catch logs them.
        /// </summary>
        private void transMdeal7sbM16()
        {
            try
            {
                this._Logger.Info(new string('-', 100), "", "", "");
                this._Logger.Info(this._StepCounter + ". [サーバ] MDEAL差し替え", "", "", "");
                // _BackupDir is extended in place, so every later step in the same run that reads
                // it gets the MDEAL差し替え前 subfolder.
                this._BackupDir = this._BackupDir + @"\MDEAL差し替え前";
                if (!Directory.Exists(this._BackupDir))
                {
                    Directory.CreateDirectory(this._BackupDir);
                }
                int org_cnt = 0;
                int dest_cnt = 0;
                string strFile = _AppPath + @"\SchemaUpdate\7sb\mdeal\mdeal.csv";
                // The Peek loop counts lines, including a last line that has no newline. A missing
                // or empty mdeal.csv leaves org_cnt at 0, and that 0 forces the replacement branch
                // below.
                if (File.Exists(strFile))
                {
                    using (StreamReader sr = new StreamReader(strFile))
                    {
                        while (sr.Peek() > -1)
                        {
                            sr.ReadLine();
                            org_cnt++;
                        }
                        sr.Close();
                    }
                    this._Logger.Info("差し替え元MDEALレコード件数 = " + org_cnt, "", "", "");
                }
                // The splist script is copied from the prepared folder into win3 whenever it is
                // present there. If it is absent, a copy left in win3 earlier is still used by the
                // block below.
                string fn = "$M16Util_splist_mdeal.txt";
                string source = _AppPath + @"\SchemaUpdate\7sb\mdeal\win3\" + fn;
                string dest = this._DrsDir + @"\win3\" + fn;
                if (File.Exists(source))
                {
                    this.lblMsg.Text = "[copy] " + source + " → " + dest;
                    Application.DoEvents();
                    this._Logger.Info(source + " → " + dest, "copy", "", "");
                    File.Copy(source, dest, true);
                }
                if (File.Exists(dest))
                {
                    // ExecDBMAN is started before the script runs, and the DBMAN32 process is
                    // killed at the end of this block, once the record count has been taken.
                    this.ExecDBMAN();
                    string strTxt = "";
                    using (StreamReader sr = new StreamReader(dest, Encoding.GetEncoding("shift_jis")))
                    {
                        strTxt = sr.ReadToEnd();
                        sr.Close();
                    }
                    // Every "?" in the script is replaced with the win3 path, read and written as
                    // Shift_JIS. For example, with _DrsDir C:\drs, each "?" becomes C:\drs\win3.
                    // The replaced text is then saved back over the copied script.
                    strTxt = strTxt.Replace("?", this._DrsDir + @"\win3");
                    this._Logger.Info("? → " + this._DrsDir + @"\win3", "置換", "", "");
                    using (StreamWriter sw = new StreamWriter(dest, false, Encoding.GetEncoding("shift_jis")))
                    {
                        sw.Write(strTxt);
                        sw.Close();
                    }
                    // Any earlier $mdeal.csv is deleted so that the count below comes only from
                    // this run. A delete failure is swallowed, and in that case the old file would
                    // be counted instead.
                    string strFile2 = this._DrsDir + @"\win3\$mdeal.csv";
                    if (File.Exists(strFile2))
                    {
                        try
                        {
                            this._Logger.Info(strFile2, "delete", "", "");
                            File.Delete(strFile2);
                        }
                        catch
                        {
                        }
                    }
                    this.lblMsg.Text = "[splist] " + dest;
                    Application.DoEvents();
                    this.ExecM16Uti32(dest, 0);
                    this.lblMsg.Text = "";
                    Application.DoEvents();
                    // dest_cnt counts the lines of the file the script produced, using the same
                    // Peek loop as org_cnt.
                    if (File.Exists(strFile2))
                    {
                        using (StreamReader sr = new StreamReader(strFile2))
                        {
                            while (sr.Peek() > -1)
                            {
                                strTxt = sr.ReadLine();
                                dest_cnt++;
                            }
                            sr.Close();
                        }
                        this._Logger.Info("差し替え先MDEALレコード件数 = " + dest_cnt, "", "", "");
                    }
                    comfn.killProcess("DBMAN32");
                }
                // Both counts must be non-zero and equal for the replacement to be skipped. For
                // example, 1200 and 1200 skips it; 1200 and 0, or 1200 and 1150, goes on to the
                // M16 branch. When optM16 is not checked, nothing is replaced in either case.
                if ((org_cnt != 0) && ((dest_cnt != 0) && (org_cnt == dest_cnt)))
                {
                    this._Logger.Info("※MDEAL差し替えは実行済みです。", "", "", "");
                }
                else if (this.optM16.Checked)
                {
                    this._Logger.Info("MDEAL差し替えを開始します", "", "", "");
                    this._Logger.Info("-----  ファイルコピー  -----", "", "", "");
                    string destDir = this._DrsDir;
                    // Each target under dbf that already exists is copied into _BackupDir\dbf
                    // before it is overwritten, creating that folder the first time it is needed.
                    foreach (string file in new string[] { "MDEAL.DBF", "MDEAL.NDX", "MDEAL2.NDX" })
                    {
                        source = _AppPath + @"\SchemaUpdate\7sb\mdeal\" + file;
                        dest = destDir + @"\dbf\" + file;
                        if (File.Exists(source))
                        {
                            if (File.Exists(dest))
                            {
                                string bak = this._BackupDir + @"\dbf\" + file;
                                if (!Directory.Exists(Path.GetDirectoryName(bak)))
                                {
                                    Directory.CreateDirectory(Path.GetDirectoryName(bak));
                                }
                                this.lblMsg.Text = "[退避] " + dest + " → " + bak;
                                Application.DoEvents();
                                this._Logger.Info(dest + " → " + bak, "退避", "", "");
                                File.Copy(dest, bak, true);
                            }
                            this.lblMsg.Text = "[copy] " + source + " → " + dest;
                            Application.DoEvents();
                            this._Logger.Info(source + " → " + dest, "copy", "", "");
                            File.Copy(source, dest, true);
                        }
                        else
                        {
                            // A missing source file stops the loop at that file. Files earlier in
                            // the list have already been replaced; the method returns without a
                            // result, so the caller carries on with its next step.
                            string msg = "ファイルが存在しません " + source;
                            this._Logger.Error(msg, "", "", "");
                            MessageBox.Show(msg, base.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                            return;
                        }
                    }
                    this._Logger.Info("MDEAL差し替え終了しました", "", "", "");
                }
                this.lblMsg.Text = "";
                Application.DoEvents();
            }
            catch (Exception)
            {
                // Rethrowing without wrapping keeps the original exception for the click handler's
                // catch, which logs it.
                throw;
            }
            finally
            {
                // The cursor goes back to the default here, in the middle of the run, so it stays
                // default for all of the caller's remaining steps.
                Cursor.Current = Cursors.Default;
                this.lblMsg.Text = "";
                Application.DoEvents();
            }
        }

        /// <summary>
        /// Returns to the start tab without running anything.
        /// </summary>
        private void btnPrev03_2_Click(object sender, EventArgs e)
        {
            this.TabControl1.SelectedTab = this.tabPageStart;
        }

        /// <summary>
        /// Moves on to the client update tab.
        /// </summary>
        private void btnNext03_2_Click(object sender, EventArgs e)
        {
            this.TabControl1.SelectedTab = this.tabPageClientUpdate;
        }

        /// <summary>
        /// Oracle variant of the run. It also needs dummy.kim, a server DRS folder typed by the
        /// user and Oracle credentials. Its step order differs from the M16 path: unneeded dbf
        /// folders are removed, the schema update runs after the ini steps, and an extra DBMAN step
        /// follows it.
        /// </summary>
        private void btnExec7sbOracle1st_Click(object sender, EventArgs e)
        {
            try
            {
                // Unlike the M16 handler, this path has no trailing backslash; transMdeal7sbOracle
                // joins it with each source file name using a single separator.
                this._SourceDir = _AppPath + @"\SchemaUpdate\7sb\mdeal";
                for (int k = 0; k < this._SourceMdeals.Length; k++)
                {
                    string sourceName = this._SourceDir + @"\" + this._SourceMdeals[k];
                    if (!File.Exists(sourceName))
                    {
                        MessageBox.Show(sourceName + "が存在しません。", base.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                        return;
                    }
                }
                // dummy.kim is checked before anything changes, so the run does not start without
                // it.
                string strFile = _AppPath + @"\SchemaUpdate\7sb\dummy.kim";
                if (!File.Exists(strFile))
                {
                    MessageBox.Show(strFile + "が存在しません。", base.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                    return;
                }
                this._DrsDir = this.txtDrsDir.Text.Trim();
                this._ServerDrsDir = this.txt7sbOracle1st_ServerDrsDir.Text.Trim();
                // A server folder that does not exist produces a message and moves focus to its
                // text box. Nothing else runs, apart from the finally block, which only resets the
                // UI.
                if (!Directory.Exists(this._ServerDrsDir))
                {
                    MessageBox.Show(this._ServerDrsDir + "が存在しません。", base.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                    this.txt7sbOracle1st_ServerDrsDir.Focus();
                }
                else
                {
                    // The first run uses 7sbOracle1st. Later runs take the first free numbered
                    // name, for example _01, then _02 when _01 exists. Only the base folder is
                    // created here; a numbered one is created by the win3 backup loop below.
                    this._BackupDir = this.txtBackupDir.Text.Trim() + @"\7sbOracle1st";
                    if (!Directory.Exists(this._BackupDir))
                    {
                        Directory.CreateDirectory(this._BackupDir);
                    }
                    else
                    {
                        int i = 0;
                        while (Directory.Exists(this._BackupDir))
                        {
                            i++;
                            this._BackupDir = this.txtBackupDir.Text.Trim() + @"\7sbOracle1st_" + i.ToString("00");
                        }
                    }
                    // The full connection string, password included, is stored in
                    // _ConnectionString for transMdeal7sbOracle. The log line further down
                    // rebuilds it without the password.
                    this._ConnectionString = string.Format("Provider=OraOLEDB.Oracle;Data Source={0};User ID={1};PassWord={2}", this.txtOraDrv.Text.Trim(), this.txtOraUid.Text.Trim(), this.txtOraPwd.Text.Trim());
                    string confirmMsg = "実行します。";
                    if (this.chkSchemaUpdateUseSQL.Checked)
                    {
                        // The checkbox caption, with its arrow characters removed, is added to the
                        // confirmation so the user sees that the SQL option is on.
                        confirmMsg = confirmMsg + "\r\n【 " + this.chkSchemaUpdateUseSQL.Text.Replace("↑", "") + " 】";
                    }
                    confirmMsg = confirmMsg + "\r\nよろしいですか？";
                    if (MessageBox.Show(confirmMsg, base.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) != DialogResult.Yes)
                    {
                        return;
                    }
                    Cursor.Current = Cursors.WaitCursor;
                    this.lblMsg.Text = "";
                    Application.DoEvents();
                    this.TabControl1.Enabled = false;
                    this._Logger = new Log(this.txtLogDir.Text.Trim(), Application.ProductName + "_7sbOracle1st");
                    this._Logger.Info(new string('-', 100), "", "", "");
                    this._Logger.Info("", "", "", "");
                    this._Logger.Info("7sb Oracle", "", "", "");
                    this._Logger.Info("", "", "", "");
                    this._Logger.Info("コンピュータ名: " + comfn.getPcName(), "", "", "");
                    this._Logger.Info("DRSフォルダ: " + this._DrsDir, "", "", "");
                    this._Logger.Info("ログフォルダ: " + this.txtLogDir.Text.Trim(), "", "", "");
                    this._Logger.Info("退避先フォルダ: " + this.txtBackupDir.Text.Trim(), "", "", "");
                    this._Logger.Info("サーバDRSフォルダ: " + this._ServerDrsDir, "", "", "");
                    this._Logger.Info("接続情報: " + string.Format("Provider=OraOLEDB.Oracle;Data Source={0};User ID={1}", this.txtOraDrv.Text.Trim(), this.txtOraUid.Text.Trim()), "", "", "");
                    this._Logger.Info(new string('-', 100), "", "", "");
                    string[] win3Files = new string[] { "file.tbl", "position.ini", "drs.ini" };
                    for (int j = 0; j < win3Files.Length; j++)
                    {
                        string fileNam = this._DrsDir + @"\win3\" + win3Files[j];
                        // Here the PC name is a subfolder inside each numbered backup folder,
                        // whereas the M16 path puts it into _BackupDir itself. For example:
                        // D:\bk\7sbOracle1st_01\PC1\C\drs\win3\drs.ini.
                        string backupNam = this._BackupDir + @"\" + comfn.getPcName() + @"\" + fileNam.Replace(":", "");
                        if (!Directory.Exists(Path.GetDirectoryName(backupNam)))
                        {
                            Directory.CreateDirectory(Path.GetDirectoryName(backupNam));
                        }
                        this.lblMsg.Text = "[退避]" + fileNam + " → " + backupNam;
                        Application.DoEvents();
                        this._Logger.Info("[退避]" + fileNam + " → " + backupNam, "", "", "");
                        File.Copy(fileNam, backupNam, true);
                    }
                    // Each step is numbered through _StepCounter as in the M16 path. Any step
                    // returning false ends the click without the completion message, and the form
                    // stays open.
                    this._StepCounter = 0;
                    this._StepCounter++;
                    // transMdeal7sbOracle either returns true or throws, so a failure here reaches
                    // the catch below as an exception.
                    if (!this.transMdeal7sbOracle())
                    {
                        return;
                    }
                    this._StepCounter++;
                    this.Mdeal_Ext();
                    this._StepCounter++;
                    if (!this.deleteUnnecessaryDbfDir())
                    {
                        return;
                    }
                    this._StepCounter++;
                    if (!this.copyDummyKim())
                    {
                        return;
                    }
                    this._StepCounter++;
                    if (!this.addFiletblKim())
                    {
                        return;
                    }
                    this._StepCounter++;
                    if (!this.addFiletblTemplate())
                    {
                        return;
                    }
                    this._StepCounter++;
                    if (!this.addPositionIni())
                    {
                        return;
                    }
                    this._StepCounter++;
                    if (!this.addDrsIni())
                    {
                        return;
                    }
                    this._StepCounter++;
                    // The checkbox decides what is passed to the schema update; the M16 path
                    // always passes false.
                    if (!this.execSCSchemaUpdate(this.chkSchemaUpdateUseSQL.Checked))
                    {
                        return;
                    }
                    this._StepCounter++;
                    if (!this.execDbmanM())
                    {
                        return;
                    }
                    this._StepCounter++;
                    if (!this.execUpdateFileCopy("7sb", null))
                    {
                        return;
                    }
                    this._StepCounter++;
                    if (!this.execShortcuts(comfn.getPcName()))
                    {
                        return;
                    }
                    this.lblMsg.Text = "";
                    Application.DoEvents();
                    this._Logger.Info("完了", "", "", "");
                    // The follow-up instructions for steps 11 to 14 are written only to the log,
                    // not shown on screen, so the operator has to read the log to see them.
                    StringBuilder msg = new StringBuilder();
                    msg.Length = 0;
                    msg.Append("引き続き、以下の作業を行ってください。").Append("\r\n");
                    msg.Append("11.「drs\\belsadex_tools\\nb8sc.exe - ショートカット」より8SCを起動、").Append("\r\n");
                    msg.Append("12. テンプレートの取り込み").Append("\r\n");
                    msg.Append("    whiteで開いてくるのでメニューのSカルテシート→Kカルテシートの設定からbottan_whiteを選択、").Append("\r\n");
                    msg.Append("    ボタンが見えてくるのを確認。一旦scは閉じて通常のscで起動").Append("\r\n");
                    msg.Append("13. POSITION.INIの記述、DBF（またはKIM）内の5のファイルを確認").Append("\r\n");
                    msg.Append("    SCDefaultGamenMV00=ｶﾙﾃ記入 < 5 101 > < 5 102 > ( BOTTAN_WHITE / BOTTAN_WHITE )(0.0, 1.0, 1, 0, 0, 1)(時系列)").Append("\r\n");
                    msg.Append("    が追記されていることを確認").Append("\r\n");
                    msg.Append("14. SC起動（通常のショートカットより）").Append("\r\n");
                    this._Logger.Info(msg.ToString(), "", "", "");
                    msg.Length = 0;
                    // The same StringBuilder is cleared and reused for the short completion
                    // dialog.
                    msg.Append("[7sb Oracle]は完了しました。").Append("\r\n");
                    msg.Append("ログを確認してください。").Append("\r\n");
                    msg.Append("終了します。").Append("\r\n");
                    MessageBox.Show(msg.ToString(), base.Text, MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                    this._Logger.Copy(this._DrsDir + this._clientlogfileName);
                    this._Logger.Open();
                    base.Close();
                    base.Dispose();
                }
            }
            catch (Exception exception)
            {
                this._Logger.Error(exception);
                MessageBox.Show(exception.Message, base.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
            }
            finally
            {
                Cursor.Current = Cursors.Default;
                this.lblMsg.Text = "";
                Application.DoEvents();
                this.TabControl1.Enabled = true;
            }
        }

        /// <summary>
        /// Moves the Oracle MDEAL_DBF table aside and rebuilds MDEAL from the prepared DBF files
        /// using M16UTI32 scripts. The connection stays open for the whole method. Any exception
        /// propagates to the click handler, which logs it.
        /// </summary>
        private bool transMdeal7sbOracle()
        {
            bool result = false;
            try
            {
                using (OleDbConnection conn = new OleDbConnection())
                {
                    conn.ConnectionString = this._ConnectionString;
                    conn.Open();
                    StringBuilder strSql = new StringBuilder();
                    this._Logger.Info(this._StepCounter + ". [サーバ] MDEAL移行", "", "", "");
                    this._Logger.Info(this._StepCounter + "-① MDEAL_DBFテーブルを退避", "", "", "");
                    // The backup table is MDEAL_DBF_BAK or, when that already exists, the first of
                    // MDEAL_DBF_SC_BAK_01, _02 and so on for which isExistsTable reports false.
                    // For example, if both MDEAL_DBF_BAK and _01 exist, _02 is used.
                    string backupTable = "MDEAL_DBF_BAK";
                    int j = 0;
                    while (this.isExistsTable(this._ConnectionString, backupTable))
                    {
                        j++;
                        backupTable = "MDEAL_DBF_SC_BAK_" + j.ToString("00");
                    }
                    strSql.Length = 0;
                    // The copy is created before the drop, so if create table fails, the exception
                    // ends the method while MDEAL_DBF is still in place.
                    strSql.Append("create table " + backupTable + " as select * from MDEAL_DBF");
                    this.lblMsg.Text = "[退避] " + strSql.ToString();
                    Application.DoEvents();
                    this._Logger.Info(strSql.ToString(), "", "", "");
                    OleDbCommand cmd = conn.CreateCommand();
                    cmd.CommandText = strSql.ToString();
                    cmd.ExecuteNonQuery();
                    cmd.Dispose();
                    this._Logger.Info(this._StepCounter + "-② MDEAL_DBFテーブルをDROP", "", "", "");
                    strSql.Length = 0;
                    // Once the drop succeeds, the backup table is the only copy of the old data
                    // inside the database.
                    strSql.Append("drop table MDEAL_DBF");
                    this.lblMsg.Text = "[DROP] " + strSql.ToString();
                    Application.DoEvents();
                    this._Logger.Info(strSql.ToString(), "", "", "");
                    cmd = conn.CreateCommand();
                    cmd.CommandText = strSql.ToString();
                    cmd.ExecuteNonQuery();
                    cmd.Dispose();
                    this._Logger.Info(this._StepCounter + "-③ 準備していたMDEAL.DBF/NDXをDRS直下にコピー", "", "", "");
                    // The prepared files are copied into the DRS root, overwriting any files of
                    // the same name, because the dbcpy script below refers to MDEAL.DBF at that
                    // location.
                    foreach (string file in this._SourceMdeals)
                    {
                        string source = this._SourceDir + @"\" + file;
                        string dest = this._DrsDir + @"\" + file;
                        this.lblMsg.Text = "[copy] " + source + " → " + dest;
                        Application.DoEvents();
                        this._Logger.Info("[copy] " + source + " → " + dest, "", "", "");
                        File.Copy(source, dest, true);
                    }
                    this._Logger.Info(this._StepCounter + "-④ M16UTILでdbcpy", "", "", "");
                    // The log file name is the script path with "txt" replaced by "log". setlog
                    // receives only that file name, without its folder.
                    string path = this._DrsDir + @"\win3\$trans_sc_dbcpy_mdeal.txt";
                    string destPath = path.Replace("txt", "log");
                    StringBuilder sb = new StringBuilder();
                    sb.Length = 0;
                    sb.Append("setlog " + Path.GetFileName(destPath)).Append("\r\n");
                    sb.Append("dbcpy " + this._DrsDir + @"\MDEAL.DBF MDEAL.DBF").Append("\r\n");
                    sb.Append("exit").Append("\r\n");
                    // Scripts are written as Shift_JIS, the same encoding used when their logs are
                    // read back.
                    using (StreamWriter sw = new StreamWriter(path, false, Encoding.GetEncoding("Shift_JIS")))
                    {
                        sw.Write(sb.ToString());
                        sw.Close();
                    }
                    this.lblMsg.Text = this._DrsDir + @"\win3\M16UTI32.exe / e " + path;
                    Application.DoEvents();
                    // If the script wrote a non-empty log, it is copied into this run's log
                    // between marker lines; an empty or missing log is skipped without any
                    // message.
                    this.ExecM16Uti32(path, 0);
                    if (File.Exists(destPath))
                    {
                        string strResult = "";
                        using (StreamReader sr = new StreamReader(destPath, Encoding.GetEncoding("Shift_JIS")))
                        {
                            strResult = sr.ReadToEnd();
                            sr.Close();
                        }
                        if (strResult != "")
                        {
                            this._Logger.Info("↓[M16UTI32]", "", "", "");
                            this._Logger.Info(strResult, "", "", "");
                            this._Logger.Info("↑[M16UTI32]", "", "", "");
                        }
                    }
                    this._Logger.Info(this._StepCounter + "-⑤ M16UTILでyndxmak", "", "", "");
                    // Two indexes are built, MDEAL.NDX and MDEAL2.NDX, from the field lists given
                    // in the script. This script is run only after dbcpy has finished.
                    path = this._DrsDir + @"\win3\$trans_sc_yndxmak_mdeal.txt";
                    destPath = path.Replace("txt", "log");
                    sb.Length = 0;
                    sb.Append("setlog " + Path.GetFileName(destPath)).Append("\r\n");
                    sb.Append("yndxmak MDEAL.DBF MDEAL.NDX MIDNUM MVISIT MSEQ").Append("\r\n");
                    sb.Append("yndxmak MDEAL.DBF MDEAL2.NDX MIDNUM MVISIT MDATAFMT MSEQ").Append("\r\n");
                    sb.Append("exit").Append("\r\n");
                    using (StreamWriter sw = new StreamWriter(path, false, Encoding.GetEncoding("Shift_JIS")))
                    {
                        sw.Write(sb.ToString());
                        sw.Close();
                    }
                    this.lblMsg.Text = this._DrsDir + @"\win3\M16UTI32.exe / e " + path;
                    Application.DoEvents();
                    this.ExecM16Uti32(path, 0);
                    if (File.Exists(destPath))
                    {
                        string strResult = "";
                        using (StreamReader sr = new StreamReader(destPath, Encoding.GetEncoding("Shift_JIS")))
                        {
                            strResult = sr.ReadToEnd();
                            sr.Close();
                        }
                        if (strResult != "")
                        {
                            this._Logger.Info("↓[M16UTI32]", "", "", "");
                            this._Logger.Info(strResult, "", "", "");
                            this._Logger.Info("↑[M16UTI32]", "", "", "");
                        }
                    }
                    // The DRS root copies are deleted once both scripts have run; a delete failure
                    // is ignored and the file stays in place.
                    this._Logger.Info(this._StepCounter + "-⑥ DRS直下にコピーしたファイルを削除", "", "", "");
                    foreach (string file in this._SourceMdeals)
                    {
                        string deleteFile = this._DrsDir + @"\" + file;
                        this.lblMsg.Text = "[delete] " + deleteFile;
                        Application.DoEvents();
                        this._Logger.Info("[delete] " + deleteFile, "", "", "");
                        try
                        {
                            File.Delete(deleteFile);
                        }
                        catch
                        {
                        }
                    }
                    // Every file in win3 whose name starts with $ is removed, including both
                    // scripts and their logs and any other $ files already there; failures are
                    // ignored.
                    foreach (string deleteFile in Directory.GetFiles(this._DrsDir + @"\win3", "$*.*"))
                    {
                        this.lblMsg.Text = "[delete] " + deleteFile;
                        Application.DoEvents();
                        this._Logger.Info("[delete] " + deleteFile, "", "", "");
                        try
                        {
                            File.Delete(deleteFile);
                        }
                        catch
                        {
                        }
                    }
                    conn.Close();
                }
                // result becomes true only when every statement above has completed, because the
                // catch rethrows; the caller therefore never sees false from this method.
                result = true;
            }
            catch (Exception)
            {
                throw;
            }
            return result;
        }

        /// <summary>
        /// Returns to the start tab without running anything.
        /// </summary>
        private void btnPrev03_3_Click(object sender, EventArgs e)
        {
            this.TabControl1.SelectedTab = this.tabPageStart;
        }

        /// <summary>
        /// Moves on to the client update tab.
        /// </summary>
        private void btnNext03_3_Click(object sender, EventArgs e)
        {
            this.TabControl1.SelectedTab = this.tabPageClientUpdate;
        }
    }
}
