/*
 * Collects timestamped debug lines in a static in-memory list and writes them to a debug text file
 * only when LogOutInCache is called. Errors are appended straight to a separate error file, copied
 * into the same buffer with an "[ERR]" prefix, and shown in a message box if ShowDialog is set.
 * All state is static, so every caller shares one buffer and one error flag.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Windows.Forms;
namespace OnLineSK
{
    /// <summary>
    /// オンライン資格確認チェック処理ログ
    /// </summary>
	public class Logger
	{
        static List<string> logArr = new List<string>();

		public static bool ShowDialog = false;

		public static bool ErrorOccured = false; 

        public static void LogOut(string msg)
        {
            logArr.Add(DateTime.Now.ToString() + " " + msg);
        }

        public static void LogOutInCache()
        {
            // The relative file name resolves against the process's current directory, and the
            // true argument appends rather than overwrites.
            using (System.IO.StreamWriter sw = new System.IO.StreamWriter("OnLineSKDbg.txt", true))
            {
                foreach (String s in logArr)
                {
                    sw.WriteLine(s);
                }
            }
            // The buffer is cleared only after the writer closes, so if opening or writing throws,
            // the buffered lines are kept for a later call.
            logArr.Clear();
        }

        public static void ErrOut(string msg)
        {
            Logger.ErrOut(msg, true);
        }

		public static void ErrOut(string msg, bool errorReturn)
		{
			if (errorReturn)
			{
				ErrorOccured = true;
			}

			using (System.IO.StreamWriter sw = new System.IO.StreamWriter("OnLineSK.err", true))
			{
				sw.WriteLine(DateTime.Now.ToString() + " " + msg);
			}
			LogOut("[ERR]" + msg);

			if (ShowDialog)
			{
				System.Windows.Forms.MessageBox.Show(msg, "エラー");
			} 
		}

        public static void ResetError()
        {
            Logger.ErrorOccured = false;
        }
	}
}
