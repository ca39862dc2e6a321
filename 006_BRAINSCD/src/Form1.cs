/*
 * Copies the update folder that sits beside the executable into a destination folder taken from
 * per-home settings, then closes. On a first run with no stored settings, Form1_Load builds and
 * saves them from a DRS folder on C: or D:. If the local target folder is missing, it also copies
 * the update folder there and places a start-menu shortcut retargeted to that DRS folder.
 * Form1_Activated runs once after a load; after an optional selectHome dialog it reads the static
 * subkey, which every Env and Log call here passes on, and an "exec" argument runs Execute
 * unattended. Execute stops the downloader when the destination lies under the DRS folder, copies
 * recursively with CopyDirectory, starts programs again and files the day's log under the update
 * version.
 */
using Microsoft.VisualBasic.FileIO;
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;

namespace BRAINSファイル更新CDコピー
{
    public partial class Form1 : Form
    {
        /// <summary>
        /// Home key handed to every Env.ReadEnvXml and Log call in this form; Execute passes it to
        /// the launched program as home=... only when it is non-empty.
        /// </summary>
        public static string subkey = "";
        /// <summary>
        /// Set only at the end of a Load that did not throw and cleared on the first Activated, so
        /// the home choice and the exec argument are handled once, not on each reactivation.
        /// </summary>
        private bool mLoad = false;


        public Form1()
        {
            InitializeComponent();
        }

        private void Form1_KeyPress(object sender, KeyPressEventArgs e)
        {
            try
            {
                if (e.KeyChar == (char)Keys.Return)
                {
                    // Marks Return as handled so the key press goes no further.
                    e.Handled = true;
                }
            }
            catch (Exception ex)
            {
                comfn.MessageBoxShow(ex.Message, ".KeyPress()", true);
            }
        }

        private void Form1_KeyDown(object sender, KeyEventArgs e)
        {
            try
            {
                // KeyPreview is on in the designer, so Escape reaches here from whichever control
                // has focus and closes the form.
                if (e.KeyCode == Keys.Escape)
                {
                    this.Close();
                    this.Dispose();
                }
            }
            catch (Exception ex)
            {
                comfn.MessageBoxShow(ex.Message, ".KeyDown()", true);
            }
        }


        private void Form1_Load(object sender, EventArgs e)
        {
            try
            {
                this.Text = Application.ProductName + " - ver. " + Application.ProductVersion;
                // The source is always the BRAINSファイル更新 folder next to the running executable;
                // txtSourceDir is disabled, so only code sets it.
                this.txtSourceDir.Text = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + @"\BRAINSファイル更新";
                this.txtDestDir.Text = "";
                this.lblMsg.Text = "";

                // A null result is taken as a first run, where settings are built, saved and the
                // local copy prepared; otherwise the stored FileDir is shown as is.
                EnvXml envXml = Env.ReadEnvXml(subkey);
                if (envXml == null)
                {
                    envXml = new EnvXml();
                    // Full paths, the same on Windows, as on Mono a drive path is relative and is
                    // not found by every call.
                    if (Directory.Exists(Path.GetFullPath(@"C:\DRS"))) envXml.DrsDir = Path.GetFullPath(@"C:\DRS");
                    else if (Directory.Exists(Path.GetFullPath(@"D:\DRS"))) envXml.DrsDir = Path.GetFullPath(@"D:\DRS");
                    // A non-empty name becomes the base of the destination; with an empty one the
                    // DRS folder itself is used, e.g. C:\DRS gives C:\DRS\BRAINSファイル更新.
                    string tbl = DrsFileUtility.getFiletblCommonName(envXml.DrsDir);
                    if (tbl != "")
                    {
                        tbl = tbl + @"\BRAINSファイル更新";
                        this.txtDestDir.Text = tbl;
                    }
                    else this.txtDestDir.Text = envXml.DrsDir + @"\BRAINSファイル更新";
                    // FileDir and LogDir both follow the chosen destination, so logs go to its Log
                    // subfolder, e.g. C:\DRS\BRAINSファイル更新\Log.
                    envXml.FileDir = this.txtDestDir.Text;
                    envXml.LogDir = this.txtDestDir.Text + @"\Log";
                    // Saved before any Log.Write below, because Log.Write reads LogDir from these
                    // settings; it is written under the empty key.
                    Env.WriteEnvXml(envXml, "");

                    //////////////////////////////
                    //初めての時はローカルドライブにコピー＆スタートメニューにショートカットを作る
                    //コピー先が無い場合
                    string srcPath = this.txtSourceDir.Text;
                    string destPath = envXml.DrsDir + @"\BRAINSファイル更新";
                    // The local preparation runs only when this folder does not exist yet; its
                    // failures show a message but do not stop the load.
                    if (!Directory.Exists(destPath))
                    {
                        try
                        {
                            // AllDialogs shows the shell progress and error dialogs; with
                            // UICancelOption.DoNothing a user cancel returns without throwing, so
                            // the log lines below still run.
                            FileSystem.CopyDirectory(srcPath, destPath, UIOption.AllDialogs, UICancelOption.DoNothing);
                            Log.Write("-----   ↓ BRAINSファイル更新  事前準備    -----", subkey, true);
                            Log.Write("[フォルダコピー] " + srcPath + " → " + destPath, subkey, true);

                            string BrainsFolderName = "BRAINS20";
                            string UserName = System.Environment.UserName;
                            string pathProgram = System.Environment.GetFolderPath(System.Environment.SpecialFolder.Programs);

                            // Any OS string other than "7" ends with the XP-style start menu path
                            // on the system drive; "7" builds the ProgramData start menu path on
                            // the drive letter of the user's Programs folder.
                            if (comfn.getOSver() != "7")
                            {
                                //Os Xp
                                pathProgram = pathProgram.Replace(UserName, "All Users");
                                // The system drive, e.g. C: (Mono has no System folder to take its root from).
                                pathProgram = Environment.GetEnvironmentVariable("SystemDrive") + @"\Documents and Settings\All Users\スタート メニュー\プログラム";
                            }
                            else
                            {
                                //OS 7
                                pathProgram = pathProgram.Substring(0, 1) + @":\ProgramData\Microsoft\Windows\Start Menu\Programs";
                            }

                            if (Directory.Exists(pathProgram))
                            {
                                //初期ブレインズフォルダ名で検索
                                string folname = "";
                                // The first directory whose name starts with BRAINS20 is reused;
                                // files that match the pattern are passed over.
                                string[] fentries = Directory.GetFileSystemEntries(pathProgram, BrainsFolderName + @"*");
                                foreach (string fentry in fentries)
                                {
                                    if (System.IO.Directory.Exists(fentry))
                                    {
                                        folname = fentry;
                                        break;
                                    }
                                }
                                // With no such directory, one is created under a fixed name so the
                                // shortcut has a place to go.
                                if (folname == "")
                                {
                                    folname = pathProgram + @"\BRAINS201604";
                                    Directory.CreateDirectory(folname);
                                    Log.Write("[フォルダ作成] " + folname, subkey, true);
                                }
                                Log.Write("BrainsFolderName = " + folname, subkey, true);
                                if (folname != "")
                                {
                                    string fromFilename = srcPath + @"\BRAINSファイル更新.lnk";
                                    string toFilename = folname + @"\BRAINSファイル更新.lnk";
                                    // Overwrites any shortcut of the same name already there.
                                    File.Copy(fromFilename, toFilename, true);
                                    Log.Write("[ファイルコピー] " + fromFilename + " → " + toFilename, subkey, true);

                                    // The copied shortcut is reopened through the Windows Script
                                    // Host COM object so its target and working folder can be
                                    // rewritten and saved.
                                    IWshRuntimeLibrary.WshShortcut shc = (IWshRuntimeLibrary.WshShortcut)new IWshRuntimeLibrary.WshShellClass().CreateShortcut(toFilename);
                                    string msgFrom = shc.TargetPath;
                                    // Lowercases the whole path, then swaps c:\drs for DrsDir,
                                    // e.g. C:\DRS\A\B.exe becomes D:\DRS\a\b.exe when DrsDir is
                                    // D:\DRS; a path without c:\drs stays, only lowercased.
                                    shc.TargetPath = shc.TargetPath.ToLower().Replace(@"c:\drs", envXml.DrsDir);
                                    shc.WorkingDirectory = shc.WorkingDirectory.ToLower().Replace(@"c:\drs", envXml.DrsDir);
                                    shc.Save();
                                    Log.Write("[リンク先変更] " + msgFrom + " → " + shc.TargetPath, subkey, true);
                                }
                            }
                        }
                        catch (Exception ex)
                        {
                            comfn.MessageBoxShow(ex.Message, ".BRAINSファイル更新事前準備", true);
                        }
                        // Written whether or not the preparation threw, closing the log block
                        // opened above.
                        Log.Write("-----   ↑ BRAINSファイル更新  事前準備    -----", subkey, true);
                    }
                    //////////////////////////////
                }
                // Both branches end here: on a first run FileDir was just taken from txtDestDir,
                // otherwise it comes from the stored settings.
                this.txtDestDir.Text = envXml.FileDir;
                mLoad = true;
            }
            catch (Exception ex)
            {
                comfn.MessageBoxShow(ex.Message, ".Load()", true);
            }
        }

        private void Form1_Activated(object sender, EventArgs e)
        {
            if (mLoad)
            {
                mLoad = false;
                // A home dialog appears only with more than one subkey; null, zero or one key
                // keeps the current subkey.
                string[] subkeys = Env.getSubkeys();
                if ((subkeys != null) && (subkeys.Length > 1))
                {
                    using (selectHome frm = new selectHome())
                    {
                        frm.ShowDialog();
                    }
                    // When subkey is non-empty after the dialog, the title gets a [subkey] prefix
                    // and the destination is reloaded from that home's settings.
                    if (subkey != "")
                    {
                        this.Text = "[" + subkey + "] " + Application.ProductName + " - ver. " + Application.ProductVersion;
                        this.txtSourceDir.Text = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + @"\BRAINSファイル更新";
                        this.txtDestDir.Text = "";
                        this.lblMsg.Text = "";
                        EnvXml envXml = Env.ReadEnvXml(subkey);
                        this.txtDestDir.Text = envXml.FileDir;
                    }
                }

                // Each argument equal to exec, ignoring case, runs Execute without the completion
                // message; an Execute without errors then closes the form.
                foreach (string cmd in Environment.GetCommandLineArgs())
                {
                    if (cmd.ToLower() == "exec")
                    {
                        Execute(false);
                    }
                }
            }
        }

        private void btnOpenDialogDestDir_Click(object sender, EventArgs e)
        {
            FolderBrowserDialog fbd = new FolderBrowserDialog();
            fbd.Description = "BRAINSファイル更新の場所を指定してください。";
            fbd.RootFolder = Environment.SpecialFolder.Desktop;
            // Starts the browser at the current destination only when that folder exists;
            // otherwise it opens at the desktop root.
            if ((txtDestDir.Text.Trim() != null) && (Directory.Exists(txtDestDir.Text.Trim())))
            {
                fbd.SelectedPath = txtDestDir.Text;
            }
            fbd.ShowNewFolderButton = true;
            if (fbd.ShowDialog(this) == System.Windows.Forms.DialogResult.OK)
            {
                // Only OK replaces the text; Cancel keeps the old destination.
                txtDestDir.Text = fbd.SelectedPath;
            }
        }

        private void btnOpenSourceDir_Click(object sender, EventArgs e)
        {
            // A missing folder does nothing; an existing one is opened in the platform's file
            // viewer.
            if ((this.txtSourceDir.Text != null) && (Directory.Exists(this.txtSourceDir.Text.Trim())))
            {
                // Mono 6 no longer hands a folder on to xdg-open itself, so it is named there.
                Process.Start(Environment.OSVersion.Platform == PlatformID.Unix ? new ProcessStartInfo("xdg-open", "\"" + this.txtSourceDir.Text.Trim() + "\"") : new ProcessStartInfo(this.txtSourceDir.Text.Trim()));
            }
        }

        private void btnOpenDestDir_Click(object sender, EventArgs e)
        {
            if ((this.txtDestDir.Text != null) && (Directory.Exists(this.txtDestDir.Text.Trim())))
            {
                // Mono 6 no longer hands a folder on to xdg-open itself, so it is named there.
                Process.Start(Environment.OSVersion.Platform == PlatformID.Unix ? new ProcessStartInfo("xdg-open", "\"" + this.txtDestDir.Text.Trim() + "\"") : new ProcessStartInfo(this.txtDestDir.Text.Trim()));
            }
        }

        private void btnExecute_Click(object sender, EventArgs e)
        {
            // The button run ends with a message box, while the exec argument run also starts
            // BRAINSファイル更新.exe instead.
            Execute(true);
        }

        /// <summary>
        /// Checks both folders, copies, restarts programs and files the log; msg true means an
        /// interactive run that ends with a message box, false an unattended run that also launches
        /// the main program with the home.
        /// </summary>
        private void Execute(bool msg = false)
        {
            // Read before the try, so an exception from this call leaves the method without
            // reaching the handler below.
            EnvXml envXml = Env.ReadEnvXml(subkey);
            try
            {
                // Each missing folder returns before the form is disabled, so the user can correct
                // it; the finally block still runs and clears lblMsg.
                if (!Directory.Exists(this.txtSourceDir.Text.Trim()))
                {
                    MessageBox.Show("コピー元を確認してください。", "コピー開始", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    return;
                }
                if (!Directory.Exists(this.txtDestDir.Text.Trim()))
                {
                    MessageBox.Show("コピー先を確認してください。", "コピー開始", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    this.txtDestDir.Focus();
                    return;
                }

                // Disabled for the whole copy and enabled again in finally, whatever the outcome.
                this.Enabled = false;
                //BRAINSファイル更新ダウンローダを停止する
                if (this.txtDestDir.Text.ToUpper().Contains(envXml.DrsDir.ToUpper()))
                {
                    // Only when the destination text contains DrsDir, ignoring case: the
                    // downloader is killed, checked after 3 seconds, killed once more if still
                    // present and checked again, and logged as ended only when gone.
                    if (comfn.checkProcessesByName("BRAINSファイル更新ダウンローダ"))
                    {
                        Log.Write("プロセスあり: BRAINSファイル更新ダウンローダ", subkey, true);
                        comfn.killProcess("BRAINSファイル更新ダウンローダ");
                        // Blocks the UI thread for 3000 ms to let the process exit before the next
                        // check.
                        Thread.Sleep(3000);
                        if (comfn.checkProcessesByName("BRAINSファイル更新ダウンローダ"))
                        {
                            comfn.killProcess("BRAINSファイル更新ダウンローダ");
                            Thread.Sleep(3000);
                        }
                        if (comfn.checkProcessesByName("BRAINSファイル更新ダウンローダ") == false)
                        {
                            Log.Write("プロセス終了: BRAINSファイル更新ダウンローダ", subkey, true);
                        }
                    }
                    else
                    {
                        Log.Write("プロセスなし: BRAINSファイル更新ダウンローダ", subkey, true);
                    }
                }

                Log.Write("PC = " + comfn.getPcName() + "[" + comfn.getIpAddress() + "]", subkey, true);
                Log.Write("コピー元 = " + this.txtSourceDir.Text.Trim(), subkey, false);
                Log.Write("コピー先 = " + this.txtDestDir.Text.Trim(), subkey, false);
                Log.Write("[copy] " + this.txtSourceDir.Text.Trim() + " ⇒ " + this.txtDestDir.Text.Trim(), subkey, true);
                this.lblMsg.Text = "コピー中... " + this.txtSourceDir.Text.Trim() + " ⇒ " + this.txtDestDir.Text.Trim();
                // Runs on the UI thread; per-file copy errors are only logged inside
                // CopyDirectory, while errors listing folders reach the catch below.
                CopyDirectory(this.txtSourceDir.Text.Trim(), this.txtDestDir.Text.Trim());

                // Same DrsDir test as before the copy; the downloader is started again from its
                // fixed place under DrsDir, not from the destination text.
                if (this.txtDestDir.Text.ToUpper().Contains(envXml.DrsDir.ToUpper()))
                {
                    string fnstr = envXml.DrsDir + @"\BRAINSファイル更新\BRAINSファイル更新ダウンローダ\BRAINSファイル更新ダウンローダ.exe";
                    System.Diagnostics.Process.Start(fnstr);
                    Log.Write("[起動] " + fnstr, subkey, true);
                }

                if (msg == false)
                {
                    //元ファイルを起動する
                    string parm = "";
                    // Example: subkey A gives the argument home=A; an empty subkey gives no
                    // argument.
                    if (subkey != "")
                    {
                        parm = "home=" + subkey;
                    }
                    string fnstr = envXml.DrsDir + @"\BRAINSファイル更新\BRAINSファイル更新.exe";
                    System.Diagnostics.Process.Start(fnstr, parm);
                    Log.Write("[起動] " + fnstr + " " + parm, subkey, true);
                }



                //Logファクイルを移動
                string version = "";
                // With several BrainsUpdate*.xml files the last one listed wins, e.g.
                // BrainsUpdate1234.xml gives version 1234; no match leaves it empty and Log.move
                // then does nothing.
                foreach (string fn in Directory.GetFiles(this.txtSourceDir.Text.Trim(), "BrainsUpdate*.xml", System.IO.SearchOption.TopDirectoryOnly))
                {
                    version = Path.GetFileNameWithoutExtension(fn).Replace("BrainsUpdate", "");
                }
                Log.move(version, subkey);

            }
            catch (Exception ex)
            {
                // The message is shown and the form stays open; return skips the close below once
                // finally has run.
                comfn.MessageBoxShow(ex.Message, ".Execute()", true);
                return;
            }
            finally
            {
                this.Enabled = true;
                this.lblMsg.Text = "";
            }

            if (msg)
            {
                MessageBox.Show("コピーしました。", "コピー開始", MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
            // Reached only after a copy that ran without an exception. The early returns above
            // skip it, so the form stays open for the user to correct the path.
            this.Close();
            this.Dispose();
        }


        //ディレクトリをコピーするメソッドに処理を追加
        public static void CopyDirectory(string sourceDirName, string destDirName)
        {
            // Merges the source tree into the destination: a newly made folder takes the source
            // folder's attributes, files are overwritten and nothing at the destination is
            // removed.
            if (!Directory.Exists(destDirName))
            {
                Directory.CreateDirectory(destDirName);
                //属性もコピー
                File.SetAttributes(destDirName, File.GetAttributes(sourceDirName));
            }

            // Adds a trailing separator so names can be joined by plain concatenation, e.g. D:\x
            // becomes D:\x\ and then D:\x\a.txt.
            if (destDirName[destDirName.Length - 1] != Path.DirectorySeparatorChar)
                destDirName = destDirName + Path.DirectorySeparatorChar;

            //ファイルのコピー
            foreach (string file in Directory.GetFiles(sourceDirName))
            {
                // Each file is logged before its copy, so a failed copy shows this line followed
                // by an error line.
                Log.Write(">" + file, subkey, true);
                if (File.Exists(destDirName + Path.GetFileName(file)))
                {
                    // An existing target is reset to Normal first, so a read-only file from an
                    // earlier copy can be overwritten.
                    File.SetAttributes(destDirName + Path.GetFileName(file), FileAttributes.Normal);
                }

                try
                {
                    File.Copy(file, destDirName + Path.GetFileName(file), true);
                }
                catch (Exception ex)
                {
                    // A failed file is logged and skipped; the loop goes on with the next one.
                    Log.Write("[Error] ファイルのコピーに失敗 「" + ex.Message + "」", subkey, true);
                }
                if (File.Exists(destDirName + Path.GetFileName(file)))
                {
                    // Copied files end with Normal attributes, dropping any read-only flag the
                    // source file carried.
                    File.SetAttributes(destDirName + Path.GetFileName(file), FileAttributes.Normal);
                }

            }
            //ディレクトリのコピー（再帰を使用）
            foreach (string dir in Directory.GetDirectories(sourceDirName))
                CopyDirectory(dir, destDirName + Path.GetFileName(dir));
        }


    }
}
