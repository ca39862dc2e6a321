/*
 * Supplies process-wide facts and logging: the running assembly's folder and name, a shared logger
 * that Program assigns at start-up, and a list of local account names. getUserLists walks the
 * machine's accounts through the WinNT directory provider. By default it keeps only accounts whose
 * desktop folder exists, building each path from the current user's desktop path. Log writes
 * pipe-separated, timestamped lines to one file per day and opens and closes the file on every
 * call.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Reflection;
using System.Text;
using System.Windows.Forms;
using System.DirectoryServices;

namespace Utility
{
    class AppEnvironment
    {
        /// <summary>
        /// Folder of the executing assembly, not the current directory. Form1 uses it for the log,
        /// the marker file, the template shortcut and the child's working folder.
        /// </summary>
        public static string AppPath = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
        public static string AppName = Assembly.GetExecutingAssembly().GetName().Name;
        /// <summary>
        /// Null until Main assigns it, so every use in Form1 depends on Main having run first.
        /// </summary>
        public static Log Logger = null;


        //システム内のアカウント名取得（アクセス可能なデスクトップがある人）
        public static string[] getUserLists(bool existDesktopOnly = true)
        {
            string[] ret = null;
            try
            {
                string user_name = System.Environment.UserName.ToLower();
                string desktop_dir = System.Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory).ToLower();
                int user_pos = desktop_dir.LastIndexOf(Path.DirectorySeparatorChar + user_name + Path.DirectorySeparatorChar, StringComparison.Ordinal);

                int userCount = 0;
                // The WinNT provider lists all of the local machine's objects, groups included,
                // hence the filter on the User schema class.
                DirectoryEntry ent = new DirectoryEntry("WinNT://" + System.Environment.MachineName);
                foreach (System.DirectoryServices.DirectoryEntry child in ent.Children)
                {
                    if (child.SchemaClassName == "User")
                    {
                        if (existDesktopOnly)
                        {
                            // If the name is not a separate path segment (user_pos is -1), every
                            // occurrence of the user name in the path is replaced instead.
                            if (Directory.Exists(user_pos < 0 ? desktop_dir.Replace(user_name, child.Name.ToLower())
                                : desktop_dir.Substring(0, user_pos + 1) + child.Name.ToLower() + desktop_dir.Substring(user_pos + 1 + user_name.Length)))
                            {
                                // The array grows by one per accepted account and follows the
                                // directory's listing order; ret stays null when no account
                                // qualifies, so callers get null, not an empty array.
                                System.Array.Resize(ref ret, userCount + 1);
                                ret[userCount] = child.Name;
                                userCount++;
                            }
                        }
                        else
                        {
                            System.Array.Resize(ref ret, userCount + 1);
                            ret[userCount] = child.Name;
                            userCount++;
                        }
                    }
                }
            }
            catch
            {
                // Any failure, such as the provider being unreachable, reaches the caller
                // unchanged.
                throw;
            }

            return ret;
        }
    }

    #region ﾛｸﾞ
    public class Log
    {
        string _LogFile;

        public Log(string dir, string appName)
        {
            if (!Directory.Exists(dir))
            {
                Directory.CreateDirectory(dir);
            }
            // The name is the app name plus the day's yyyyMMdd stamp; the directory is created
            // just before, so later writes have a folder.
            _LogFile = dir + @"\" + appName + "_" + DateTime.Now.ToString("yyyyMMdd") + ".log";
            // Deleting an existing file for the same day means each new Log starts that day's file
            // empty. A failed delete is recorded by Error in that same file.
            if (File.Exists(_LogFile))
            {
                try
                {
                    File.Delete(_LogFile);
                }
                catch (Exception ex)
                {
                    this.Error(ex);
                }
            }
        }

        /// <summary>
        /// Writes one line: the timestamp, the level padded to five characters, each non-empty
        /// title followed by a pipe, then the message. For example: yyyy-MM-dd HH:mm:ss|info
        /// |Arg|value.
        /// </summary>
        public void Info(string msg, string title1 = "", string title2 = "", string title3 = "")
        {
            StringBuilder strMsg = new StringBuilder();
            strMsg.Append(DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss"));
            strMsg.Append("|info |");
            if (title1 != "") strMsg.Append(title1).Append("|");
            if (title2 != "") strMsg.Append(title2).Append("|");
            if (title3 != "") strMsg.Append(title3).Append("|");
            strMsg.Append(msg);
            // Append mode, closed after each line, so no handle is held between calls; text is
            // written as Shift_JIS.
            using (StreamWriter sw = new StreamWriter(_LogFile, true, Encoding.GetEncoding("shift_jis")))
            {
                sw.WriteLine(strMsg.ToString());
            }
        }

        public void Debug(string msg, string title1 = "", string title2 = "", string title3 = "")
        {
            StringBuilder strMsg = new StringBuilder();
            strMsg.Append(DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss"));
            strMsg.Append("|debug|");
            if (title1 != "") strMsg.Append(title1).Append("|");
            if (title2 != "") strMsg.Append(title2).Append("|");
            if (title3 != "") strMsg.Append(title3).Append("|");
            strMsg.Append(msg);
            using (StreamWriter sw = new StreamWriter(_LogFile, true, Encoding.GetEncoding("shift_jis")))
            {
                sw.WriteLine(strMsg.ToString());
            }
        }

        /// <summary>
        /// Records only the exception's message, without its type or stack trace.
        /// </summary>
        public void Error(Exception ex)
        {
            StringBuilder strMsg = new StringBuilder();
            strMsg.Append(DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss"));
            strMsg.Append("|Error|");
            strMsg.Append(ex.Message);
            using (StreamWriter sw = new StreamWriter(_LogFile, true, Encoding.GetEncoding("shift_jis")))
            {
                sw.WriteLine(strMsg.ToString());
            }
        }

        public void Error(string msg, string title1 = "", string title2 = "", string title3 = "")
        {
            StringBuilder strMsg = new StringBuilder();
            strMsg.Append(DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss"));
            strMsg.Append("|Error|");
            if (title1 != "") strMsg.Append(title1).Append("|");
            if (title2 != "") strMsg.Append(title2).Append("|");
            if (title3 != "") strMsg.Append(title3).Append("|");
            strMsg.Append(msg);
            using (StreamWriter sw = new StreamWriter(_LogFile, true, Encoding.GetEncoding("shift_jis")))
            {
                sw.WriteLine(strMsg.ToString());
            }
        }

    }
    #endregion ﾛｸﾞ
}
