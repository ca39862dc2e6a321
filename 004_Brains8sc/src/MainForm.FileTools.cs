/*
 * Runs the client update from the main form: it builds the list of target PCs (this machine alone,
 * or the checked PCs of the network list), then for each PC backs up three win3 settings files,
 * runs the schema and settings rewrite steps that match the chosen product and database options,
 * copies update files, and can schedule a remote shutdown. The helpers below copy, back up and
 * delete folders, edit file.tbl line by line, map UNC paths to drive paths, and start or wait for
 * the external win3 tools. Several helpers rely on the shared fields _DrsDir, _BackupDir and
 * _Logger, which the update loop sets for each PC before calling them. ExecDBMAN, ExecM16Uti32,
 * execDBMAN_M and ExecBatFile change the process-wide current directory.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Management;
using System.Net;
using System.Net.NetworkInformation;
using System.Text;
using System.Threading;
using System.Windows.Forms;
using Utility;
using System.Data.OleDb;
using Microsoft.Win32;

namespace Brains8sc移行ツール
{
	public partial class MainForm : Form
	{
		#region ✅クライアント更新処理
		void btnExecClientUpdate_Click(object sender, EventArgs e)
		{
			// The outer try reports any exception that escapes the per-PC loop in a message box.
			// Its finally re-enables the tab control and refreshes the counters on every exit
			// path, including the early returns.
			try {
				int pcCount = 0;
				string msg = "クライアント更新を実行します。";
				#region PCリスト取得

				// In network mode the handler returns silently when no list is loaded or no PC is
				// checked. pcCount is counted only here, so in local mode it stays 0 and the
				// progress prefix is never built.
				if (optModeNetwork.Checked) {
					if (this._BrainsPcLists == null) {
						return;
					}
					SetPcData(this._vsbValue);

					msg = "選択されたPCのクライアント更新を実行します。";
					string s = "";
					foreach (var p in this._BrainsPcLists) {
						if (p.check) {
							// Each checked PC is added to the confirmation text as "NAME[IP]" on
							// its own line.
							s += (p.PC + "[" + p.IP + "]") + "\r\n";
							pcCount++;
						}
					}
					if (pcCount == 0) {
						return;
					}
					msg += s;
				}
				#endregion

				if (MessageBox.Show(msg + "\r\nよろしいですか？", this.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) != DialogResult.Yes) {
					return;
				}


				Cursor.Current = Cursors.WaitCursor;
				this.lblMsg.Text = "";
				Application.DoEvents();
				TabControl1.Enabled = false;

				#region PCリスト取得
				// In local mode the list is replaced with one entry for this machine. That entry
				// is checked, has no user or password, and takes its DRS folder from the text box.
				// If checkClientUpdated reports the folder as already updated, the handler stops
				// before the list is touched.
				if (this.optModeLocal.Checked)
				{
					if (checkClientUpdated(this.txtDrsDir.Text.Trim())) {
						MessageBox.Show("このコンピュータは更新済みです。", this.Text, MessageBoxButtons.OK, MessageBoxIcon.Information);
						return;
					}

					string HostIP = (string)ip.GetNetworkConfig()["IPAddress"];

					this._BrainsPcLists = null;
					Array.Resize(ref this._BrainsPcLists, 1);
					this._BrainsPcLists[0] = new PcList();
					this._BrainsPcLists[0].check = true;
					this._BrainsPcLists[0].PC = Dns.GetHostName().ToUpper();
					this._BrainsPcLists[0].IP = HostIP;
					this._BrainsPcLists[0].ProductName = comfn.getRegistryProductName(this._BrainsPcLists[0].PC);
					this._BrainsPcLists[0].DrsDir = this.txtDrsDir.Text.Trim();
					this._BrainsPcLists[0].Updated = "";
					this._BrainsPcLists[0].NetworkMode = false;
					this._BrainsPcLists[0].User = "";
					this._BrainsPcLists[0].Password = "";
				}
				#endregion
				// Derives the server DRS folder from the backup folder text, taking everything
				// before the first "drs" and adding "drs". For example, "D:\DRS\bak" becomes
				// "d:\drs\bak", which splits into "d:\" and "\bak", giving "d:\drs". Text with no
				// "drs" gets "drs" appended to the whole string. The Oracle options for 7sb and
				// 8sbl replace this value with their own text box.
				string[] w = this.txtBackupDir.Text.Trim().ToLower().Split(new string[]{"drs"},StringSplitOptions.None);
				this._ServerDrsDir = w[0] + "drs";
				if (opt7sb.Checked && optOracle.Checked) {
					this._ServerDrsDir = this.txt7sbOracle1st_ServerDrsDir.Text.Trim();
				}
				
				if (opt8sbl.Checked && optOracle.Checked) {
					this._ServerDrsDir = this.txt8sblOracle1st_ServerDrsDir.Text.Trim();
				}
				
				this._BackupDir = this.txtBackupDir.Text.Trim();
				
				// mode is passed to execUpdateFileCopy. It stays empty when neither product option
				// is checked.
				string mode = "";
				if (this.opt7sb.Checked)
					mode = "7sb";
				if (this.opt8sbl.Checked)
					mode = "8sbl";

				int errorCounter = 0;
				string errorPC = "";
                int pcno = 0;
				
				// pcno counts every entry, checked or not, so pcno-1 is always the index of m in
				// _BrainsPcLists. The index is used below to mark the entry as updated.
				foreach (PcList m in this._BrainsPcLists) {
                    pcno++;
					if (!m.check)
						continue;
		
					string msg_pc = "";
					if (!this.optModeLocal.Checked) {
						msg_pc = pcno.ToString() + "/" + pcCount.ToString() + " [" + m.PC + "] ";
					}
					this.lblMsg.Text = msg_pc;
					Application.DoEvents();
					
					// The log file name is built with today's date and is copied into the PC's DRS
					// folder once the run succeeds. If Log writes under a different name, that
					// copy throws and the PC is counted as failed.
					string clientlogfile = txtLogDir.Text.Trim() + "\\" + _AppName + "_" + m.PC + "_" + DateTime.Now.ToString("yyyyMMdd") + ".log";
						
					Log log = new Log(txtLogDir.Text.Trim(), _AppName + "_" + m.PC);
					log.Info(new string('-', 100), "", "", "");
					log.Info("", "", "", "");
					log.Info("クライアント更新", "", "", "");
					log.Info("", "", "", "");
					log.Info("DRSフォルダ: " + m.DrsDir, "", "", "");
					log.Info("ログフォルダ: " + txtLogDir.Text.Trim(), "", "", "");
					log.Info("退避先フォルダ: " + this._BackupDir, "", "", "");
					
					if (this.optModeLocal.Checked) {
						log.Info("[mode]=この端末のみ", "", "", "");
					}
					if (this.optModeNetwork.Checked) {
						log.Info("[mode]=一括", "", "", "");
					}
					log.Info(new string('-', 100), "", "", "");
					
					log.Info(">> " + m.PC + "[" + m.IP + "] " + m.DrsDir, "", "", "");
					// The user name is logged only when both user and password are set, and the
					// password is always masked.
					if (m.User.Trim() != "" && m.Password.Trim() != "") {
						log.Info("   " + m.User + "/****", "", "", "");
					}
					log.Info("START!!", "", "", "");
					
					// A false result from any rewrite or copy step returns from the whole handler.
					// The remaining PCs are skipped, the inner finally still deletes temp files,
					// and the outer finally restores the UI, but no completion message appears. An
					// exception is different: it is caught per PC, and the loop continues.
					try {
						_Logger = log;
						// クライアントドライブ	
						this._DrsDir = m.DrsDir;
						// _StepCounter restarts at 0 for each PC and is incremented before each
						// step, so it records the step reached.
						this._StepCounter = 0;
						
						// 一時ファイル削除
						deleteTempFiles(this._DrsDir);
							
						// ファイル更新
						// 退避
						this.lblMsg.Text = msg_pc + "ファイルの退避中... ";
						Application.DoEvents();
						// These three files are backed up before any step rewrites them. File.Copy
						// overwrites an existing backup, and a missing source file throws, which
						// fails this PC.
						string[] lists = { "file.tbl", "position.ini", "drs.ini" };
						foreach (string f in lists) {
							string file = this._DrsDir + "\\win3\\" + f;
							string file2 = this._BackupDir + "\\" + this._DrsDir + "\\win3\\" + f;
							// For this machine the backup root becomes the backup folder plus the
							// PC name, and the "c:" or "d:" drive prefix is removed. For example,
							// C:\drs\win3\file.tbl is copied to <backup>\<PC>\\drs\win3\file.tbl.
							// The changed _BackupDir field keeps this value for the remaining
							// files, the later steps and any later PCs in the loop.
							if (m.PC.ToLower() == comfn.getPcName().ToLower()) {
								//ローカルPCの場合
								this._BackupDir = this.txtBackupDir.Text.Trim() + "\\" + comfn.getPcName();
								file2 = this._BackupDir + "\\" + file.ToLower().Replace("c:", "").Replace("d:", "");
							}
							if (!Directory.Exists(Path.GetDirectoryName(file2)))
								Directory.CreateDirectory(Path.GetDirectoryName(file2));
							_Logger.Info("[退避]" + file + " → " + file2, "", "", "");
							File.Copy(file, file2,true);
						}
						
						// Schema更新
						if (optOracle.Checked) {
							#region オラクル版
							// Oracle with 7sb runs five steps in order: the two file.tbl edits,
							// position.ini, drs.ini, and then the update file copy. Oracle with
							// 8sbl runs only the drs.ini step and the copy.
							if (opt7sb.Checked) {
								// File.tbl書き換え（kim）
								{
									this.lblMsg.Text = msg_pc + "File.tbl書き換え中（*.kim）... ";
									Application.DoEvents();
									_StepCounter++;
									if (!this.addFiletblKim())
										return;
								}
								// File.tbl書き換え（template）
								{
									this.lblMsg.Text = msg_pc + "File.tbl書き換え中（template）... ";
									Application.DoEvents();
									_StepCounter++;
									if (!this.addFiletblTemplate())
										return;
								}
								// position.ini書き換え
								{
									this.lblMsg.Text = msg_pc + "Position.ini書き換え中... ";
									Application.DoEvents();
									_StepCounter++;
									if (!this.addPositionIni())
										return;
								}
								// drs.ini書き換え
								{
									this.lblMsg.Text = msg_pc + "Drs.ini書き換え中... ";
									Application.DoEvents();
									_StepCounter++;
									if (!this.addDrsIni())
										return;
								}
								
								//更新ファイルのコピー
								{
									this.lblMsg.Text = msg_pc + "更新ファイルをコピー中... ";
									Application.DoEvents();
									_StepCounter++;
									if (!this.execUpdateFileCopy(mode,m))
										return;
								}
							}
							if (opt8sbl.Checked) {
								
								{
									this.lblMsg.Text = msg_pc + "Drs.ini書き換え中... ";
									Application.DoEvents();
									_StepCounter++;
									if (!this.addDrsIni())
										return;
								}
					
								{
									this.lblMsg.Text = msg_pc + "更新ファイルをコピー中... ";
									Application.DoEvents();
									_StepCounter++;
									if (!this.execUpdateFileCopy(mode,m))
										return;
								}
							}
							#endregion
						}
						// M16 runs the three file.tbl and position.ini edits unless 8sbl is
						// chosen. The drs.ini step and the update file copy run for every product.
						if (optM16.Checked) {
							#region M16版
							if (!opt8sbl.Checked) {
							    // File.tbl書き換え（kim）
							    {
							    	this.lblMsg.Text = msg_pc + "File.tbl書き換え中（*.kim）... ";
							    	Application.DoEvents();
							    	_StepCounter++;
							    	if (!this.addFiletblKim())
							    		return;
							    }
							    // File.tbl書き換え（template）
							    {
							    	this.lblMsg.Text = msg_pc + "File.tbl書き換え中（template）... ";
							    	Application.DoEvents();
							    	_StepCounter++;
							    	if (!this.addFiletblTemplate())
							    		return;
							    }
							    // position.ini書き換え
							    {
							    	this.lblMsg.Text = msg_pc + "Position.ini書き換え中... ";
							    	Application.DoEvents();
							    	_StepCounter++;
							    	if (!this.addPositionIni())
							    		return;
							    }
							}
							// drs.ini書き換え
							{
								this.lblMsg.Text = msg_pc + "Drs.ini書き換え中... ";
								Application.DoEvents();
								_StepCounter++;
								if (!this.addDrsIni())
									return;
							}
							
							{
								this.lblMsg.Text = msg_pc + "更新ファイルをコピー中... ";
								Application.DoEvents();
								_StepCounter++;
								if (!this.execUpdateFileCopy(mode,m))
									return;
							}
							#endregion
						}


						// ショートカットコピー
						if(m.PC.ToLower() == comfn.getPcName().ToLower())
						{
							// Shortcuts are copied only when the target is the machine running
							// this tool, compared by case-insensitive PC name.
							this.lblMsg.Text = msg_pc + "ショートカットをコピー中... ";
							Application.DoEvents();
							_StepCounter++;
							this.execShortcuts(m.PC);
						}
						
						// Reaching END means that every step returned true. The day's log is then
						// copied into the PC's DRS folder.
						_Logger.Info("END!!", "", "", "");
						
						//！エラーが発生しなかった場合、logファイルをコピー
						File.Copy(clientlogfile, m.DrsDir + this._clientlogfileName, true);
						
						
						// Clearing check and setting "更新済" means a second run skips this PC. The
						// finally block counts these values for the labels.
						this._BrainsPcLists[(pcno-1)].check = false;
						this._BrainsPcLists[(pcno-1)].Updated = "更新済";
						DispPcData(0);

						// シャットダウン
						if (m.PC.ToLower() == Dns.GetHostName().ToLower())
							continue;
						
						// Shutdown is skipped for the host running the tool and when no mode or a
						// zero time is set. For example, a time of 60 gives "/s /f /t 60 /c "…" /m
						// \\PC". For restart, "/s" becomes "/r".
						if (chkShutDown.Checked) {
							string mode_shutdown = cboShutDown.Text;
							int count = (int)comfn.ToNumber(txtShutdownTime.Text);
							if (mode_shutdown != "" && count != 0) {
								log.Info("> " + mode_shutdown, "", "", "");
								string shutdownexe = "shutdown.exe ";
	
								string shutdownarg = "/s /f /t " + count + " /c " + "\"コンピュータを" + count + "秒以内に" + mode_shutdown + "します。"
									+ "コマンド「shutdown /a」実行で中止します。）\"" + " /m \\\\" + m.PC;	
								try {
									if (mode_shutdown == "再起動") {
										shutdownarg = shutdownarg.Replace("/s", "/r");
									}
	
									log.Info(shutdownexe + shutdownarg, "", "", "");
	
									// The name without the space that joins it to the arguments in the log line. On Mono,
									// which parses the argument string like a shell (a backslash escapes), the backslashes
									// of "/m \\<PC>" are doubled so that they arrive as they are on Windows.
									Process.Start(shutdownexe.Trim(), Environment.OSVersion.Platform == PlatformID.Unix ? shutdownarg.Replace("\\", "\\\\") : shutdownarg);
								}
								catch (Exception) {
									// Rethrown so that a failure to start shutdown.exe is logged
									// and counted by the per-PC catch below.
									throw;
								}
							}
						}
					}
					catch (Exception ex) {
						// A failure is logged in this PC's log and the PC is added to the summary
						// list. The loop then moves on to the next PC.
						log.Error(ex);
						
						errorCounter++;
						errorPC += m.PC + "\r\n";
					}
					finally {
						// Temporary files are removed from the PC's DRS folder after every
						// attempt, whether it succeeded or failed.
						deleteTempFiles(m.DrsDir);
					}
					this.lblMsg.Text = "";
					Application.DoEvents();
				}
				this.lblMsg.Text = "";
				Application.DoEvents();
				//クライアント更新処理終了...
				msg = "クライアント更新は終了しました。";
				// The summary names every PC whose per-PC block threw. PCs skipped by an early
				// return are not listed.
				if (errorCounter != 0) {
					msg += "\r\n以下のPCの一部の処理で失敗している可能性があります。ログを確認してください。\r\n" + errorPC;
				}
				
				MessageBox.Show(msg, this.Text, MessageBoxButtons.OK, MessageBoxIcon.Information);
				
				return;
			}
			catch(Exception ex){
				MessageBox.Show(ex.Message, this.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning);
			}
			finally {
				Cursor.Current = Cursors.Default;
				this.lblMsg.Text = "";
				Application.DoEvents();
				TabControl1.Enabled = true;
				// The counts are rebuilt from the list: checked PCs still pending and PCs marked
				// "更新済".
				if (optModeNetwork.Checked && _BrainsPcLists != null) {
					DispPcData(0);
					int pc_pos=0;
					int pc_update=0;
					foreach (var p in this._BrainsPcLists) {
						if (p.check) {
							pc_pos++;
						}
						if (p.Updated == "更新済") {
							pc_update++;
						}
					}
					this.lblPCListSelectCount.Text = pc_pos.ToString();
					this.lblPCListUpdatedCount.Text = pc_update.ToString();
					vsb.Value = 1;
				}
			}
		}
		/// <summary>
		/// ディレクトリを丸ごとコピーするメソッド
		/// </summary>
		/// <param name="sourceDirName">コピーするディレクトリ</param>
		/// <param name="destDirName">コピー先ディレクトリ</param>
		/// <param name="log"></param>
		/// <param name="BackupDir">接続先に同ファイルがあった場合にバックアップをとるディレクトリ</param>
		private void CopyDirectory(string sourceDirName, string destDirName, Log log, string BackupDir)
		{
			// Copies files first, then recurses into each subfolder. When BackupDir is not empty,
			// each destination file that already exists is first copied into a mirror of the
			// destination path under BackupDir. Destination attributes are set to Normal before
			// and after each copy, because File.Copy with overwrite cannot replace a read-only
			// file.
			try {
				//コピー先のディレクトリがなければ作成する
				if (!Directory.Exists(destDirName)) {
					Directory.CreateDirectory(destDirName);
					//属性もコピー
					File.SetAttributes(destDirName, File.GetAttributes(sourceDirName));
				}

				// A trailing separator is added so that the plain string joins below form valid
				// file paths.
				if (destDirName[destDirName.Length - 1] != Path.DirectorySeparatorChar)
					destDirName = destDirName + Path.DirectorySeparatorChar;

				foreach (string file in Directory.GetFiles(sourceDirName)) {
					if (BackupDir != "") {
						if (File.Exists(destDirName + Path.GetFileName(file))) {
							// The mirror path removes the drive prefix. For example, C:\drs\win3\
							// becomes <BackupDir>\\drs\win3\.
							string pastPath = BackupDir + "\\" + destDirName.ToLower().Replace("c:", "").Replace("d:", "");
							if (!Directory.Exists(pastPath)) {
								Directory.CreateDirectory(pastPath);
								File.SetAttributes(pastPath, File.GetAttributes(sourceDirName));
							}
							log.Info(destDirName + Path.GetFileName(file) + " → " + pastPath + "\\" + Path.GetFileName(file), "退避", "", "");
							File.Copy(destDirName + Path.GetFileName(file), pastPath + "\\" + Path.GetFileName(file), true);
						}
					}
					if (File.Exists(destDirName + Path.GetFileName(file))) {
						File.SetAttributes(destDirName + Path.GetFileName(file), FileAttributes.Normal);
					}
					log.Info(file + " → " + destDirName + Path.GetFileName(file), "copy", "", "");
					File.Copy(file, destDirName + Path.GetFileName(file), true);
					if (File.Exists(destDirName + Path.GetFileName(file))) {
						File.SetAttributes(destDirName + Path.GetFileName(file), FileAttributes.Normal);
					}
					
				}
				foreach (string dir in Directory.GetDirectories(sourceDirName)) {
					// Each subfolder keeps the same BackupDir, so backups mirror the whole tree.
					CopyDirectory(dir, destDirName + Path.GetFileName(dir), log, BackupDir);
				}
			}
			catch (Exception) {
				throw;
			}
		}
		
		/// <summary>
		/// Filetblにspecificの文字列があるか判定
		/// </summary>
		/// <param name="filetbl"></param>
		/// <param name="searchWord"></param>
		/// <returns></returns>
		private bool checkFiletbl(string filetbl, string searchWord)
		{
			// Matching is a case-insensitive substring test on each line and stops at the first
			// hit. Any exception, including a missing file, is swallowed, and the result is false.
			bool isFind = false;
			try {
				using (StreamReader sr = new StreamReader(filetbl, Encoding.GetEncoding("Shift-JIS"))) {
					while (sr.Peek() >= 0) {
						isFind = sr.ReadLine().ToLower().Contains(searchWord.ToLower());
						if (isFind)
							break;
					}
					sr.Close();
					sr.Dispose();
				}
			}
			catch (Exception) {
			}
			return isFind;
		}
		/// <summary>
		/// File.tblに追加（\drs\dbf\*.dbfと\ODBC\*.dbfの間に挿入)
		/// </summary>
		/// <param name="filetbl"></param>
		/// <param name="addLists"></param>
		/// <returns></returns>
		private bool addFiletbl(string filetbl, string[] addLists, bool isAddBefore = true)
		{
			// Splits the file at the first line containing \drs\dbf\*.dbf or \odbc\*.dbf. Lines
			// before it form the head s, and that line and all later lines form the tail e. The
			// new lines are inserted between head and tail, or appended after the tail when
			// isAddBefore is false.
			bool isAdd = false;
			try {
				string s = "";
				string e = "";
				bool isDbfDir = false;
				
				
				using (StreamReader sr = new StreamReader(filetbl, Encoding.GetEncoding("Shift-JIS"))) {
					while (sr.Peek() >= 0) {
						string line = sr.ReadLine();
						if (!isDbfDir) {
							if (line.ToLower().Contains(@"\drs\dbf\*.dbf"))
								isDbfDir = true;
							if (line.ToLower().Contains(@"\odbc\*.dbf"))
								isDbfDir = true;
						}
						if (isDbfDir) {
							e += line + "\r\n";
						} else {
							s += line + "\r\n";
						}
					}
					
					sr.Close();
					sr.Dispose();
				}
				
				// The file is left untouched and false is returned when no marker line exists (e
				// is empty) or the marker is on the first line (s is empty). For example, with
				// lines A, "x\drs\dbf\*.dbf", B and the added line N, the file becomes A, N, an
				// empty line, x\drs\dbf\*.dbf, B.
				if (s != "" && e != "") {
					string ss = s;
					
					if (isAddBefore) {
						foreach (var d in addLists) {
							ss += d + "\r\n";
						}
						ss += "\r\n" + e;
					} else {
						ss += "\r\n" + e + "\r\n";
						foreach (var d in addLists) {
							ss += d + "\r\n";
						}
					}
					using (StreamWriter sw = new StreamWriter(filetbl, false, Encoding.GetEncoding("shift_jis"))) {
						sw.Write(ss);
					}
					isAdd = true;
				}
			}
			catch (Exception) {
				throw;
			}
			return isAdd;
		}
		/// <summary>
		/// File.tblからtargetStringを含む行を削除する
		/// </summary>
		/// <param name="filetbl"></param>
		/// <param name="targetString"></param>
		/// <returns></returns>
		private bool delFiletbl(string filetbl, string targetString)
		{
			// Keeps every line that does not contain targetString, comparing case-insensitively
			// after trimming both. If no line is left, for example when the file is empty or
			// targetString is empty, the file is not rewritten and false is returned.
			bool isReturn = false;
			try {
				string s = "";
				using (StreamReader sr = new StreamReader(filetbl, Encoding.GetEncoding("Shift-JIS"))) {
					while (sr.Peek() >= 0) {
						string line = sr.ReadLine();
						if (!line.Trim().ToLower().Contains(targetString.Trim().ToLower())) {
							s += line + "\r\n";
						}
					}
					sr.Close();
					sr.Dispose();
				}
				
				if (s != "") {
					
					using (StreamWriter sw = new StreamWriter(filetbl, false, Encoding.GetEncoding("shift_jis"))) {
						sw.Write(s);
					}
					isReturn = true;
				}
			}
			catch (Exception) {
				throw;
			}
			return isReturn;
		}
		/// <summary>
		/// コピー先がUNCの場合、ローカルで扱うためにドライブレターで表記
		/// </summary>
		/// <param name="UNC"></param>
		/// <param name="pc"></param>
		/// <returns></returns>
		private string changeUNC2FullPath(string UNC,string pc)
		{
			// Turns \\PC\share\path into a local drive path, so that a process started on that PC
			// can resolve it. For example, \\PC1\c$\drs\x.bat with pc "pc1" gives c:\drs\x.bat.
			// The result is lower-cased.
			string FullPath = "";
			try {
				//変換元がドライブレター表記ならば変換しない
				// (nor any other local path, not a UNC name: on Mono a local path has no drive)
				if (UNC.Contains(":\\") || !UNC.StartsWith("\\\\")) {
					return UNC;
				}
				
				string smb = UNC.ToLower().Replace("\\\\" + pc.ToLower() + "\\","");
				
				//デフォルト ----> c ... ドライブ
				//C$ -----------> c$ ... 共有名
				if (smb.Contains("c\\") || smb.Contains("c$\\")) {
					FullPath = smb.Replace("c\\", "c:\\").Replace("c$\\", "c:\\");
					return FullPath;
				}
				// A share without a drive-letter name is located by checking whether the parent
				// folder exists under \\pc\c\ and then \\pc\c$\. The same test follows for d and
				// d$.
				string checkPath = System.IO.Path.GetDirectoryName(@"\\" + pc + @"\c\" + smb);
				if (System.IO.Directory.Exists(checkPath)) {
					FullPath = @"c:\" + smb;
					return FullPath;
				}
				checkPath = checkPath.Replace(@"\c\",@"\c$\");
				if (System.IO.Directory.Exists(checkPath)) {
					FullPath = @"c:\" + smb;
					return FullPath;
				}
				//デフォルト ----> d ... ドライブ
				//D$ -----------> d$ ... 共有名
				if (smb.Contains("d\\") || smb.Contains("d$\\")) {
					FullPath = smb.Replace("d\\", "d:\\").Replace("d$\\", "d:\\");
					return FullPath;
				}
				checkPath = System.IO.Path.GetDirectoryName(@"\\" + pc + @"\d\" + smb);
				if (System.IO.Directory.Exists(checkPath)) {
					FullPath = @"d:\" + smb;
					return FullPath;
				}
				checkPath = checkPath.Replace(@"\d\",@"\d$\");
				if (System.IO.Directory.Exists(checkPath)) {
					FullPath = @"d:\" + smb;
					return FullPath;
				}
				
			}
			catch (Exception) {
				throw;
			}
			// An empty string is returned when no drive prefix or share probe matched.
			return FullPath;
		}
		/// <summary>
		/// テンポラリファイル削除
		/// </summary>
		/// <param name="DrsDir"></param>
		private void deleteTempFiles(string DrsDir)
		{
			//テンポラリファイル削除
			try {
				// Deletes files whose names start with "$" in dbf and then in win3. A file that
				// cannot be deleted is skipped. If the dbf folder is missing, GetFiles throws into
				// the outer catch, so win3 is not cleaned either.
				foreach (string file in Directory.GetFiles(DrsDir + "\\dbf", "$*.*")) {
					try {
						File.Delete(file);
					}
					catch { }
				}
				
				foreach (string file in Directory.GetFiles(DrsDir + "\\win3", "$*.*")) {
					try {
						File.Delete(file);
					}
					catch { }
				}
			}
			catch { }
		}
		/// <summary>
		/// DBMANの起動
		/// </summary>
		private void ExecDBMAN()
		{
			// DBMAN32 is started only when no process with that name is running. The current
			// directory is set first, so the program finds its files in win3.
			try {
				//win3\DBMAN32.exeで手順説明書\config.iniを作成する
				if (!comfn.checkProcessesByName("DBMAN32")) {
					lblMsg.Text = "[DBMAN起動]";
					Application.DoEvents();
					_Logger.Info(_DrsDir + "\\win3\\DBMAN32.exe", "起動", "", "");
					Environment.CurrentDirectory = _DrsDir + "\\win3\\";
					// Waits at most 10 seconds and does not kill DBMAN32 if it is still running.
					// The name is spelt as the log line and execDBMAN_M spell it (its case counts on Mono).
					Process.Start(_DrsDir + "\\win3\\DBMAN32.exe").WaitForExit(10000);
				}
			}
			catch (Exception) {
				throw;
			}
		}
		/// <summary>
		/// M16でコマンド実行
		/// </summary>
		/// <param name="cmdFile"></param>
		/// <param name="waittime"></param>
		/// <returns></returns>
		private bool ExecM16Uti32(string cmdFile,int waittime = 0)
		{
			// With waittime 0 the wait has no time limit. Otherwise the method waits waittime
			// seconds and then kills every process named M16UTI32, whether or not it has already
			// exited. The result is always true; failures throw instead.
			bool isExec = false;
			try {
				
				_Logger.Info(_DrsDir + "\\win3\\M16UTI32.exe /e " + cmdFile, "実行", "", "");
				// Path.GetFullPath below resolves a relative cmdFile against this new current
				// directory. For example, "a.cmd" becomes <DrsDir>\win3\a.cmd.
				Environment.CurrentDirectory = _DrsDir + "\\win3\\";
				// The command file as a full path: the same on Windows; on Mono it has slashes, as
				// Mono parses the argument string like a shell, where a backslash escapes.
				Process proc = Process.Start(_DrsDir + "\\win3\\M16UTI32.exe", " /e " + Path.GetFullPath(cmdFile));
				if (waittime == 0) {
					proc.WaitForExit();
				} else {
					proc.WaitForExit(1000 * waittime);
					
					comfn.killProcess("M16UTI32");
				}
				isExec = true;
			}
			catch (Exception) {
				throw;
			}
			return isExec;
		}
		/// <summary>
		/// レジストリからドライブを取得
		/// </summary>
		/// <returns></returns>
		public static string getDrsDir()
		{
			// Returns an empty string when the registry key is absent. Otherwise the tool folder
			// suffix is removed from FileDir. For example, D:\drs\BRAINSファイル更新 becomes D:\drs.
			string res = "";
			RegistryKey regKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(@"Software\jaltebex\BRAINSファイル更新");
			if (regKey != null) {
				res = ((string)regKey.GetValue("FileDir")).Replace(@"\BRAINSファイル更新","");
			}
			return res;
		}
		/// <summary>
		/// サーバ判定
		///   file.tblがUNC表記ならば false
		/// </summary>
		/// <param name="DrsDir"></param>
		/// <returns></returns>
		private bool isServer(string DrsDir)
		{
			// A PC counts as a server when its file.tbl contains no "\\" anywhere, meaning that no
			// UNC path is present. A missing file.tbl gives false.
			bool isServer = false;
			try {
				string filetbl = DrsDir + @"\win3\" + "file.tbl";
				if (File.Exists(filetbl)) {
					using (StreamReader sr = new StreamReader(filetbl, Encoding.GetEncoding("shift_jis"))) {
						if (!sr.ReadToEnd().Contains("\\\\")) {
							isServer = true;
						}
						sr.Close();
					}
				}
			}
			catch (Exception) {
				throw;
			}
			
			return isServer;
		}
		/// <summary>
		/// 再帰的なディレクトリの丸ごと削除
		/// </summary>
		/// <param name="dir"></param>
		public static void DeleteDirectory(string dir)
		{
			//DirectoryInfoオブジェクトの作成
			DirectoryInfo di = new DirectoryInfo(dir);
			//フォルダ以下のすべてのファイル、フォルダの属性を削除
			RemoveReadonlyAttribute(di);
			//フォルダを根こそぎ削除
			di.Delete(true);
		}
		/// <summary>
		/// ファイル、フォルダの属性を削除する
		/// </summary>
		/// <param name="dirInfo">ファイルやディレクトリの情報が入ったオブジェクト</param>
		public static void RemoveReadonlyAttribute(DirectoryInfo dirInfo)
		{
			//ディレクトリの属性を削除
			if ((dirInfo.Attributes & FileAttributes.ReadOnly) == FileAttributes.ReadOnly)
			{
				// When ReadOnly is set, the whole attribute set is replaced with Normal, which
				// also clears any other flags. This lets di.Delete(true) in DeleteDirectory remove
				// the tree.
				dirInfo.Attributes = FileAttributes.Normal;
			}
			//ディレクトリ内のすべてのファイルの読み取り専用属性を削除
			foreach (FileInfo fi in dirInfo.GetFiles())
			{
				if ((fi.Attributes & FileAttributes.ReadOnly) == FileAttributes.ReadOnly)
				{
					fi.Attributes = FileAttributes.Normal;
				}
			}
			//再帰を使って、ディレクトリ内のすべてのディレクトリを調べる
			foreach (DirectoryInfo di in dirInfo.GetDirectories())
			{
				// The method recurses into every subfolder, so read-only entries at any depth are
				// cleared.
				RemoveReadonlyAttribute(di);
			}
		}
		/// <summary>
		/// DBMAN起動（実行）
		/// </summary>
		/// <returns></returns>
		private bool execDBMAN_M()
		{
			// Any running DBMAN32 is killed, and the method waits 10 seconds. It then starts
			// DBMAN32 /M and polls dbg.txt once a second for up to 300 seconds, until the text
			// "dbman32.exe:" appears. After that, DBMAN32 is killed again. If a DBMAN32 process is
			// still present after the first wait, nothing is started, but the result is still
			// true.
			bool res = false;
			
			try {
				comfn.killProcess("DBMAN32");
				System.Threading.Thread.Sleep(10000);
				
				if (!comfn.checkProcessesByName("DBMAN32")) {
					string oraLog = _DrsDir + @"\win3\dbg.txt";
					try {
						_Logger.Info(oraLog, "削除", "", "");
						// The old dbg.txt is removed so that its contents cannot end the polling
						// loop early. A failure to delete is logged but does not stop the run.
						File.Delete(oraLog);
					}
					catch (Exception ex) {
						_Logger.Error(ex.Message, "削除", "", "");
					}
					
					string exe = _DrsDir + @"\win3\DBMAN32.exe";
					string cmd = exe + " /M";
					lblMsg.Text = cmd;
					Application.DoEvents();
					_Logger.Info(cmd, "起動", "", "");
					Environment.CurrentDirectory = _DrsDir + "\\win3\\";
					Process.Start(exe, " /M");

					int limit = 300;
					for (int i = 0; i < limit; i++) {
						lblMsg.Text = cmd + " - DBMAN強制終了まであと" + (limit - i) + "秒" ;
						Application.DoEvents();
						Thread.Sleep(1000);
						if (File.Exists(oraLog)) {
							try {
								using (StreamReader sr = new StreamReader(oraLog, System.Text.Encoding.GetEncoding("Shift-JIS"))) {
									if (sr.ReadToEnd().Trim().ToLower().Contains("dbman32.exe:")) {
										_Logger.Info("dbg.txtに「dbman32.exe:」あり", "DBMAN終了", "", "");
										lblMsg.Text =   cmd + " - 終了";
										Application.DoEvents();
										Thread.Sleep(3000);
										break;
									}
								}
							}
							catch{}
						}
					}

					// DBMAN終了
					comfn.killProcess("DBMAN32");
				}
				
				res = true;
			}
			catch (Exception) {
				throw;
			}
			
			return res;
		}
		/// <summary>
		/// テーブルが存在するかチェック
		/// </summary>
		/// <param name="ConnectionString"></param>
		/// <param name="TableName"></param>
		/// <returns></returns>
		private bool isExistsTable(string ConnectionString,string TableName)
		{
			// Opening the connection or reading the schema can throw, and the exception reaches
			// the caller. Single quotes in the name are doubled for the DataTable filter, so O'X
			// becomes O''X. A null name is matched as an empty name.
			bool res = false;
			using (OleDbConnection cn = new OleDbConnection())
			{
				cn.ConnectionString = ConnectionString;
				cn.Open();
			    if (cn.GetOleDbSchemaTable(OleDbSchemaGuid.Tables,new object [] { null, null, null, "TABLE" }).Select("TABLE_NAME='" + (TableName ?? "").Replace("'", "''") + "'").Length != 0) {
					res = true;
			    } else {
			    	res = false;
			    }
			    cn.Close();
			}
			
			return res;
		}
		/// <summary>
		/// リモートバッチ実行
		/// </summary>
		/// <param name="bat"></param>
		private void ExecBatFile(string bat)
		{
			// The batch runs with the RunAs verb, from its own folder. This thread sleeps a fixed
			// 90 seconds, then kills every REGSVR32 process, and then waits with no limit for the
			// batch to exit. The UI is not repainted during these waits.
			try {
				Directory.SetCurrentDirectory(Path.GetDirectoryName(bat));
				
				Process myProcess = new Process {
					StartInfo = { FileName = bat, Verb = "RunAs" },
					SynchronizingObject = this
				};
				
				myProcess.Start();
				Thread.Sleep(90*1000);
				// Regsvr32を殺す
				comfn.killProcess("REGSVR32");
				myProcess.WaitForExit();
			}
			catch (Exception) {
				throw;
			}
		}
		/// <summary>
		/// チェックファイル(RemoteBatExecuter.exe)の代わり
		/// </summary>
		/// <param name="m"></param>
		/// <param name="batchFile"></param>
		private void ExecBatFile2(PcList m,string batchFile)
		{
			// Copies the Tool folder and one shortcut into the PC's win3 folder. It then runs
			// batchFile on the PC through WMIC, using a helper executable in win3, and waits up to
			// 120 seconds for the helper's .chk file. On success the helper's day logs are copied
			// into _Logger. Otherwise the method throws.
			string belsadexRemoteBatExecute = _DrsDir + @"\win3\bellaTec.exe";
			// bellaTec.chk, which bellaTec.exe writes beside itself (spelt as it is: a file name's
			// case counts on Mono).
			string chk = Path.ChangeExtension(belsadexRemoteBatExecute, ".chk");
			_Logger.Info(new string('-',100), "", "", "");
			_Logger.Info("> レジストリバッチ実行 " + batchFile, "", "", "");
			
			// Toolファイルをwin3フォルダにコピー
			string fromTool = _AppPath + @"\Tool";
			string toTool = _DrsDir + @"\win3";
			if (Directory.Exists(fromTool)) {
				lblMsg.Text = "Toolファイルをコピー中...";
				Application.DoEvents();
				// Files that win3 already holds are backed up under _BackupDir before Tool
				// overwrites them.
				CopyDirectory(fromTool, toTool, _Logger, _BackupDir);
				lblMsg.Text = "";
				Application.DoEvents();
			}
			
			// "ﾏﾙﾁﾒﾃﾞｨｱ患者登録 ｶﾙﾃ記入(nb8sc).lnk" をwin3フォルダにコピー
			string fromSc = _AppPath + @"\drs\drs\win3\ﾏﾙﾁﾒﾃﾞｨｱ患者登録 ｶﾙﾃ記入(nb8sc).lnk";
			string toSc = _DrsDir + @"\win3\ﾏﾙﾁﾒﾃﾞｨｱ患者登録 ｶﾙﾃ記入(nb8sc).lnk";
			if (File.Exists(fromSc)) {
				lblMsg.Text = "cショートカットファイルをコピー中...";
				Application.DoEvents();
				_Logger.Info("[copy]" + fromSc + " → " + toSc, "", "", "");
				File.Copy(fromSc, toSc, true);
			}
			
			lblMsg.Text = "レジストリバッチ実行中... " + batchFile;
			Application.DoEvents();
				// The helper must exist at the path derived from _DrsDir. Without it the method
				// throws before WMIC is run.
				if (!File.Exists(belsadexRemoteBatExecute)) {
					_Logger.Error("ファイルが存在しません " + belsadexRemoteBatExecute, "", "", "");
					throw new FormatException("ファイルが存在しません" + belsadexRemoteBatExecute);
				}
				
				//前回のログが残っていると実行終了と判定されてしまうので前回のログが有ればチェックファイルを削除する
				if(File.Exists(chk)){
					try {
						File.Delete(chk);
					} catch {}
				}
				batchFile = changeUNC2FullPath(batchFile,m.PC);
				belsadexRemoteBatExecute = changeUNC2FullPath(belsadexRemoteBatExecute,m.PC);
				try {
					string user = "";
					if (m.User != "" && m.Password != "") {
						user = " /user:\"" + m.User + "\" /password:\"" + m.Password + "\"";
					}
					
					/* WMICコマンドで指定したディスク上にある指定したバッチを実行する<br />
					 * TOOLの中のbellaTec.exe(GMC2)は、指定したバッチファイルをクライアントで実行した際に使用し、<br />
					 * WMICコマンドは、PC上に大元のBATファイルがない場合に実行していたWindowsの標準付属のコマンドです。<br />
					 * <br />
					 * BAT実行完了を検知できないのでbellaTec.exeを利用する
					 */
					
					//リモート実行
					string batch = "/NODE:" + m.IP + user + " process call create \"" + belsadexRemoteBatExecute + " file=" + batchFile + "\"";
						
					// The password is masked in the logged command line. The real arguments below
					// still carry it.
					_Logger.Info("WMIC " + batch.Replace(" /password:\"" + m.Password + "\"", " /password:\"****\""),"実行","","");
					Process p = new Process();
					p.StartInfo.FileName = "WMIC";
					p.StartInfo.CreateNoWindow = true;
					p.StartInfo.Arguments = batch;
					// The runas verb is set only when the OS version number is 6.0 or higher.
					if (comfn.ToNumber(comfn.getOSver()) >= 6.0) {
						p.StartInfo.Verb = "runas";
					}
					p.Start();
					p.WaitForExit();
					p.Close();
					
					// The .chk file is checked at the original _DrsDir path, once a second, for up
					// to 120 seconds after WMIC returns.
					int limit = 0; 
					do {
						System.Threading.Thread.Sleep(1000);
						limit++;
					} while (!File.Exists(chk) && limit < 120);
				}
				catch (Exception) {
					throw;
				}
				
				if (File.Exists(chk)) {
					// The helper's logs are looked up by today's date. A missing log just adds an
					// empty line to _Logger.
					string mainlog = _DrsDir + @"\win3\bellaTec_" + DateTime.Now.ToString("yyyyMMdd") + ".log";
					string msg_res = "";
					if (File.Exists(mainlog)) {
						using(StreamReader sr = new StreamReader(mainlog,System.Text.Encoding.GetEncoding("Shift-JIS"))){
							msg_res = sr.ReadToEnd().Trim();
							sr.Close();
							sr.Dispose();
						}
					}
					_Logger.Info(msg_res, "", "", "");
					
					string shortcutlog = _DrsDir + @"\win3\bellaTec_scショートカット_" + DateTime.Now.ToString("yyyyMMdd") + ".log";
					string msg_sc = "";
					if (File.Exists(shortcutlog)) {
						using(StreamReader sr = new StreamReader(shortcutlog,System.Text.Encoding.GetEncoding("Shift-JIS"))){
							msg_sc = sr.ReadToEnd().Trim();
							sr.Close();
							sr.Dispose();
						}
					}
					_Logger.Info(msg_sc, "", "", "");
					
						
					_Logger.Info(chk, "OK", "", "");
					return;
				}
				// A missing .chk file after the wait is treated as failure, and the method throws
				// to the caller.
				_Logger.Error("レジストリバッチ実行失敗（チェックファイルなし）" + chk, "", "", "");
				throw new FormatException("レジストリバッチ実行失敗");
		}
		#endregion
		
		void chkSchemaUpdateUseSQL_CheckedChanged(object sender, EventArgs e)
		{
			// The checkbox text turns red while SQL schema update is selected.
			this.chkSchemaUpdateUseSQL.ForeColor = Color.Black;
			if (this.chkSchemaUpdateUseSQL.Checked) {
				this.chkSchemaUpdateUseSQL.ForeColor = Color.IndianRed;
			}
		}
		void chkSchemaUpdateUseSQL8sbl_CheckedChanged(object sender, EventArgs e)
		{
			this.chkSchemaUpdateUseSQL8sbl.ForeColor = Color.Black;
			if (this.chkSchemaUpdateUseSQL8sbl.Checked) {
				this.chkSchemaUpdateUseSQL8sbl.ForeColor = Color.IndianRed;
			}
			
			// CSV-import-only is cleared and disabled first. It is re-enabled only when the SQL
			// update is checked and chkMdealNotUse is not checked, and it always ends unchecked.
			this.chkMdealCsvImportOnly.Checked = false;
			this.chkMdealCsvImportOnly.Enabled = false;
			if (!this.chkMdealNotUse.Checked && this.chkSchemaUpdateUseSQL8sbl.Checked) {
				this.chkMdealCsvImportOnly.Checked = false;
				this.chkMdealCsvImportOnly.Enabled = true;
			}
		}
	}
}
