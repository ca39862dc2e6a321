/*
 * Starts the program as a single instance, sets up logging and an unhandled-exception handler,
 * then runs a self-update from a source folder read from settings before opening Form1. When the
 * source holds a newer copy of the exe, the running exe is renamed to ".old", the new one is
 * copied in, and it is started with the argument "up". That relaunched instance waits for the
 * first to release the mutex (and, on Unix, the lock file), deletes the ".old" file and opens the
 * form. Other files in the source tree are copied over older or missing local ones. Main opens
 * Form1 only when Update returns false.
 */
using System;
using System.Windows.Forms;

using System.Diagnostics;
using System.IO;
using System.Reflection;
using System.Threading;

using Utility;

namespace lormeLia
{
    static class Program
    {
        [STAThread]
        static void Main()
        {
            // 重複起動チェック
            System.Threading.Mutex cMutex = new System.Threading.Mutex(false, Utility.comfn.AppName);
            // A zero timeout checks without blocking; a second instance exits at once while the
            // first holds the mutex, except a relaunch after self-update, which waits for it.
            bool isRelaunch = Array.Exists(System.Environment.GetCommandLineArgs(), a => a.ToLower() == "up");
            if (!cMutex.WaitOne(0, false))
            {
                if (!isRelaunch) { return; }
                // An AbandonedMutexException still leaves this thread owning the mutex, so
                // swallowing it lets the relaunch go on when the old instance ended without
                // releasing.
                try { cMutex.WaitOne(); } catch (AbandonedMutexException) { }
            }
            // Mono's named mutex is seen by its own process only, and there every program is named
            // after mono: a lock on a file beside the exe is the check between processes (a relaunch waits).
            FileStream cLock = Environment.OSVersion.Platform == PlatformID.Unix ? new FileStream(Path.Combine(comfn.AppPath, comfn.AppName + ".lock"), FileMode.OpenOrCreate) : null;
            // On Windows cLock is null, so the call does nothing and the loop breaks at once. On
            // Unix an IOException means another process holds byte 0: a normal start quits, a
            // relaunch retries every 100 ms.
            while (true) { try { cLock?.Lock(0, 1); break; } catch (IOException) { if (!isRelaunch) { return; } Thread.Sleep(100); } }



            // Both calls must come before any window is created, as
            // SetCompatibleTextRenderingDefault throws once one exists.
            Application.EnableVisualStyles();
            Application.SetCompatibleTextRenderingDefault(false);

            //ロガーの作成
            Utility.comfn.Logger = new Utility.Log(Utility.comfn.AppPath, Utility.comfn.AppName); 
            
            // 他プロジェクトの コメント用テーブルマスタ のaliasネームを更新
            Utility.Data.AlterColumn();

            //未処理の例外ハンドラ
            AppDomain.CurrentDomain.UnhandledException +=
                new UnhandledExceptionEventHandler(CurrentDomain_UnhandledException);

            //更新していなければ起動
            if (!Update())
            {
                // 起動
                Application.Run(new Form1());
            }
        }




        
        /// <summary>
        /// 更新
        /// </summary>
        /// <returns>更新をかけた true / それ以外 false</returns>
        private static bool Update()
        {
            // isUp marks a start by a relaunch with "up"; isDirtyUp is set only when the new exe
            // was copied in, and alone decides the result for a normal start.
            bool isUp = false;
            bool isDirtyUp = false;


            
            // Any exception in the update is logged by the outer catch, and the result then falls
            // back to isDirtyUp.
            try
            {

                //Valueファイルある前提
                Settings cValue = Env.Read();
                // Without settings no update is tried and Main opens the form.
                if (cValue == null) { return false; }


                //レジストリ名前を間違えてしまっていたので救済処理
                if (String.IsNullOrEmpty(cValue.UpdateSourceDir))
                {
                    Microsoft.Win32.RegistryKey myReg = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(@"Software\jaltebex\BRAINSファイル更新");
                    if (myReg != null)
                    {
                        // Derives the source folder from the registry value "FileDir" by swapping
                        // one folder name in it; the setting is saved only if that folder exists.
                        cValue.UpdateSourceDir = (myReg.GetValue("FileDir").ToString()).Replace("BRAINSファイル更新", @"belsadex_tools\電算コメント");
                        if (Directory.Exists(cValue.UpdateSourceDir)) { Env.Write(cValue); }
                    }
                }





                //更新元のパスがあるかどうか確認
                if (!Directory.Exists(cValue.UpdateSourceDir)) { return false; }

                //更新元と同じパスで起動している場合は更新を見合わせる
                if (cValue.UpdateSourceDir.ToLower() == comfn.AppPath.ToLower()) { return false; }


                //起動されてきているのかどうか
                string[] args = System.Environment.GetCommandLineArgs();
                // The first argument is the exe path; "up" is matched in any letter case.
                foreach(string s in args)
                {
                    if (s.ToLower() == "up"){ isUp = true; }
                }



                //起動されてきているとき
                if (isUp)
                {
                    //3秒 待つ
                    System.Threading.Thread.Sleep(3000);

                    //旧を削除する
                    string oldFile = System.IO.Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + "\\" + Assembly.GetExecutingAssembly().GetName().Name + ".old";
                    // A failed delete is ignored; "更新完了" is logged only when the old file existed
                    // and was removed.
                    try
                    {
                        if (File.Exists(oldFile))
                        {
                            File.Delete(oldFile);
                            comfn.Logger.Info(oldFile, "delete");
                            comfn.Logger.Info(@"更新完了");
                        }
                    }
                    catch (Exception)
                    {
                    }

                    //重複起動チェック
                    if (Process.GetProcessesByName(Process.GetCurrentProcess().ProcessName).Length > 1) { return false; }

                    //起動
                    comfn.Logger.Info(@"起動");                    comfn.Logger.Info(new string('-', 100));


                    // Application.Run blocks until the form closes; returning true then keeps Main
                    // from opening a second form. The process-count check above returns false
                    // instead, and Main then opens the form itself.
                    Application.Run(new Form1());
                    return true;
                }


                //↓ここから下は更新する

                //更新元の処理中に、起動されたことを考慮しての処理******************
                string path1 = cValue.UpdateSourceDir;
                string path2 = comfn.AppPath;
                // Both paths are checked again here, as the source folder was already required to
                // exist.
                if (path1 != "" && path2 != "")
                {
                    if (Directory.Exists(path1) && Directory.Exists(path2))
                    {
                        comfn.Logger.Info(new string('-', 100));
                        comfn.Logger.Info(@"  自動更新");
                        comfn.Logger.Info(new string('-', 100));


                        string path2Old = path2 + "\\" + System.Reflection.Assembly.GetExecutingAssembly().GetName().Name + ".old";
                        string path1exe = path1 + "\\" + System.Reflection.Assembly.GetExecutingAssembly().GetName().Name + ".exe";
                        // Path.Combine (the same on Windows): Mono takes the folder of a program started by
                        // a backslash path as the part before the last slash, and misses its assemblies.
                        string path2exe = Path.Combine(path2, System.Reflection.Assembly.GetExecutingAssembly().GetName().Name + ".exe");


                        //自身の更新
                        if (File.GetLastWriteTime(path2exe) < File.GetLastWriteTime(path1exe))
                        {
                            // Reached only when the local exe is older than the source exe by last
                            // write time, e.g. local 10:00 and source 11:00; equal times skip
                            // this.
                            comfn.Logger.Info("> 自身の更新");


                            // If an old ".old" cannot be removed, the Move below throws and the
                            // outer catch ends the update with nothing replaced.
                            try
                            {
                                if (File.Exists(path2Old))
                                {
                                    File.Delete(path2Old);                                    comfn.Logger.Info(path2Old, "delete");
                                }
                            }
                            catch (Exception)
                            {
                            }


                            //自身を退避
                            File.Move(path2exe, path2Old);                            comfn.Logger.Info(path2exe + " → " + path2Old, "move");


                            // The running exe was renamed, not overwritten, since Windows lets a
                            // running exe be renamed but not written.
                            try
                            {
                                File.Copy(path1exe, path2exe, true);
                                comfn.Logger.Info(path1exe + " → " + path2exe, "copy");
                                // Set only after the copy succeeds, so Update returns true and
                                // Main does not open a form in this process.
                                isDirtyUp = true;
                            }
                            catch (Exception ex)
                            {
                                // On a failed copy the renamed exe is moved back so the program
                                // file is not missing.
                                comfn.Logger.Error(ex.Message);



                                //コピーに失敗しているので退避したファイルを戻す
                                File.Move(path2Old, path2exe);                                comfn.Logger.Error(path2exe + " → " + path2Old + @"　※ファイルコピー失敗のため", "move");
                            }



                            //2秒 待つ
                            System.Threading.Thread.Sleep(2000);



                            //更新したEXEで起動
                            Process.Start(path2exe, "up");                            comfn.Logger.Info(path2exe + " up", "起動");
                            // No message loop runs yet, so Exit does not end the process here; the
                            // file pass below still runs before Update returns.
                            Application.Exit();
                        }


























                    }
                }







                //更新元の処理中に、起動されたことを考慮しての処理******************
                string path3 = cValue.UpdateSourceDir;
                string path4 = comfn.AppPath;
                if (path3 != "" && path4 != "")
                {
                    if (Directory.Exists(path3) && Directory.Exists(path4))
                    {
                        //リストを取得
                        string[] lstUpDateFiles = Directory.GetFiles(path3, @"*", SearchOption.AllDirectories);



                        // Walks every file under the source, subfolders included, skipping the own
                        // exe (handled above), any .xml or .lnk file and the own .mdb.
                        foreach (string file in lstUpDateFiles)
                        {



                            //自身は既にチェック済み よって無視
                            if (Path.GetFileName(file).ToLower() == (System.Reflection.Assembly.GetExecutingAssembly().GetName().Name + @".exe").ToLower()) { continue; }
                            //レジストリxmlファイルも無視
                            if (Path.GetExtension(file).ToLower() == ".xml") { continue; }
                            //ショートカットファイル
                            if (Path.GetExtension(file).ToLower() == ".lnk") { continue; }
                            //mdbファイルは無視
                            if (Path.GetFileName(file).ToLower() == (System.Reflection.Assembly.GetExecutingAssembly().GetName().Name + @".mdb").ToLower()) { continue; }



                            // Files found in subfolders keep their path relative to the source
                            // folder on the target side.
                            string SimpleFileName = Path.Combine(path4, file.Substring(path3.Length).TrimStart('\\', '/'));
                            // For example, source "C:\src", file "C:\src\sub\a.dll" and app folder
                            // "D:\app" give the target "D:\app\sub\a.dll".
                            string UpDateFileName = file;







                            //更新を処理を見合わせる為のフラグ
                            bool isCopy = true;
                            //リストをもとに更新前のファイルを見てみる


                            if (File.Exists(SimpleFileName))
                            {
                                // A target that is as new as or newer than the source is kept; a
                                // missing target is always copied.
                                if (File.GetLastWriteTime(SimpleFileName) >= File.GetLastWriteTime(UpDateFileName))
                                {
                                    isCopy = false;
                                }
                            }


                            if (isCopy)
                            {
                                comfn.Logger.Info("> " + Path.GetFileName(file));
                                try
                                {
                                    // Creates the target subfolder first, as File.Copy does not; a
                                    // failed copy is logged and the loop moves on to the next
                                    // file.
                                    Directory.CreateDirectory(Path.GetDirectoryName(SimpleFileName));
                                    File.Copy(UpDateFileName, SimpleFileName, true);
                                    comfn.Logger.Info(UpDateFileName + " → " + SimpleFileName, "copy");
                                }
                                catch (Exception ex)
                                {
                                    comfn.Logger.Error(ex.Message);
                                }
                            }
                        }







                    }
                }

            }
            catch (Exception ex)
            {
                comfn.Logger.Error(ex.Message);
            }



            // True only when the exe was replaced and a relaunch was started.
            if (!isDirtyUp) { return false; }
            return true;
        }







        /// <summary>
        /// 未処理の例外ハンドラ
        /// </summary>
        private static void CurrentDomain_UnhandledException(object sender, UnhandledExceptionEventArgs e)
        {
            // The finally ends the process with code 1 even if the cast or the logging throws.
            try
            {
                Exception ex = (Exception)e.ExceptionObject;
                comfn.Logger.Error(ex.Message);


            }
            finally
            {
                Environment.Exit(1);
            }
        }
    }
}
