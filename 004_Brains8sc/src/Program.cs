/*
 * Starts the Windows Forms app: visual styles and the text-rendering default are set before any
 * window exists, then MainForm runs the message loop.
 */
using System;
using System.Windows.Forms;
using Utility;

namespace Brains8sc移行ツール
{
    /// <summary>プログラムクラス</summary>
    static class Program
    {
        /// <summary>メインエントリーポイントです。</summary>
        [STAThread]
        static void Main()
        {
            Application.EnableVisualStyles();
            Application.SetCompatibleTextRenderingDefault(false);
            Application.Run(new MainForm());
        }
    }
}
