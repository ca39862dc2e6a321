/*
 * Appends timestamped lines to a daily log file per host in Shift_JIS, with Open setting the
 * folder and name prefix that every later Write uses. Write opens and closes the file on each
 * call, and any exception is swallowed, so logging never stops the caller.
 */
using System;
using System.Text;
using System.IO;

namespace gardalio
{
    public class Log
    {
        private static string _AppPath = "";
        private static string _AppName = "";
     
        public static void Open(string AppPath, string AppName)
        {
            _AppPath = AppPath;
            _AppName = AppName;
        }

        public static void Write(string msg, string title1 = "", string title2 = "", bool ErrFlag = false)
        {
            try{
                string msg2 = "";

                string hostname = System.Net.Dns.GetHostName();

                // Gives a name like App_yyyyMMdd_host.log; before Open both fields are empty, so
                // the path starts with a backslash.
                string logfilename = _AppPath + "\\" + _AppName + "_" + DateTime.Now.ToString("yyyyMMdd") + "_" + hostname + ".log";
                using (StreamWriter sw = new StreamWriter(logfilename, true, Encoding.GetEncoding("shift_jis")))
                {
                    msg2 = "[" + DateTime.Now.ToString("HH:mm:ss") + "] ";
                    // Blank or whitespace-only titles are left out, giving lines such as
                    // [HH:mm:ss] [t1] [t2] msg.
                    if (title1.Trim() != "") msg2 += "[" + title1 + "] ";
                    if (title2.Trim() != "") msg2 += "[" + title2 + "] ";
                    msg2 += msg;
                    sw.WriteLine(msg2);
                }
                if (ErrFlag)
                {
                    // Error lines also go to a matching .err file.
                    using (StreamWriter sw = new StreamWriter(logfilename.Replace(".log", ".err"), true, Encoding.GetEncoding("shift_jis")))
                    {
                        sw.WriteLine(msg2);
                    }
                }
            }catch{
            }
        }

    }
}
