/*
 * Runs the "8SBL M16" migration from a button click and holds helper routines that work on the DRS
 * data folders, drs.ini and file.tbl. The click handler checks the server DRS folder, picks an
 * unused backup folder, saves three win3 settings files, then runs numbered steps in a fixed
 * order. Each step logs its heading with the shared _StepCounter, and a step that returns false
 * ends the run. Mdeal_Ext drives the external DBMAN32 and m16uti32 tools through prepared splist
 * and script files, then reads their .scm and .log output to decide what to do and to fill the
 * log. The helpers read _DrsDir, _ServerDrsDir, _BackupDir and _Logger directly, so the handler
 * sets these fields before calling any of them.
 */
using System;
using System.Data;
using System.Text;
using System.Windows.Forms;
using System.IO;
using System.Diagnostics;
using System.Data.OleDb;
using System.DirectoryServices;
using System.Management;
using Utility;

namespace Brains8sc移行ツール
{
	public partial class MainForm : System.Windows.Forms.Form
	{
		/// <summary>
		/// Any exception is logged, shown as a warning and leaves the form open. The finally block
		/// restores the cursor and re-enables TabControl1 on every exit, including the early
		/// returns inside the try.
		/// </summary>
		private void btnExec8sbM161st_Click(object sender, System.EventArgs e)
		{
			try
			{
				_DrsDir = txtDrsDir.Text.Trim();
				_ServerDrsDir = txt8sblM161st_ServerDrsDir.Text.Trim();
				// Only the server folder is checked before anything is written; the local win3
				// files are read without a check, so a missing one raises an exception from
				// File.Copy below.
				if (!Directory.Exists(_ServerDrsDir))
				{
					MessageBox.Show(_ServerDrsDir + "が存在しません。", this.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning);
					txt8sblM161st_ServerDrsDir.Focus();
					return;
				}

				//Backupフォルダ
				_BackupDir = txtBackupDir.Text.Trim() + "\\8sblM161st";
				if (!Directory.Exists(_BackupDir))
				{
					Directory.CreateDirectory(_BackupDir);
				}
				else
				{
					// With a backup root of D:\bk, if D:\bk\8sblM161st exists the loop tries
					// 8sblM161st_01, then _02 and so on, and keeps the first name that does not
					// exist. That folder is created later by the CreateDirectory calls made for
					// each copy target.
					int i = 0;
					while (Directory.Exists(_BackupDir))
					{
						i++;
						_BackupDir = txtBackupDir.Text.Trim() + "\\8sblM161st_" + i.ToString("00");
					}
				}


				//確認
				if (MessageBox.Show("実行します。よろしいですか？", this.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) != DialogResult.Yes)
				{
					return;
				}

				// All work runs on the UI thread, so the tabs are disabled and DoEvents is called
				// to let the label repaint between the long steps.
				Cursor.Current = Cursors.WaitCursor;
				lblMsg.Text = "";
				Application.DoEvents();
				TabControl1.Enabled = false;
				//ログ
				_Logger = new Utility.Log(txtLogDir.Text.Trim(), Application.ProductName + "_8sblM161st");
				_Logger.Info(new string('-', 100));
				_Logger.Info("");
				_Logger.Info("8SBL M16");
				_Logger.Info("");
				_Logger.Info("コンピュータ名: " + Utility.comfn.getPcName());
				_Logger.Info("DRSフォルダ: " + _DrsDir);
				_Logger.Info("ログフォルダ: " + txtLogDir.Text.Trim());
				_Logger.Info("退避先フォルダ: " + txtBackupDir.Text.Trim());
				_Logger.Info("サーバDRSフォルダ: " + _ServerDrsDir);
				_Logger.Info("接続情報: " + _ConnectionString);
				_Logger.Info(new string('-', 100));


				//win3フォルダの下の設定ファイルを退避
				string[] files = new string[]{
					"file.tbl",
					"position.ini",
					"drs.ini",
				};
				foreach (string path in files)
				{
					string from = _DrsDir + "\\win3\\" + path;
					// The source path is kept under a per-PC folder with its drive colon removed.
					// For example, C:\DRS\win3\drs.ini becomes <backup>\<pc
					// name>\C\DRS\win3\drs.ini, so backups from several PCs cannot collide.
					string to = _BackupDir + "\\" + Utility.comfn.getPcName() + "\\" + from.Replace(":", "");
					if (!Directory.Exists(Path.GetDirectoryName(to))) Directory.CreateDirectory(Path.GetDirectoryName(to));
					lblMsg.Text = "[退避]" + from + " → " + to;
					Application.DoEvents();
					_Logger.Info("[退避]" + from + " → " + to);
					File.Copy(from, to, true);
				}


				//[クライアント]
				//  drs.iniに行を追加
				//  scschemaupdate
				//  ErrContinue=1
				//  ExecuteCheckNum=0
				//  OdbcKbn=1(Brains.iniの値)
				//  ExecExmdcont=0
				//  ExmdcontSize=0

				//ステップ更新
				_StepCounter = 0;
				// The counter is reset and then incremented before each step, so the step methods
				// log numbered headings; Mdeal_Ext, for example, reads it as 2.
				_StepCounter++;
				if (!addDrsIni()) return;

				//
				//[サーバ]
				//  Mdeal拡張
				//  
				_StepCounter++;
				// Mdeal_Ext returns nothing. Its own early exits (no extension needed, a support
				// file missing) let the run go on to the schema update, and only an exception
				// stops the run here.
				Mdeal_Ext();
				_StepCounter++;
				if (!execSCSchemaUpdate(false)) return;

				_StepCounter++;
				if (!execUpdateFileCopy("8sbl", null)) return;

				_StepCounter++;
				if (!execShortcuts(comfn.getPcName())) return;

				//
				lblMsg.Text = "";
				Application.DoEvents();
				_Logger.Info("完了");
				StringBuilder sb = new StringBuilder();
				sb.Append("[8SBL M16]は完了しました。").Append("\r\n");
				sb.Append("ログを確認してください。").Append("\r\n");
				sb.Append("終了します。").Append("\r\n");
				MessageBox.Show(sb.ToString(), this.Text, MessageBoxButtons.OK, MessageBoxIcon.Information);

				//ログ(クライアント分をコピーして表示)
				_Logger.Copy(_DrsDir + _clientlogfileName);
				_Logger.Open();

				//終了
				this.Close();
				// After this the handler returns, but the finally block still runs and touches
				// lblMsg and TabControl1.
				this.Dispose();
				return;

			}
			catch (Exception ex)
			{
				// _Logger can still be null when the failure happened before it was created, for
				// example while the backup folder name was being chosen.
				if (_Logger != null) _Logger.Error(ex);
				MessageBox.Show(ex.Message, this.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning);
			}
			finally
			{
				Cursor.Current = Cursors.Default;
				lblMsg.Text = "";
				Application.DoEvents();
				TabControl1.Enabled = true;
			}
		}
		//--
		private bool xxxexec_chgmemo()
		{
			//サーバ、クライアント同じ処理
			bool rtn = true;

			try
			{
				_Logger.Info("-----  chgmemo.exe  -----");
				// This local variable hides the field. getDrsDir() is used when it gives a folder,
				// and the field's folder is used otherwise.
				string _DrsDir = getDrsDir();
				if (_DrsDir == "") _DrsDir = this._DrsDir;
				string chgmemofile = _DrsDir + "\\dbf\\chgmemo.exe";
				string memobackfile = _DrsDir + "\\dbf\\memo.dbf";
				string chgmemofile_512 = _AppPath + "\\SchemaUpdate\\dbf\\chgmemo.exe";
				// chgmemo.exe is placed in the field's DRS folder, but the existence check and the
				// run below use the local folder, so the two can differ when getDrsDir() returns a
				// path.
				string chgmemofile2 = this._DrsDir + "\\dbf\\chgmemo.exe";
				//chgmemo.exeがない場合は置く
				if (!File.Exists(chgmemofile2) && File.Exists(chgmemofile_512))
				{
					lblMsg.Text = "[copy] " + chgmemofile_512 + " → " + chgmemofile2;
					Application.DoEvents();
					_Logger.Info(chgmemofile_512 + " → " + chgmemofile2, "copy");
					File.Copy(chgmemofile_512, chgmemofile2, true);
				}


				//chgmemo.exe
				if (File.Exists(chgmemofile))
				{
					//退避フォルダ
					if (!Directory.Exists(this._BackupDir + "\\dbf")) Directory.CreateDirectory(this._BackupDir + "\\dbf");

					//メモマスタ
					if (File.Exists(memobackfile))
					{
						string memobackup = this._BackupDir + "\\dbf\\memo.dbf";
						lblMsg.Text = "[退避] " + memobackfile + " → " + memobackup;
						Application.DoEvents();
						_Logger.Info(memobackfile + " → " + memobackup, "退避");
						File.Copy(memobackfile, memobackup, true);
					}
					// The memo.dbf write time is taken before and after the run so the log can say
					// whether the tool changed the file. If memo.dbf is missing, both reads return
					// the same placeholder time from File.GetLastWriteTime and "not changed" is
					// logged.
					DateTime bf = File.GetLastWriteTime(memobackfile);

					//実行
					_Logger.Info(chgmemofile, "実行");
					Environment.CurrentDirectory = Path.GetDirectoryName(chgmemofile) + @"\";
					// The tool is started with its own folder as the current directory.
					// WaitForExit waits at most 60 seconds and does not stop the process if it
					// runs longer.
					System.Diagnostics.Process.Start(chgmemofile).WaitForExit(60000);
					Environment.CurrentDirectory = this._DrsDir + @"\win3\";
					// The current directory is then set to the field's win3 folder, not restored
					// to its earlier value.
					DateTime af = File.GetLastWriteTime(memobackfile);

					//結果
					if (bf != af)
					{
						_Logger.Info("変更されました。" + af.ToString(), "結果");
					}
					else
					{
						_Logger.Info("変更されませんでした。", "結果");
					}
				}
			}
			catch (Exception ex)
			{
				// This helper reports the error and returns false instead of rethrowing, unlike
				// most of the helpers below.
				rtn = false;
				_Logger.Error(ex);
				MessageBox.Show(ex.Message, this.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning);
				lblMsg.Text = "";
				Application.DoEvents();
			}

			return rtn;
		}
		//--
		private bool xxxcheck_CNTNTUPT()
		{
			//3型では、RG_CNTNT_DR_UPTにCNTNTUPTが存在しないかをチェック
			//(CNTNTUPTが存在しない場合は、scschemaupdateのチェック条件がFalse)
			//有の場合、ローカルPCのPCAppデータ更新にしたい
			bool rtn = true;
			try
			{
				string[] csvfiles = new string[]{
					"$M16Util_splist_comeh.txt",
					"$M16Util_splist_mdeal.txt",
					"$M16Util_splist_person.txt"
				};
				// Each splist file is refreshed from the SchemaUpdate template when one exists,
				// run through m16uti32, and judged by the .scm file it produces.
				foreach (string txt in csvfiles)
				{
					string txttemp = _AppPath + "\\SchemaUpdate\\win3\\" + txt;
					string txtsp = _DrsDir + "\\win3\\" + txt;

					if (File.Exists(txttemp))
					{
						lblMsg.Text = "[copy] " + txttemp + " → " + txtsp;
						Application.DoEvents();
						_Logger.Info(txttemp + " → " + txtsp, "copy");
						File.Copy(txttemp, txtsp, true);
					}

					//splistの置き換えで実行されるmdeal.scmを削除
					if (File.Exists(txtsp))
					{
						string wrk = "";
						using (StreamReader sr = new StreamReader(txtsp))
						{
							wrk = sr.ReadToEnd();
							sr.Close();
						}
						// Every "?" in the template becomes the local win3 path. The file is
						// written back in Shift_JIS.
						wrk = wrk.Replace("?", _DrsDir + "\\win3");
						_Logger.Info("? → " + _DrsDir + "\\win3", "置換");
						using (StreamWriter sw = new StreamWriter(txtsp, false, Encoding.GetEncoding("shift_jis")))
						{
							sw.Write(wrk);
							sw.Close();
						}

						//中に書いてあるので、どの名前でも問題ありません。
						string txtscm = "";
						// Each splist file is paired with the .scm file name that this method
						// deletes and reads back. Any other name leaves txtscm empty, and the
						// File.Exists check below then skips it.
						switch (txt)
						{
							case "$M16Util_splist_comeh.txt":
								txtscm = _DrsDir + "\\win3\\$comeh.scm";
								break;
							case "$M16Util_splist_mdeal.txt":
								txtscm = _DrsDir + "\\win3\\$mdeal.scm";
								break;
							case "$M16Util_splist_person.txt":
								txtscm = _DrsDir + "\\win3\\$person.scm";
								break;
						}
						if (File.Exists(txtscm))
						{
							// A failed delete is ignored on purpose; an old .scm left in place
							// would then be read as if it were new output.
							try
							{
								_Logger.Info(txtscm, "delete");
								File.Delete(txtscm);
							}
							catch
							{
							}
						}

						//splistコマンドを実行
						ExecDBMAN();
						// ExecDBMAN runs first on every pass, and DBMAN32 is killed once after the
						// loop.
						lblMsg.Text = "[splist] " + txtsp;
						Application.DoEvents();
						ExecM16Uti32(txtsp, 30);
						lblMsg.Text = "";
						Application.DoEvents();

						if (File.Exists(txtscm))
						{
							wrk = "";
							using (StreamReader sr = new StreamReader(txtscm))
							{
								wrk = sr.ReadToEnd();
								sr.Close();
							}
							// The result is true only while every .scm that was produced contains
							// CNTNTUPT, and the loop stops at the first one that does not. If no
							// .scm appears, the result stays true.
							rtn = wrk.Contains("CNTNTUPT");
							if (!rtn)
							{
								break;
							}
						}
					}
				}

				//2013/11/09 以下を追加
				Utility.comfn.killProcess("DBMAN32");
			}
			catch (Exception ex)
			{
				rtn = false;
				_Logger.Error(ex);
				MessageBox.Show(ex.Message, this.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning);
				lblMsg.Text = "";
				Application.DoEvents();
			}
			return rtn;

		}
		//--
		private void xxxBackupDBF()
		{
			try
			{
				// In M16 mode the listed dbf and index files are copied to the backup dbf folder
				// under upper-case names. Files that are missing are skipped without notice.
				if (optM16.Checked)
				{
					//カルテフォルダ以下のdbfファイルをバックアップ
					if (!Directory.Exists(this._BackupDir + "\\dbf")) Directory.CreateDirectory(this._BackupDir + "\\dbf");

					string _DrsDir = getDrsDir();
					if (_DrsDir == "") _DrsDir = this._DrsDir;
					string[] stxttrg = new string[]
					{
						"comeh.dbf",
						"cnum.ndx",  
						"cvisitp.ndx",  
						"person.dbf",  
						"pidnum.ndx",  
						"pini.ndx",  
						"pbirth.ndx",  
						"pkana.ndx",  
						"ptoa.ndx",  
						"mdeal.dbf",  
						"mdeal.ndx", 
						"mdeal2.ndx",  
					};
					foreach (string path in stxttrg)
					{
						string from = _DrsDir + @"\dbf\" + path;
						string to = this._BackupDir + @"\dbf\" + path.ToUpper();
						if (File.Exists(from))
						{
							lblMsg.Text = "[退避] " + from + " → " + to;
							Application.DoEvents();
							_Logger.Info(from + " → " + to, "退避");
							File.Copy(from, to, true);
						}
					}
				}

				// In Oracle mode each table is copied into a new dated table in the same schema
				// instead of being backed up as files.
				if (optOracle.Checked)
				{

					//Oracle接続
					using (OleDbConnection cnn = new OleDbConnection())
					{
						cnn.ConnectionString = "Provider=OraOLEDB.Oracle;Data Source=" + txtOraDrv.Text.Trim() + ";User ID=" + txtOraUid.Text.Trim() + ";PassWord=" + txtOraPwd.Text.Trim();
						cnn.Open();

						StringBuilder sb = new StringBuilder();
						string[] names = new string[]{
							"COMEH_DBF",
							"PERSON_DBF",
							"MDEAL_DBF",
						};
						foreach (string name in names)
						{
							int i = 0;
							string ex = "";
							bool ok = false;
							do
							{
								// i grows only when a CREATE fails. The first try has no suffix
								// and later tries add _01 to _09, so there are at most 10
								// attempts.
								if (i != 0) ex = "_" + i.ToString("00");
								sb.Length = 0;
								// For example, COMEH_DBF is copied to COMEH_DBF_<yyyyMMdd>. If
								// that name already exists, the next try uses
								// COMEH_DBF_<yyyyMMdd>_01.
								sb.Append("create table " + name + "_" + DateTime.Now.ToString("yyyyMMdd") + ex);
								sb.Append(" as select * from " + name);
								try
								{
									lblMsg.Text = "[退避] " + sb.ToString();
									Application.DoEvents();
									_Logger.Info(sb.ToString(), "退避");
									OleDbCommand com = cnn.CreateCommand();
									com.CommandText = sb.ToString();
									com.ExecuteNonQuery();
									com.Dispose();
									ok = true;
								}
								catch (Exception ex1)
								{
									// Failures are only logged. After 10 failed attempts the table
									// is left without a copy and no error is raised.
									_Logger.Info(ex1.Message, "退避");
									i += 1;
								}
							} while (!(ok) && i < 10);
						}

						cnn.Close();
					}
				}

			}
			catch (Exception)
			{
				throw;
			}

		}
		//--
		private void xxxdrsini_add_oracle()
		{
			try
			{
				string drsini = txtDrsDir.Text + @"\win3\drs.ini";
				string drsini_backup = _BackupDir + @"\win3\" + Path.GetFileName(drsini);

				Utility.IniFile ini = new IniFile(drsini);

				// The rewrite runs only when [scschemaupdate] OdbcKbn has no value, so running it
				// again with the key already set changes nothing.
				string scschemaupdate = ini.GetValue("scschemaupdate", "OdbcKbn", "");
				if (scschemaupdate == "")
				{
					//退避
					lblMsg.Text = "[退避] " + drsini + " → " + drsini_backup;
					Application.DoEvents();
					_Logger.Info(drsini + " → " + drsini_backup, "退避");
					File.Copy(drsini, drsini_backup, true);

					//scschemaupdateを移動
					string sInline = "";
					string sRestLine = "";
					bool restcoment = false;
					using (StreamReader sr = new StreamReader(drsini, Encoding.GetEncoding("shift_jis")))
					{
						// Lines before the ";drs.iniの管理設定" marker are kept in sInline with blank
						// lines removed. The marker line and every line after it, blank lines
						// included, go unchanged into sRestLine.
						while (sr.Peek() > -1)
						{
							string wrk = sr.ReadLine();
							if (wrk.ToLower().Contains(";drs.iniの管理設定"))
							{
								restcoment = true;
							}
							if (restcoment)
							{
								sRestLine += wrk + "\r\n";
							}
							else
							{
								if (wrk.Trim() != "") sInline += wrk + "\r\n";
							}
						}
						sr.Close();
					}

					//iniを書き込み
					using (StreamWriter sw = new StreamWriter(drsini, false, Encoding.GetEncoding("shift_jis")))
					{
						// The file is first written with only the leading part, so the keys added
						// below go ahead of the trailing block.
						sw.Write(sInline);
						sw.Close();
					}

					//2011/09/13 drs.iniに行を追加
					//[クライアント]
					//  scschemaupdate
					//  OdbcKbn=3
					//  ExecExmdcont=1
					//  ExmdcontSize=90

					ini.WriteValue("scschemaupdate", "OdbcKbn", "3");
					// Three keys are added through IniFile: OdbcKbn=3, ExecExmdcont=1 and
					// ExmdcontSize=90.
					_Logger.Info("[scschemaupdate]OdbcKbn=3", "追記");

					ini.WriteValue("scschemaupdate", "ExecExmdcont", "1");
					_Logger.Info("[scschemaupdate]ExecExmdcont=1", "追記");

					ini.WriteValue("scschemaupdate", "ExmdcontSize", "90");
					_Logger.Info("[scschemaupdate]ExmdcontSize=90", "追記");

					sInline = "";
					// The file is read again and the saved trailing block is appended after two
					// blank lines, which puts the management block back at the end.
					using (StreamReader sr = new StreamReader(drsini, Encoding.GetEncoding("shift_jis")))
					{
						sInline = sr.ReadToEnd();
						sr.Close();
					}

					using (StreamWriter sw = new StreamWriter(drsini, false, Encoding.GetEncoding("shift_jis")))
					{
						sw.Write(sInline + "\r\n\r\n" + sRestLine);
						sw.Close();
					}

				}
			}
			catch (Exception)
			{
				throw;
			}
		}
		//--
		private void btnPrev03_Click(object sender, System.EventArgs e)
		{
			TabControl1.SelectedTab = tabPage7sbM161st;
		}
		//--
		private void btnNext03_Click(object sender, System.EventArgs e)
		{
			TabControl1.SelectedTab = tabPageClientUpdate;
		}
		//--
		private void Mdeal_Ext()
		{

			_Logger.Info(new string('-', 100));
			_Logger.Info(_StepCounter.ToString() + ". [サーバ] MDEAL拡張");

			try
			{
				//DBMAN32.exe実行
				ExecDBMAN();

				//mdcontの存在表示を数える
				int mdcont = 0;

				//splist置き換え＆実行
				//  "$M16Util_splist_mdeal.txt"

				string fil = "$M16Util_splist_mdeal.txt";

				// The mdeal splist file is refreshed from the 7sb\mdeal template, when present,
				// before each run.
				string f1 = _AppPath + "\\SchemaUpdate\\7sb\\mdeal\\win3\\" + fil;
				string f2 = this._DrsDir + "\\win3\\" + fil;
				if (File.Exists(f1))
				{
					lblMsg.Text = "[copy] " + f1 + " → " + f2;
					Application.DoEvents();
					_Logger.Info(f1 + " → " + f2, "copy");
					File.Copy(f1, f2, true);
				}

				//置き換え
				if (File.Exists(f2))
				{
					string wrk = "";
					using (StreamReader sr = new StreamReader(f2))
					{
						wrk = sr.ReadToEnd();
						sr.Close();
					}

					//置き換え
					wrk = wrk.Replace("?", this._DrsDir + "\\win3");
					// "?" in the splist file is replaced with the local win3 path so that the tool
					// writes $mdeal.scm there.
					_Logger.Info("? → " + this._DrsDir + "\\win3", "置換");
					using (StreamWriter sw = new StreamWriter(f2, false, Encoding.GetEncoding("shift_jis")))
					{
						sw.Write(wrk);
						sw.Close();
					}

					//splistの置き換えで実行されるmdeal.scmを削除し、実行後に中を読む
					string f3 = this._DrsDir + "\\win3\\$mdeal.scm";
					// The old $mdeal.scm is removed so that the count below only sees this run's
					// output. A failed delete is ignored.
					if (File.Exists(f3))
					{
						try
						{
							_Logger.Info(f3, "delete");
							File.Delete(f3);
						}
						catch
						{
						}
					}

					//splistコマンドを実行
					lblMsg.Text = "[splist] " + f2;
					Application.DoEvents();
					ExecM16Uti32(f2, 30);
					lblMsg.Text = "";
					Application.DoEvents();

					//mdent出力結果を読み確認
					if (File.Exists(f3))
					{
						//add mdcont [global] type=int
						using (StreamReader sr = new StreamReader(f3))
						{
							// Lines that contain "mdcont" in any letter case are counted in the
							// schema dump.
							while (sr.Peek() > -1)
							{
								wrk = sr.ReadLine();
								if (wrk.ToLower().Contains("mdcont"))
								{
									mdcont += 1;
								}
							}
							sr.Close();
						}
						_Logger.Info("mdcont = " + mdcont.ToString());
					}
				}

				// The extension runs only when the count is exactly 3. A count of 0, which also
				// happens when the splist file or the .scm is missing, or any other count, logs
				// "not needed" and returns.
				if (mdcont != 3)
				{
					_Logger.Info("※MDEAL拡張は不要です。");
					return;
				}

				_Logger.Info("MDEAL拡張を開始します");

				//事前処理
				//退避フォルダ
				if (!Directory.Exists(_BackupDir + "\\mdeal拡張前\\dbf")) Directory.CreateDirectory(_BackupDir + "\\mdeal拡張前\\dbf");

				//MDEAL
				string _DrsDir = getDrsDir();
				// The MDEAL files are backed up from getDrsDir()'s folder when it gives one, while
				// the swap below works in the field's dbf folder.
				if (_DrsDir == "") _DrsDir = this._DrsDir;
				string[] stxttrg = new string[]
				{
					"mdeal.dbf",  
					"mdeal.ndx", 
					"mdeal2.ndx",  
				};
				foreach (string path in stxttrg)
				{
					// Spelt as this step writes the table (MDEAL.DBF); a file name's case counts on Mono.
					string from = _DrsDir + @"\dbf\" + path.ToUpper();
					string to = this._BackupDir + @"\mdeal拡張前\dbf\" + path.ToUpper();
					if (File.Exists(from))
					{
						lblMsg.Text = "[退避] " + from + " → " + to;
						Application.DoEvents();
						_Logger.Info(from + " → " + to, "退避");
						File.Copy(from, to, true);
					}
				}

				//同じフォルダにただ置いているファイルをローカルにコピー
				string[] stxttrg2 = new string[]{
					"$M16Util_chgmdcont.txt",
					"$M16Util_index_mdeal.txt",
					"$M16Util_index_mdeal2.txt",
					"m16uti32.exe"
				};
				// All four support files must be present in the template folder. At the first one
				// missing, the error is logged and shown and the method returns without raising,
				// so the caller continues with later steps.
				foreach (string path in stxttrg2)
				{
					string ftxt1 = _AppPath + "\\SchemaUpdate\\7sb\\mdeal\\win3\\" + path;
					string ftxt2 = this._DrsDir + "\\win3\\" + path;
					if (File.Exists(ftxt1))
					{
						lblMsg.Text = "[copy] " + ftxt1 + " → " + ftxt2;
						Application.DoEvents();
						_Logger.Info(ftxt1 + " → " + ftxt2, "copy");
						File.Copy(ftxt1, ftxt2, true);
					}
					else
					{
						string msg = "ファイルが存在しません " + ftxt1;
						_Logger.Error(msg);
						MessageBox.Show(msg, this.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning);
						return;
					}
				}

				//
				//$M16Util_chgmdcont.txt実行
				//
				string ftxt0 = this._DrsDir + "\\win3\\$M16Util_chgmdcont.txt";
				{
					//chgmdcontログファイルが残っている場合は削除
					string sLogfile = this._DrsDir + "\\win3\\$chgmdcont.log";
					// A leftover $chgmdcont.log is removed first so that the log copied below
					// comes from this run only.
					if (File.Exists(sLogfile))
					{
						try
						{
							_Logger.Info(sLogfile, "delete");
							File.Delete(sLogfile);
						}
						catch
						{
						}
					}

					//chgmdcont実行
					lblMsg.Text = "[chgmdcont] " + ftxt0;
					Application.DoEvents();
					// The chgmdcont script is expected to write a new table as mdealex.dbf. Its
					// log is copied into the migration log in Shift_JIS.
					ExecM16Uti32(ftxt0, 0);
					lblMsg.Text = "";
					Application.DoEvents();

					//chgmdcontのログファイル内容取得してLogに記載
					if (File.Exists(sLogfile))
					{
						using (StreamReader sr = new StreamReader(sLogfile, Encoding.GetEncoding("shift_jis")))
						{
							_Logger.Info("--  ↓" + sLogfile + "  --------------------");
							string WrkLog = sr.ReadToEnd();
							_Logger.Info(WrkLog);
							_Logger.Info("--  ↑" + sLogfile + "  --------------------");
							sr.Close();
						}
					}
				}

				//作成されたmdealex.dbfがあれば置き換えを実行
				string sMdlFile = this._DrsDir + "\\dbf\\MDEAL.DBF";
				string sNewMdlFile = this._DrsDir + "\\dbf\\mdealex.dbf";
				// When mdealex.dbf is missing, the old MDEAL.DBF is left as it is and the index
				// scripts do not run.
				if (File.Exists(sNewMdlFile))
				{
					//置き換え
					if (File.Exists(sMdlFile))
					{
						_Logger.Info(sMdlFile, "delete");
						// The old table is deleted first because File.Move fails when the target
						// already exists.
						File.Delete(sMdlFile);
					}
					_Logger.Info(sNewMdlFile + " → " + sMdlFile, "move");
					// After the move, the two index scripts rebuild mdeal.ndx and mdeal2.ndx for
					// the new table.
					File.Move(sNewMdlFile, sMdlFile);


					//$M16Util_index_mdeal.txt
					//$M16Util_index_mdeal2.txt
					string[] stxttrg3 = new string[]{
						"$M16Util_index_mdeal.txt",
						"$M16Util_index_mdeal2.txt"
					};
					foreach (string path in stxttrg3)
					{
						string ftxt = this._DrsDir + "\\win3\\" + path;
						if (File.Exists(ftxt))
						{
							//実行
							lblMsg.Text = "[index] " + ftxt;
							Application.DoEvents();
							ExecM16Uti32(ftxt, 0);
							lblMsg.Text = "";
							Application.DoEvents();

							//logファイル内容取得してLogに記載
							string sLogfile = ftxt.Replace(".txt", ".log");
							if (File.Exists(sLogfile))
							{
								using (StreamReader sr = new StreamReader(sLogfile, Encoding.GetEncoding("shift_jis")))
								{
									_Logger.Info("--  ↓" + sLogfile + "  --------------------");
									string WrkLog = sr.ReadToEnd();
									_Logger.Info(WrkLog);
									_Logger.Info("--  ↑" + sLogfile + "  --------------------");
									sr.Close();
								}
							}
						}
					}
				}

				_Logger.Info("MDEAL拡張が終了しました");
			}
			catch (Exception)
			{
				throw;
			}
			finally
			{
				//2013/11/09 以下を追加
				Utility.comfn.killProcess("DBMAN32");
			}
		}
		private bool deleteUnnecessaryDbfDir()
		{
			bool rtn = false;
			try
			{
				_Logger.Info(new string('-', 100));
				_Logger.Info(_StepCounter.ToString() + ". [サーバ] 不要なDBFの退避");
				lblMsg.Text = "不要なDBFフォルダを移動中...";
				Application.DoEvents();

				// Each of the 256 values, turned into a name by comfn.Hex, is checked as a
				// subfolder of both the server dbf folder and the server kim folder.
				for (int i = 0; i < 256; i++)
				{
					string hex = comfn.Hex(i, false);
					string path = this._ServerDrsDir + "\\dbf\\" + hex;
					if (Directory.Exists(path))
					{
						lblMsg.Text = "不要なDBFフォルダを移動中..." + path;
						Application.DoEvents();
						//移動に失敗くさいので退避して削除にした
						_Logger.Info("[フォルダ退避] " + path);
						// The full server path, with the drive colon removed, is kept under the backup
						// folder, so the backup sits at <backup>\<server path>.
						CopyDirectory(path, _BackupDir + "\\" + path.Replace(":", "").TrimStart('\\'), _Logger);
						_Logger.Info("[フォルダ削除] " + path);
						// A folder is deleted only after CopyDirectory returns. If the copy
						// throws, the exception ends the method and the folder is not deleted.
						DeleteDirectory(path);
					}

					path = this._ServerDrsDir + "\\kim\\" + hex;
					if (Directory.Exists(path))
					{
						lblMsg.Text = "不要なDBFフォルダを移動中..." + path;
						Application.DoEvents();
						//移動に失敗くさいので退避して削除にした
						_Logger.Info("[フォルダ退避] " + path);
						CopyDirectory(path, _BackupDir + "\\" + path.Replace(":", "").TrimStart('\\'), _Logger);
						_Logger.Info("[フォルダ削除] " + path);
						DeleteDirectory(path);
					}
				}

				rtn = true;
			}
			catch (Exception)
			{
				throw;
			}
			finally
			{
				lblMsg.Text = "";
				Application.DoEvents();
			}
			// This can only return true; any failure is rethrown to the caller.
			return rtn;
		}
		private bool copyDummyKim()
		{
			bool rtn = false;
			try
			{
				_Logger.Info(new string('-', 100));
				_Logger.Info(_StepCounter.ToString() + ". [サーバ] dummy.kim、templateファイルのコピー");


				string path = _AppPath + "\\SchemaUpdate\\7sb\\dummy.kim";
				string dst = this._ServerDrsDir + "\\kim\\dummy.kim";
				// The kim folder is created even when the dummy.kim source is missing, and in that
				// case the copy is skipped without notice.
				if (!Directory.Exists(Path.GetDirectoryName(dst))) Directory.CreateDirectory(Path.GetDirectoryName(dst));
				if (File.Exists(path))
				{
					lblMsg.Text = "[copy]" + path + " → " + dst;
					Application.DoEvents();
					_Logger.Info("[copy]" + path + " → " + dst);
					File.Copy(path, dst, true);
				}

				//フォルダ
				path = _AppPath + "\\SchemaUpdate\\7sb\\template";
				dst = this._ServerDrsDir + "\\template";
				lblMsg.Text = "[フォルダコピー]" + path + " → " + dst;
				Application.DoEvents();
				_Logger.Info("[フォルダコピー] " + path + " → " + dst);
				// The template folder is copied every time, with no check that the source exists;
				// any error from CopyDirectory is rethrown.
				CopyDirectory(path, dst, _Logger);

				rtn = true;
			}
			catch (Exception)
			{
				throw;
			}
			finally
			{
				lblMsg.Text = "";
				Application.DoEvents();
			}
			return rtn;
		}
		//--
		private bool addFiletblKim()
		{
			bool rtn = false;
			try
			{
				_Logger.Info(new string('-', 100));
				_Logger.Info(_StepCounter.ToString() + ". [この端末] File.tbl書き換え（*.kim）");

				string filename = _DrsDir + "\\win3\\file.tbl";
				// The #define line is compared and written in lower case. For example, \\srv\DRS
				// gives "#define \\srv\drs\kim\*.kim".
				string inf2 = "#define " + this._ServerDrsDir + "\\kim\\*.kim";
				inf2 = inf2.ToLower();

				//すでに記述があるか判定(あればtrueで終了)
				string wrk = "";
				using (StreamReader sr = new StreamReader(filename, Encoding.GetEncoding("Shift_JIS")))
				{
					wrk = sr.ReadToEnd();
					sr.Close();
				}
				// If the define already exists (compared without regard to case), the file is left
				// untouched and the step counts as done.
				if (wrk.ToLower().Contains(inf2))
				{
					_Logger.Info("記述あり: " + inf2);
					return true;
				}

				//File.tblを置き換え
				wrk = "";
				using (StreamReader sr = new StreamReader(filename, Encoding.GetEncoding("Shift_JIS")))
				{
					while (sr.Peek() > -1)
					{
						string inl = sr.ReadLine();
						// Every existing line containing "*.kim" is dropped, so older kim defines
						// are replaced rather than duplicated.
						if (!inl.ToLower().Contains("*.kim"))
						{
							wrk += inl + "\r\n";
						}

						// In M16 mode the define is inserted after each line that contains
						// "\*.ndx", so two such lines give two copies. If no line matches, the
						// rewrite only removes the old *.kim lines.
						if (this.optM16.Checked)
						{
							//M16
							if (inl.ToLower().Contains("\\*.ndx"))
							{
								wrk += "\r\n";
								wrk += inf2 + "\r\n";
								_Logger.Info("追記: " + inf2);
							}
						}

						// In Oracle mode the anchor is the "#define \odbc\*.ndx" line instead.
						if (this.optOracle.Checked)
						{
							//oracle
							if (inl.ToLower().Contains("#define \\odbc\\*.ndx"))
							{
								wrk += "\r\n";
								wrk += inf2 + "\r\n";
								_Logger.Info("追記: " + inf2);
							}
						}

					}
					sr.Close();
				}
				// The rewritten text replaces file.tbl in Shift_JIS, with every kept line ending
				// in CRLF.
				using (StreamWriter sw = new StreamWriter(filename, false, Encoding.GetEncoding("Shift_JIS")))
				{
					sw.Write(wrk);
					sw.Close();
				}

				rtn = true;
			}
			catch (Exception)
			{
				throw;
			}
			finally
			{
				lblMsg.Text = "";
				Application.DoEvents();
			}
			return rtn;
		}
		//--
		private bool addFiletblTemplate()
		{
			bool rtn = false;
			try
			{
				_Logger.Info(new string('-', 100));
				_Logger.Info(_StepCounter.ToString() + ". [この端末] File.tbl書き換え（template）");

				string filename = _DrsDir + "\\win3\\file.tbl";
				// Each extension below is appended to this prefix, for example "#define
				// \\srv\drs\template\*.sel".
				string inf2 = "#define " + this._ServerDrsDir + "\\template\\*.";
				inf2 = inf2.ToLower();
				string[] temps = new string[]{
					"sel",
					"shk",
					"kar",	// 未確認
					"ctf",	// 未確認
					"ctg",	// 未確認
					"dps",	// 未確認
				};

				//すでに記述があるか判定(すべてあればtrueで終了)
				string wrk = "";
				using (StreamReader sr = new StreamReader(filename, Encoding.GetEncoding("Shift_JIS")))
				{
					wrk = sr.ReadToEnd();
					sr.Close();
				}
				// The file is rewritten unless all six defines are already present; if even one is
				// missing, all six are written again.
				bool skip = true;
				foreach (string t in temps)
				{
					if (!wrk.ToLower().Contains(inf2 + t))
					{
						skip = false;
						break;
					}
				}
				if (skip)
				{
					_Logger.Info("記述あり");
					return true;
				}

				//File.tblを置き換え
				wrk = "";
				using (StreamReader sr = new StreamReader(filename, Encoding.GetEncoding("Shift_JIS")))
				{
					while (sr.Peek() > -1)
					{
						string inl = sr.ReadLine();
						// Lines that mention "*." followed by any of the six extensions are
						// dropped, so the old template defines are removed before the new ones are
						// added.
						skip = false;
						foreach (string t in temps)
						{
							if (inl.ToLower().Contains("*." + t))
							{
								skip = true;
								break;
							}
						}
						if (!skip)
						{
							wrk += inl + "\r\n";
						}

						//#titleに追記
						if (inl.Contains("#title"))
						{
							// The six defines go after every line containing "#title". Unlike the
							// other checks, this match is case-sensitive, and with no such line
							// the defines are removed without being added back.
							wrk += "\r\n";
							foreach (string s in temps)
							{
								wrk += inf2 + s + "\r\n";
								_Logger.Info("追記: " + inf2 + s);
							}
						}
					}
					sr.Close();
				}
				// The result replaces file.tbl in Shift_JIS, in the same way as the kim rewrite.
				using (StreamWriter sw = new StreamWriter(filename, false, Encoding.GetEncoding("Shift_JIS")))
				{
					sw.Write(wrk);
					sw.Close();
				}

				rtn = true;
			}
			catch (Exception)
			{
				throw;
			}
			finally
			{
				lblMsg.Text = "";
				Application.DoEvents();
			}
			return rtn;
		}
	}

}
