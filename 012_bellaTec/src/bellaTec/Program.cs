/*
 * Entry point: turns on visual styles, then creates the shared log before any form exists, since
 * Form1's handlers write to it, and runs Form1 until it closes.
 */
using System;
using System.Windows.Forms;
using Utility;

namespace bellaTec
{
    static class Program
    {
        /// <summary>
        /// アプリケーションのメイン エントリ ポイントです。
        /// </summary>

        [STAThread]
        static void Main()
        {
            Application.EnableVisualStyles();
            Application.SetCompatibleTextRenderingDefault(false);
            Utility.AppEnvironment.Logger = new Utility.Log(Utility.AppEnvironment.AppPath, Utility.AppEnvironment.AppName);
            Application.Run(new Form1());
        }
    }
}
