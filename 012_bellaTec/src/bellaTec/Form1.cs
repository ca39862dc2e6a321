/*
 * Runs one file named on the command line and then closes itself. Load minimises the window and
 * arms a one-shot flag. The first Activated reads the file= and shortcut= arguments and calls the
 * execute handler directly. If the file exists, that handler first rewrites start-menu and desktop
 * shortcuts for each local account that has a desktop, then starts the file, writes a .chk marker
 * beside the executable and closes the form in its finally block. An exception from the shortcut
 * pass is logged, and the file is then not started.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Text;
using System.Windows.Forms;
using System.DirectoryServices;
using IWshRuntimeLibrary;
using Utility;

namespace bellaTec
{
    public partial class Form1 : Form
    {
        /// <summary>
        /// Set in Load and cleared on the first Activated, so the automatic run happens once even
        /// though Activated fires whenever the form regains focus.
        /// </summary>
        private Boolean _isLoad = false;
        /// <summary>
        /// Defaults to true; an argument such as shortcut=false turns off the shortcut pass.
        /// </summary>
        private Boolean _doShortcut = true;

        public Form1()
        {
            InitializeComponent();
        }

        /// <summary>
        /// イベント処理(Form1_Load)
        /// </summary>
        private void Form1_Load(object sender, EventArgs e)
        {
            try
            {
                Utility.AppEnvironment.Logger.Info("Load");
                this.txtExe.Text = "";
                this._isLoad = true;
                // Starts minimised so the form does not take over the screen while it works.
                this.WindowState = FormWindowState.Minimized;

            }
            catch (Exception ex)
            {
                Utility.AppEnvironment.Logger.Error(ex);
            }
        }

        /// <summary>
        /// イベント処理(Form1_Activated)
        /// </summary>
        private void Form1_Activated(object sender, EventArgs e)
        {
            try
            {
                if (this._isLoad)
                {
                    this._isLoad = false;
                    Utility.AppEnvironment.Logger.Info("Activated");

                    // The list's first entry is the program's own path; every entry is logged
                    // under the title Arg.
                    foreach (string arg in Environment.GetCommandLineArgs())
                    {
                        Utility.AppEnvironment.Logger.Info(arg, "Arg");
                        // The match ignores case, and Replace removes the exact lower-case file=.
                        // For example, file=C:\setup\run.bat puts C:\setup\run.bat in the text
                        // box, and a later matching argument overwrites an earlier one.
                        if (arg.ToLower().Contains("file="))
                        {
                            this.txtExe.Text = arg.Replace("file=", "");
                        }
                        if (arg.ToLower().Contains("shortcut="))
                        {
                            // bool.Parse accepts true or false in any letter case. Other text
                            // throws FormatException, which the catch below logs, and neither the
                            // shortcut pass nor the file is run.
                            this._doShortcut = bool.Parse(arg.Replace("shortcut=", ""));
                        }
                    }
                    if (this.txtExe.Text.Trim() == "")
                    {
                        this.Close();
                        this.Dispose();
                    }
                   
                    // Calls the click handler directly, so the work needs no user input; that
                    // handler closes and disposes the form in its finally block.
                    this.btnExecute_Click(sender, e);
                }
            }
            catch (Exception ex)
            {
                Utility.AppEnvironment.Logger.Error(ex);
            }
        }

        /// <summary>
        /// イベント処理(btnExecute_Click)
        /// </summary>
        private void btnExecute_Click(object sender, EventArgs e)
        {

            try
            {
                // For a missing path nothing is launched or logged, and the finally block still
                // closes the form.
                if (File.Exists(this.txtExe.Text.Trim()))
            {

                    Utility.AppEnvironment.Logger.Info("START");
                    Utility.AppEnvironment.Logger.Info(this.txtExe.Text.Trim(), "ExecFile");

                    if (this._doShortcut)
                    {
                        // Runs before the launch; if it throws, control jumps to the catch below
                        // and the file is not started.
                        this.execShortcuts();
                    }

                // WorkingDirectory is left empty, so the child starts in the current directory,
                // which is set here to the application folder.
                System.IO.Directory.SetCurrentDirectory(Utility.AppEnvironment.AppPath);
                    ProcessStartInfo proc = new ProcessStartInfo();
                    proc.FileName = this.txtExe.Text.Trim();
                    proc.WindowStyle = ProcessWindowStyle.Normal;
                    // Either batch name anywhere in the lower-cased path selects this branch. On
                    // an NT kernel with major version 6 or later, getOSver returns "7" and
                    // ToNumber gives 7. Since 7 >= 6, the runas verb is set to request elevation.
                    if (proc.FileName.ToLower().Contains("belsadex_all_reg.bat") || proc.FileName.ToLower().Contains("drsreg32.bat"))
                    {
                        if (ToNumber(getOSver()) >= 6)
                    {
                        proc.Verb = "runas";
                            //実行権限者
                    }


                    // The batch is not waited on. After 90 seconds, every running REGSVR32 process
                    // is killed, whether or not the batch started it.
                    Process.Start(proc);
                        System.Threading.Thread.Sleep(90 * 1000);
                    Utility.AppEnvironment.Logger.Info("REGSVR32.EXE", "KILL");
                    this.killProcess("REGSVR32");
                }
                else
                {
                            // Any other file blocks this thread until the started process exits.
                            Process.Start(proc).WaitForExit();
                }

                    // The marker is named after the assembly, with a .chk extension, in the
                    // application folder. Each successful run overwrites it with one empty line.
                    string f = Utility.AppEnvironment.AppPath + "\\" + Utility.AppEnvironment.AppName + ".chk";
                    Utility.AppEnvironment.Logger.Info(f, "create");
                    using (StreamWriter sw = new StreamWriter(f, false, Encoding.GetEncoding("shift_jis")))
                {
                    sw.WriteLine();
                    sw.Close();
                }

                    Utility.AppEnvironment.Logger.Info("END");
                    // A row of 100 dashes separates runs in the shared log.
                    Utility.AppEnvironment.Logger.Info(new string('-', 100));
            }
                return;
            }
            catch (Exception ex)
            {
                Utility.AppEnvironment.Logger.Error(ex);
                return;
            }
            finally
            {
                // Runs on every path (success, error or missing file), so closing the main form
                // ends Application.Run after one attempt.
                this.Close();
                this.Dispose();
        }
        }

        private void killProcess(string ProcessesName)
        {
            // The name is given without the .exe extension, and every local process with that name
            // is ended.
            foreach (Process p in Process.GetProcessesByName(ProcessesName))
            {
                p.Kill();
            }
        }

        /// <summary>
        /// OSのバージョンを取得
        /// </summary>
        public static string getOSver()
        {
            //現在のOSのバージョンを取得
            string ver = "";
            // Returns "7" for any NT platform with major version 6 or later and an empty string
            // otherwise; the caller only compares the converted number against 6.
            OperatingSystem os = Environment.OSVersion;
            if (os.Platform == PlatformID.Win32NT && os.Version.Major >= 6)
            {
                //Windows7以降
                ver = "7";
            }
            return ver;
        }

        /// <summary>
        /// string型が数値型に変換可能かどうかを判定する
        /// </summary>
        public static Boolean IsNumeric(string stTarget)
        { //判定用の変数を作る
            // NumberStyles.Any with a null provider uses the current culture and admits signs,
            // thousands separators, currency symbols and surrounding spaces; an empty string
            // fails.
            double dNullable;

            //IsNumericの評価結果を返す
            return double.TryParse(stTarget, System.Globalization.NumberStyles.Any, null, out dNullable);
        }

        /// <summary>
        /// 数値を数値変換
        /// </summary>
        public static double ToNumber(string varTarget)
        {
            double ret = 0;
            try
            {
                if (!System.Convert.IsDBNull(varTarget))
                {
                    // Strips the slash, colon and hyphen plus the characters for year, month, day,
                    // hour and minute before parsing. For example, "12:30" becomes 1230 and "1-2"
                    // becomes 12. A null argument throws inside the try, and the result stays 0.
                    varTarget = varTarget.ToString().Replace("/", "");
                    varTarget = varTarget.ToString().Replace(":", "");
                    varTarget = varTarget.ToString().Replace("-", "");
                    varTarget = varTarget.ToString().Replace("年", "");
                    varTarget = varTarget.ToString().Replace("月", "");
                    varTarget = varTarget.ToString().Replace("日", "");
                    varTarget = varTarget.ToString().Replace("時", "");
                    varTarget = varTarget.ToString().Replace("分", "");

                    if (IsNumeric(varTarget) == true)
                    {
                        // Text that passes IsNumeric but not double.Parse's default styles, such
                        // as text with a currency symbol, throws and is swallowed, leaving 0.
                        // Non-numeric text also gives 0.
                        ret = double.Parse(varTarget);
                    }
                }
            }
            catch
            {
            }
            return ret;
        }


        /// <summary>
        /// ショートカット実行
        /// </summary>
        private bool execShortcuts()
        {

            bool ret = false;
            try
            {
                // This pass uses its own log file in the application folder; as with any Log,
                // constructing it clears that day's file of the same name.
                var Logger = new Log(Utility.AppEnvironment.AppPath, Utility.AppEnvironment.AppName + "_scショートカット");
                Logger.Info("[この端末] ショートカット");
                string user_name = System.Environment.UserName.ToLower();
                string desktop_dir = System.Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory).ToLower();
                // Uses the same whole-segment search as getUserLists, so the desktop paths built
                // here match the folders that method tested.
                int user_pos = desktop_dir.LastIndexOf(Path.DirectorySeparatorChar + user_name + Path.DirectorySeparatorChar, StringComparison.Ordinal);
                // getUserLists returns null when no account has a desktop. The foreach then
                // throws, the exception is rethrown to btnExecute_Click, and nothing is launched.
                foreach (string use_name in Utility.AppEnvironment.getUserLists())
                {
                    string dir = "";
                    // Pass 1 handles the shared start-menu folder, and only for the account equal
                    // to the lower-cased current user name. Pass 2 handles each account's desktop.
                    // Because dir starts empty for each account, a skipped pass 1 ends at the
                    // continue below.
                    for (int i = 1; i <= 2; i++)
                    {
                        if (i == 1 && use_name == user_name)
                        {
                            //スタートメニュー
                            Logger.Info("> スタートメニュー");
                            // The full path, the same on Windows; on Mono a drive path is relative.
                            dir = Path.GetFullPath(@"C:\ProgramData\Microsoft\Windows\Start Menu\Programs\BRAINS202204");
                        }
                        else if (i == 2)
                        {
                            //デスクトップ
                            Logger.Info("> デスクトップ [" + use_name + "]");
                            dir = user_pos < 0 ? desktop_dir.Replace(user_name, use_name.ToLower())
                                : desktop_dir.Substring(0, user_pos + 1) + use_name.ToLower() + desktop_dir.Substring(user_pos + 1 + user_name.Length);
                        }
                        if (dir.Trim() == "") continue;

                        // Two scans of the folder follow: the first retargets or deletes existing
                        // shortcuts, and the second decides whether the template shortcut must be
                        // copied in.
                        if (Directory.Exists(dir))
                        {
                            //書換え
                            string[] lnks = Directory.GetFiles(dir, "*.lnk", SearchOption.TopDirectoryOnly);
                            Logger.Info(dir);
                            foreach (string f in lnks)
                            {
                                WshShellClass shell = new WshShellClass();
                                WshShortcut shortcut = null;
                                try
                                {
                                    shortcut = (WshShortcut)shell.CreateShortcut(f);
                                    // Matching uses the lower-cased target. The saved target is
                                    // the whole path lower-cased with nb8sbl replaced by nb8sc, so
                                    // C:\App\NB8SBL.exe becomes c:\app\nb8sc.exe.
                                    if (shortcut.TargetPath.Trim().ToLower().Contains("nb8sbl.exe"))
                                    {

                                        shortcut.TargetPath = shortcut.TargetPath.ToLower().Replace("nb8sbl", "nb8sc");
                                        shortcut.Save();
                                        Logger.Info("リンク先変更: " + f + "(nb8sbl.exe→nb8sc.exe)");

                                        string fName = Path.GetFileName(f);
                                        // The .lnk file is renamed only when its own name holds
                                        // the old name, and the new name is lower-cased as well.
                                        if (fName.ToLower().Contains("nb8sbl"))
                                        {
                                            // Within the shortcut's own folder: the folder's path keeps its case.
                                            File.Move(f, Path.Combine(Path.GetDirectoryName(f), fName.ToLower().Replace("nb8sbl", "nb8sc")));
                                            Logger.Info("ファイル名変更: " + f + "(nb8sbl.exe→nb8sc.exe)");
                                        }

                                    }
                                    // Checked after any retarget, on the same shortcut object. A
                                    // shortcut aimed at nb7sb.exe is deleted, and a failed delete
                                    // is ignored.
                                    if (shortcut.TargetPath.Trim().ToLower().Contains("nb7sb.exe"))
                                    {
                                        try
                                        {
                                            Logger.Info("[削除]" + f);

                                            File.Delete(f);
                                        }
                                        catch
                                        {

                                        }
                                    }
                                }
                                catch (Exception ex)
                                {
                                    // One unreadable shortcut is logged and skipped, like in the
                                    // copy scan below, so the rest of the pass continues.
                                    Logger.Error(ex.Message);
                                }
                                finally
                                {
                                    // Each shortcut object gets its own shell, and both are
                                    // released explicitly; otherwise the COM objects would hold
                                    // the .lnk files until finalisation. Only COM objects can be
                                    // released (a managed stand-in has nothing to release).
                                    if (shortcut != null && System.Runtime.InteropServices.Marshal.IsComObject(shortcut)) System.Runtime.InteropServices.Marshal.FinalReleaseComObject(shortcut);
                                    if (System.Runtime.InteropServices.Marshal.IsComObject(shell)) System.Runtime.InteropServices.Marshal.FinalReleaseComObject(shell);
                                }
                            }

                            //コピー
                            bool f8sc = true;
                            // This rescan sees the renamed files and not the deleted ones; the
                            // first shortcut found that targets nb8sc.exe ends the scan.
                            foreach (string f in Directory.GetFiles(dir, "*.lnk", SearchOption.TopDirectoryOnly))
                            {
                                WshShellClass shell = new WshShellClass();
                                WshShortcut shortcut = null;
                                try
                                {
                                    shortcut = (WshShortcut)shell.CreateShortcut(f);
                                    if (shortcut.TargetPath.Trim().ToLower().Contains("nb8sc.exe"))
                                    {
                                        Logger.Info("8scのショートカットあり：" + f);
                                        f8sc = false;
                                        break;
                                    }
                                }
                                catch (Exception ex)
                                {
                                    Logger.Error(ex.Message);
                                }
                                finally
                                {
                                   if (shortcut != null && System.Runtime.InteropServices.Marshal.IsComObject(shortcut)) System.Runtime.InteropServices.Marshal.FinalReleaseComObject(shortcut);
                                    if (System.Runtime.InteropServices.Marshal.IsComObject(shell)) System.Runtime.InteropServices.Marshal.FinalReleaseComObject(shell);
                                }
                            }

                            // The template is copied, overwriting a file of the same name, only
                            // when no shortcut in this folder targets nb8sc.exe. Nothing happens
                            // if the template is missing from the application folder.
                            if (f8sc)
                            {
                                string f1 = Utility.AppEnvironment.AppPath + @"\ﾏﾙﾁﾒﾃﾞｨｱ患者登録 ｶﾙﾃ記入(nb8sc).lnk";
                                string f2 = dir + @"\ﾏﾙﾁﾒﾃﾞｨｱ患者登録 ｶﾙﾃ記入(nb8sc).lnk";

                                if (File.Exists(f1))
                                {

                                    Logger.Info("[copy]" + f1 + " → " + f2);
                                    File.Copy(f1, f2, true);

                                    // When a drs folder exists on d:, the copied shortcut's target
                                    // and working folder are lower-cased and c: is replaced by d:,
                                    // so c:\drs\x.exe becomes d:\drs\x.exe.
                                    if (Directory.Exists(Path.GetFullPath(@"d:\drs")))
                                    {

                                        Logger.Info("c: → d:", "リンク先変更");
                                        WshShellClass shell = new WshShellClass();
                                        // CreateShortcut on an existing path loads that shortcut,
                                        // so the edit applies to the copy just made.
                                        WshShortcut shortcut = (WshShortcut)shell.CreateShortcut(f2);
                                        try
                                        {
                                            shortcut.TargetPath = shortcut.TargetPath.ToLower().Replace("c:", "d:");
                                            shortcut.WorkingDirectory = shortcut.WorkingDirectory.ToLower().Replace("c:", "d:");
                                            shortcut.Save();
                                        }
                                        catch (Exception ex)
                                        {
                                            Logger.Error(ex.Message);
                                        }
                                        finally
                                        {
                                            if (System.Runtime.InteropServices.Marshal.IsComObject(shortcut)) System.Runtime.InteropServices.Marshal.FinalReleaseComObject(shortcut);
                                            if (System.Runtime.InteropServices.Marshal.IsComObject(shell)) System.Runtime.InteropServices.Marshal.FinalReleaseComObject(shell);
                                        }
                                    }

                                    // Same rewrite for Q:. If d:\drs also exists, the first
                                    // rewrite has already replaced every c:, so this one leaves
                                    // the target unchanged.
                                    if (Directory.Exists(Path.GetFullPath(@"Q:\drs")))
                                    {
                                   Utility.AppEnvironment.Logger.Info("c: → Q:", "リンク先変更");
                                        WshShellClass shell = new WshShellClass();
                                        WshShortcut shortcut = (WshShortcut)shell.CreateShortcut(f2);
                                        try
                                        {
                                            shortcut.TargetPath = shortcut.TargetPath.ToLower().Replace("c:", "Q:");
                                            shortcut.WorkingDirectory = shortcut.WorkingDirectory.ToLower().Replace("c:", "Q:");
                                            shortcut.Save();
                                        }
                                        catch (Exception ex)
                                        {
                                            Logger.Error(ex.Message);
                                        }
                                        finally
                                        {
                                            if (System.Runtime.InteropServices.Marshal.IsComObject(shortcut)) System.Runtime.InteropServices.Marshal.FinalReleaseComObject(shortcut);
                                            if (System.Runtime.InteropServices.Marshal.IsComObject(shell)) System.Runtime.InteropServices.Marshal.FinalReleaseComObject(shell);
                                        }
                                    }
                                }
                            }
                        }
                        else
                        {
                            // A missing folder is logged, and the loop moves on to the next pass
                            // or account.
                            Logger.Error(dir + "が存在しませんでした");
                        }
                    }


                }
                // Reached only when no exception escaped; any exception is rethrown unchanged to
                // btnExecute_Click.
                ret = true;
            }
            catch
            {
                throw;
            }
            return ret;
        }
    }
}
