/*
 * Sets the shared logger to write into the application folder under the application's name, then
 * runs Form1 on the STA thread until it closes.
 */
using System;
using System.Windows.Forms;
using Utility;

namespace sollaVan_MasterMente
{
    static class Program
    {
        /// <summary>
        /// アプリケーションのメイン エントリ ポイントです。
        /// </summary>
        [STAThread]
        static void Main()
        {
            // ログはアプリケーションフォルダに出力する
            Const.Logger = new Log(Const.AppPath, Const.AppName);

            Application.EnableVisualStyles();
            Application.SetCompatibleTextRenderingDefault(false);
            Application.Run(new Form1());
        }
    }
}
