/*
 * Downloads and installs master files listed in RecednChecker.xml under drs\win3 on the program's
 * drive. From the first master element whose end value is 99999, every child other than sta and
 * end is a file path; for each, a zip of the same base name is downloaded from the settings URL,
 * built from the base URL plus the file's parent folder name, and unpacked next to it through the
 * Windows shell, with a wait until the copy has caught up. After the download step, whether it
 * succeeded or not, RecednMasterInstall.vbs is run through wscript and waited for. Every step
 * writes its outcome to RecednMasterInstall.log on the same drive.
 */
using Shell32;
using System;
using System.Linq;
using System.Xml;
using System.Net;
using System.IO;
using System.Diagnostics;
using System.Runtime.InteropServices;
using System.Reflection;

namespace RecednChecker.Master
{
    /// <summary>
    /// RecednMasterのダウンロード、インストール
    /// </summary>
    class RecednMasterDownloads
    {
        /// <summary>
        /// RecednMasterのダウンロード、インストール
        /// </summary>
        public static void Init()
        {
            // makelog resolves the drive again on each call, so logging works before the drive is
            // read here.
            RecednMasterDownloads.makelog("RecednMasterDownloads Start");
 
            //以下のURLからダウンロードします(drs.ini [getu] RecednMasterURL)
            string UpdateURL = DrsIni.Settings.RecednMasterURL;

            //Recednフォルダのドライブ
            String DekiruProgramDrive = GetProgramDriveName();

            // XMLドキュメントをロードする
            string filePath = DekiruProgramDrive + @"drs\win3\RecednChecker.xml";
            string exceuteFilePath = DekiruProgramDrive + @"drs\win3\RecednMasterInstall.vbs";
            try
            {

                // XMLドキュメントをロードする
                XmlDocument doc = new XmlDocument();
                // A missing or malformed XML file throws here, is logged by the outer catch, and
                // skips all downloads, but the install script below still runs.
                doc.Load(filePath);

                // 特定のノードを取得する
                string xpathExpression = "//master[end=99999]";
                // XPath compares end numerically here, so an end child holding "99999" with
                // surrounding white space also matches; only the first matching master element is
                // used.
                XmlNode masterNode = doc.SelectSingleNode(xpathExpression);

                // 特定のノードの子ノードを取得する
                string strSaveToFile = "";
                string strLocalWindowsFilePath = "";
                string strSaveToFileName = "";
                string strLocalWindowsFile = "";
                string strLocalWindowsFileFolder = "";
                string strRemoteWindowsFolder = "";

                string strRemoteWindowsFile = "";
                // Each file has its own try blocks, so a failed folder creation or download is
                // logged and the loop moves on to the next child.
                foreach (XmlNode childNode in masterNode.ChildNodes)
                {
                    // sta and end are the only children skipped; every other element's text is
                    // taken as a path relative to the drive root.
                    if (childNode.Name != "sta" && childNode.Name != "end")
                    {
                        // Example with drive "C:\" and text "\drs\master\abc.dat": the leading
                        // backslash is trimmed, giving "C:\drs\master\abc.dat", then file
                        // "abc.dat", zip name "abc.zip", save path "C:\drs\master\abc.zip", folder
                        // "C:\drs\master" and remote folder "master".
                        strLocalWindowsFilePath = DekiruProgramDrive + childNode.InnerText.TrimStart('\\');
                        strLocalWindowsFile = Path.GetFileName(strLocalWindowsFilePath);
                        strSaveToFileName = Path.GetFileNameWithoutExtension(strLocalWindowsFile) + ".zip";
                        strSaveToFile = Path.GetDirectoryName(strLocalWindowsFilePath) + "\\" + strSaveToFileName;

                        strLocalWindowsFileFolder = Path.GetDirectoryName(strLocalWindowsFilePath);
                        strRemoteWindowsFolder = Path.GetFileName(strLocalWindowsFileFolder);

                        if (!Directory.Exists(strLocalWindowsFileFolder))
                        {
                            try
                            {
                                // Creation failure is only logged; the download below then fails
                                // into its own catch and is logged too.
                                Directory.CreateDirectory(strLocalWindowsFileFolder);
                            }
                            catch (Exception ex)
                            {
                                RecednMasterDownloads.makelog("RecednMasterのフォルダ(" + strLocalWindowsFileFolder + ")の作成エラー[" + ex.Message + "]" + ex.StackTrace);
                                // エラー対応
                            }

                        }

                        // With the example above this becomes the base URL followed by
                        // "master/abc.zip", so the server is laid out by the local parent folder
                        // name.
                        strRemoteWindowsFile = UpdateURL + strRemoteWindowsFolder + "/" + strSaveToFileName;
                        using (WebClient client = new WebClient())
                        {
                            try
                            {
                                // ファイルのダウンロード
                                // ファイルが存在する場合は削除する
                                try
                                {
                                    // Any earlier zip is removed first; failures such as a locked
                                    // file are ignored and the download itself then succeeds or
                                    // fails.
                                    File.Delete(strSaveToFile);
                                }
                                catch (Exception)
                                {
                                }
                                // DownloadFile blocks until the file is saved; any exception skips
                                // the extraction and the success log entry.
                                client.DownloadFile(strRemoteWindowsFile, strSaveToFile);
                                // The zip is unpacked into the folder it was saved in, which is
                                // also the folder of the target file.
                                ExtractZipFile(strSaveToFile, Path.GetDirectoryName(strLocalWindowsFilePath));

                                RecednMasterDownloads.makelog(strLocalWindowsFilePath + "をダウンロードしました");

                                string workFolder = Path.GetDirectoryName(strLocalWindowsFilePath);
                                if (!workFolder.EndsWith(@"\"))
                                {
                                    workFolder = workFolder + @"\";
                                }

                            }
                            catch (Exception ex)
                            {
                                // エラー対応
                                RecednMasterDownloads.makelog("RecednMaster(" + strRemoteWindowsFile + ")のダウンロードエラー[" + ex.Message + "]" + ex.StackTrace);
                            }
                        }
                    }
                }

            }
            catch (Exception ex)
            {
                // エラー対応
                RecednMasterDownloads.makelog("RecednMasterのダウンロードエラー[" + ex.Message + "]" + ex.StackTrace);
            }

            //RecednMasterInstall.vbs を実行する
            {
                string vbsFileName = "RecednMasterInstall.vbs";
                // The script is located under drs\win3 on the same drive as the XML file.
                string vbsFilePath = Path.Combine(DekiruProgramDrive + @"drs\\win3", vbsFileName);

                /*
                    StartInfo: プロセスの開始情報を保持します。
                    FileName:      プロセスの開始に使用するアプリケーションまたはドキュメントの名前を取得または設定します。
                    Arguments:  プロセスを開始するときに使用する引数を取得または設定します。

                 */
                Process process = new Process();
                process.StartInfo.FileName = "wscript.exe";
                // The script path is the only argument, so wscript runs that script.
                process.StartInfo.Arguments = vbsFilePath;

                // プロセスを開始
                try
                {

                    process.Start();
                    // Blocks until the script exits, so the method does not return before the
                    // installation has finished.
                    process.WaitForExit();

                }
                catch (Exception ex)
                {
                    RecednMasterDownloads.makelog(vbsFilePath + "の実行エラー[" + ex.Message + "]" + ex.StackTrace);
                }

                // Logged even when starting the script failed.
                RecednMasterDownloads.makelog("RecednMasterDownloads Finished");
            }

        }

        /// <summary>
        /// ZIPファイルを解凍
        /// </summary>
        /// <param name="zipFilePath"></param>
        /// <param name="extractPath"></param>
        private static void ExtractZipFile(string zipFilePath, string extractPath)
        {
            Shell32.Shell objShell = new Shell32.Shell();
            // Asking the shell for the zip path returns a folder view of the archive's contents,
            // which is what CopyHere copies from.
            Shell32.Folder ZipFile = objShell.NameSpace(zipFilePath);
            Shell32.Folder Dest = objShell.NameSpace(extractPath);

            // 16 : すべての確認に「すべてはい」で応答する
            Dest.CopyHere(ZipFile.Items(), 16);

            // The shell copy can still be running when CopyHere returns, so the zip is not treated
            // as extracted until this wait ends.
            WaitForCopyHere(Dest, ZipFile);
        }

        private static void WaitForCopyHere(Shell32.Folder destinationFolder, Folder sourceFolder)
        {
            // Only the COM shell copies in the background and is released: a managed folder has
            // copied everything when CopyHere returns.
            if (!Marshal.IsComObject(destinationFolder)) return;
            while (true)
            {
                // The folder holds the downloaded zip and other files too, so its count never equals
                // the zip's: the wait ends once it holds at least as many items.
                if (destinationFolder.Items().Count >= sourceFolder.Items().Count)
                    break;

                // Polls every 100 ms until the destination item count reaches the source count.
                System.Threading.Thread.Sleep(100);
            }
            try
            {
                // Releasing the COM folder, then forcing a collection and waiting for finalizers,
                // lets any remaining runtime wrappers let go of the shell objects before the next
                // file is handled.
                Marshal.ReleaseComObject(destinationFolder);
                GC.Collect();
                GC.WaitForPendingFinalizers();
            }
            catch (InvalidComObjectException)
            {
                // 開放済みならそのまま処理を続ける
            }
        }

        /// <summary>
        /// ドライブ名を取得
        /// </summary>
        /// <returns></returns>
        private static string GetProgramDriveName()
        {
            // プログラムのパスを取得する(COMから呼ばれたときはこのDLLのパス)
            string programpath = (Assembly.GetEntryAssembly() ?? Assembly.GetExecutingAssembly()).Location;
            // ドライブ名を取得する
            string drive = Path.GetPathRoot(programpath);
            // Where paths have no drive, drs is looked up in the working folder, as a path with a
            // drive letter is.
            if (drive == "/")
            {
                // The working folder plus a slash keeps the result ending in a separator, as "C:\"
                // does for a path such as "C:\drs\win3\app.exe", so callers can append
                // "drs\win3\..." directly.
                drive = Directory.GetCurrentDirectory() + "/";
            }

            // The root of the entry program's path, or of this assembly when there is no entry
            // assembly.
            return drive;
        }
        /// <summary>
        /// log出力
        /// </summary>
        /// <param name="logMessage"></param>
        private static void makelog(string logMessage)
        {
            string driveLetter = GetProgramDriveName();

            // ログファイルのパスを指定
            string logFilePath = driveLetter + "drs\\win3\\RecednMasterInstall.log";

            // ログを追加
            try
            {
                // The writer opens in append mode, creating the log file if it does not exist, and
                // is closed after each line.
                using (StreamWriter writer = new StreamWriter(logFilePath, true))
                {
                    writer.WriteLine(DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") + ": " + logMessage);
                }

                Console.WriteLine("ログが追加されました。");
            }
            catch (Exception ex)
            {
                // Logging failures are only printed to the console, so they never interrupt the
                // download or the install.
                Console.WriteLine("ログの追加中にエラーが発生しました: " + ex.Message);
            }
        }
    }
}
