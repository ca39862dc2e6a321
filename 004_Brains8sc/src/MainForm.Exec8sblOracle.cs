/*
 * Runs the "8sbl Oracle" migration from a button click. It first checks that the bundled mdeal
 * source files and the server DRS folder exist, picks an unused backup folder name, builds an OLE
 * DB Oracle connection string and asks the user to confirm, listing the checked options. After
 * confirmation it locks the tab control, writes a log header, backs up three win3 settings files
 * and refreshes m16uti32.exe. It then runs the migration steps in a fixed order, each gated by its
 * checkbox, and returns at the first step that reports failure. On success it shows follow-up
 * instructions, copies and opens the log and closes the form; exceptions are logged and shown, and
 * the finally block restores the UI.
 */
using System;
using System.Windows.Forms;
using System.Text;
using System.IO;
using System.Data.SqlClient;
using System.Data.OleDb;

namespace Brains8sc移行ツール
{
    public partial class MainForm : Form
    {
		private void btnExec8sblOracle1st_Click(object sender, EventArgs e)
		{
			string msg;
			StringBuilder conf;

			try
			{
				// Every name in _SourceMdeals must exist under this fixed folder below the
				// application path; the first missing file shows a warning and returns before
				// anything is written.
				_SourceDir = _AppPath + @"\SchemaUpdate\7sb\mdeal";
				foreach (string fileName in _SourceMdeals)
				{
					string srcTest = _SourceDir + @"\" + fileName;
					if (!File.Exists(srcTest))
					{
						MessageBox.Show(srcTest + "が存在しません。", this.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning);
						return;
					}
				}

				// The DRS folder is read from the shared DRS box, while the server DRS folder
				// comes from this tab's own box and must already exist.
				_DrsDir = this.txtDrsDir.Text.Trim();
                _ServerDrsDir = this.txt8sblOracle1st_ServerDrsDir.Text.Trim();
                if (!Directory.Exists(_ServerDrsDir))
                {
                    MessageBox.Show(_ServerDrsDir + "が存在しません。", this.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    this.txt8sblOracle1st_ServerDrsDir.Focus();
                    return;
                }

                // Picks a backup folder name that is not yet in use. If "8sblOracle1st" exists,
                // suffixes _01, _02 and so on are tried; for example, if the base and _01 both
                // exist, i ends at 2 and _02 is used. Only the first branch creates the folder
                // here; a suffixed one is created later by CreateDirectory in step 2.1, which also
                // creates missing parent folders.
                _BackupDir = this.txtBackupDir.Text.Trim() + @"\" + "8sblOracle1st";
                if (!Directory.Exists(_BackupDir))
                {
                    Directory.CreateDirectory(_BackupDir);
                }
                else
                {
                    int i = 0;
                    while (Directory.Exists(_BackupDir))
                    {
                        i++;
                        _BackupDir = this.txtBackupDir.Text.Trim() + @"\" + "8sblOracle1st" + "_" + i.ToString("00");
                    }
                }
                // This string holds the password in plain text; the log line further down writes a
                // copy with the password masked.
                _ConnectionString = string.Format("Provider=OraOLEDB.Oracle;Data Source={0};" + "User ID={1};" + "PassWord={2}", this.txtOraDrv.Text.Trim(), this.txtOraUid.Text.Trim(), this.txtOraPwd.Text.Trim());

                // The confirmation text lists each checked option in brackets; the "↑" mark is
                // stripped from one checkbox label so it reads cleanly.
                conf = new StringBuilder("実行します。");
                if (this.chkMdealNotUse.Checked)
                {
                    conf.Append("\r\n").Append("【 " + this.chkMdealNotUse.Text + " 】");
                }
                if (this.chkSchemaUpdateUseSQL8sbl.Checked)
                {
                    conf.Append("\r\n").Append("【 " + this.chkSchemaUpdateUseSQL8sbl.Text.Replace("↑", "") + " 】");
                }
                if (this.chk8sblOracleSchemaUpdateOnly.Checked)
                {
                    conf.Append("\r\n").Append("【 " + this.chk8sblOracleSchemaUpdateOnly.Text + " 】");
                }
                if (this.chkMdealCsvImportOnly.Checked)
                {
                    conf.Append("\r\n").Append("【 " + this.chkMdealCsvImportOnly.Text + " 】");
                }
				conf.Append("\r\n").Append("よろしいですか？");
				msg = conf.ToString();

				// Any answer other than Yes stops here, before logging starts or any file is
				// copied.
				if (MessageBox.Show(msg, this.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) != DialogResult.Yes)
				{
					return;
				}

                // The wait cursor and DoEvents let the form repaint before the long work.
                // Disabling the tab control blocks a second run, and the finally block enables it
                // again.
                System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;
                lblMsg.Text = "";
                Application.DoEvents();
				this.TabControl1.Enabled = false;

				// A new logger is created for each run, named from the product name plus the
				// "_8sblOracle1st" suffix.
				_Logger = new Utility.Log(this.txtLogDir.Text.Trim(), Application.ProductName + "_8sblOracle1st");
				_Logger.Info("".PadLeft(100, '-'), "", "", "");
				_Logger.Info("", "", "", "");
				_Logger.Info("8sbl Oracle", "", "", "");
				_Logger.Info("", "", "", "");
                _Logger.Info("コンピュータ名: " + Utility.comfn.getPcName(), "", "", "");
                _Logger.Info("DRSフォルダ: " + _DrsDir, "", "", "");
                _Logger.Info("ログフォルダ: " + this.txtLogDir.Text.Trim(), "", "", "");
                _Logger.Info("退避先フォルダ: " + this.txtBackupDir.Text.Trim(), "", "", "");
                _Logger.Info("サーバDRSフォルダ: " + _ServerDrsDir, "", "", "");
                _Logger.Info("接続情報: " + string.Format("Provider=OraOLEDB.Oracle;Data Source={0};" + "User ID={1};" + "PassWord=****", this.txtOraDrv.Text.Trim(), this.txtOraUid.Text.Trim()), "", "", "");
                if (this.chkMdealNotUse.Checked)
                {
                    _Logger.Info("【 " + this.chkMdealNotUse.Text + " 】", "", "", "");
                }
                if (this.chkSchemaUpdateUseSQL8sbl.Checked)
                {
                    _Logger.Info("【 " + this.chkSchemaUpdateUseSQL8sbl.Text.Replace("↑", "") + " 】", "", "", "");
                }
                if (this.chk8sblOracleSchemaUpdateOnly.Checked)
                {
                    _Logger.Info("【 " + this.chk8sblOracleSchemaUpdateOnly.Text + " 】", "", "", "");
                }
                if (this.chkMdealCsvImportOnly.Checked)
                {
                    _Logger.Info("【 " + this.chkMdealCsvImportOnly.Text + " 】", "", "", "");
                }
                _Logger.Info("".PadLeft(100, '-'), "", "", "");

                string sourceFile;
                string backupFile;

                #region ステップ2.1 win3フォルダの退避
                // The backup path appends the full source path, minus its colon, under the backup
                // folder and PC name. For example, C:\drs\win3\drs.ini becomes
                // backup\PCNAME\C\drs\win3\drs.ini. File.Copy throws if a source file is missing,
                // and the catch block reports it.
                foreach (string filename in new string[] { "file.tbl", "position.ini", "drs.ini" })
                {
                    sourceFile = this._DrsDir + @"\win3\" + filename;
                    backupFile = this._BackupDir + @"\" + Utility.comfn.getPcName() + @"\" + sourceFile.Replace(":", "");
                    if (!Directory.Exists(Path.GetDirectoryName(backupFile)))
                    {
                        Directory.CreateDirectory(Path.GetDirectoryName(backupFile));
                    }
                    lblMsg.Text = "[退避]" + sourceFile + " → " + backupFile;
                    Application.DoEvents();
                    _Logger.Info("[退避]" + sourceFile + " → " + backupFile, "", "", "");
                    File.Copy(sourceFile, backupFile, true);
                }
                #endregion

                #region m16uti32.exeは都度撒くことにした

                // The executable is copied only when it is present in the application's
                // SchemaUpdate\win3 folder, overwriting the copy in the DRS win3 folder.
                string soruceM16uti32 = _AppPath + @"\SchemaUpdate\win3\m16uti32.exe";
                string targetM16uti32 = this._DrsDir + @"\win3\m16uti32.exe";
                if (File.Exists(soruceM16uti32))
                {
                    lblMsg.Text = "[copy]" + soruceM16uti32 + " → " + targetM16uti32;
                    Application.DoEvents();
                    _Logger.Info("[copy]" + soruceM16uti32 + " → " + targetM16uti32, "", "", "");
                    File.Copy(soruceM16uti32, targetM16uti32, true);
                }
                #endregion

                // The counter restarts at zero and is incremented just before each step that
                // actually runs, so it counts executed steps rather than fixed step numbers.
                this._StepCounter = 0;
                #region ステップ2.2. ドライブ、ディレクトリの修正
                // When the schema-update-only option is checked, the drs.ini step is skipped, as
                // are the DBMAN and file-copy steps below.
                if (!(chk8sblOracleSchemaUpdateOnly.Checked))
                {
                    this._StepCounter++;
                    if (!this.addDrsIni())
                    {
                        return;
                    }
                }
                #endregion

                #region ステップ4. データディレクトリの修正
                if (this.chkMdealNotUse.Checked)
                {
                    this._StepCounter++;
                    if (!this.transMdeal7sbOracle())
                    {
                        return;
                    }
                }
                #endregion

                #region ステップ8.MDEAL.CSVを置き換える
                // The mdeal CSV replacement runs only when the SQL-based schema update is not
                // selected.
                if (!this.chkSchemaUpdateUseSQL8sbl.Checked)
                {
                    this._StepCounter++;
                    Mdeal_Ext();
                }
                #endregion

                #region ステップ9.SCスキーマの追加
                // The schema update always runs: the SQL-based 8sbl update when its box is
                // checked, otherwise the SC schema update with false.
                this._StepCounter++;
                if (this.chkSchemaUpdateUseSQL8sbl.Checked)
                {
                    if (!this.exec8sblOracleSchemaUpdate()) return;
                }
                else
                {
                    if (!this.execSCSchemaUpdate(false)) return;
                }
                #endregion

                #region ステップ10.DBMANの実行
                if (!(chk8sblOracleSchemaUpdateOnly.Checked))
                {
                    this._StepCounter++;
                    if (!this.execDbmanM()) return;
                }
                #endregion

                #region ステップ11.更新ファイルのコピー
                if (!(chk8sblOracleSchemaUpdateOnly.Checked))
                {
                    this._StepCounter++;

                    if (!this.execUpdateFileCopy("8sbl", null)) return;
                }
                #endregion

                #region ステップ14. 処理終了
                lblMsg.Text = "";
                Application.DoEvents();
                _Logger.Info("完了", "", "", "");

                StringBuilder nexts = new StringBuilder();
                nexts.Append("引き続き、以下の作業を行ってください。").Append("\r\n");
                nexts.Append("6.「drs\\belsadex_tools\\nb8sc.exe - ショートカット」より8SCを起動、").Append("\r\n");
                nexts.Append("7. テンプレートの取り込み").Append("\r\n");
                nexts.Append("8. POSITION.INIの記述を確認").Append("\r\n");
                nexts.Append("    SCDefaultGamenMV00=ｶﾙﾃ記入 < 5 101 > < 5 102 > ( 各医療機関のテンプレート名 / 各医療機関のテンプレート名 )(0.0, 1.0, 1, 0, 0, 1)(時系列)").Append("\r\n");
                nexts.Append("    が追記されていることを確認").Append("\r\n");
                nexts.Append("9. SC起動（通常のショートカットより）").Append("\r\n");
                _Logger.Info(nexts.ToString(), "", "", "");

                // Setting Length to 0 empties the builder so it can be reused for the shorter
                // completion message.
                nexts.Length = 0;
                nexts.Append("[8sbl Oracle]は完了しました。").Append("\r\n");
                nexts.Append("ログを確認してください。").Append("\r\n");
                nexts.Append("終了します。").Append("\r\n");
                MessageBox.Show(nexts.ToString(), this.Text, MessageBoxButtons.OK, MessageBoxIcon.Information);
                // After the user dismisses the message, the log is copied into the DRS folder
                // under the client log file name and then opened.
                _Logger.Copy(_DrsDir + this._clientlogfileName);
                _Logger.Open();

                // The form closes after a successful run; the finally block still runs as the
                // method returns.
                Close();
                base.Dispose();
                return;
                #endregion
            }
            catch (Exception ex)
            {
                // The logger is created only after confirmation, so an exception raised earlier
                // may find it unset.
                if (_Logger != null)
                {
                    _Logger.Error(ex);
                }
                MessageBox.Show(ex.Message, this.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }
            finally
            {
                // This cleanup runs on every exit, including early returns before confirmation and
                // after a failed step.
                Cursor.Current = Cursors.Default;
                lblMsg.Text = "";
                Application.DoEvents();
                this.TabControl1.Enabled = true;
            }
        }
    }
}
