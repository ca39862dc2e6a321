/*
 * Enables visual styles and runs the Windows Forms message loop on Form1 until that form closes.
 */
using System;
using System.Windows.Forms;

namespace BRAINSファイル更新CDコピー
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
            Application.Run(new Form1());
        }
    }
}
