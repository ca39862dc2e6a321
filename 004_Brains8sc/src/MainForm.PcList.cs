/*
 * Keeps the folder holding the running assembly in a static field and declares PcList, a plain
 * record of per-PC values (name, IP, product name, folder, timestamp, credentials and two flags)
 * that has no behavior of its own.
 */
using System;
using System.DirectoryServices;
using System.IO;
using System.Windows.Forms;
using System.Management;
using Utility;

namespace Brains8sc移行ツール
{
    /// <summary>メインフォーム</summary>
    public partial class MainForm : System.Windows.Forms.Form
    {
        /// <summary>アプリケーションパス</summary>
        private static String _AppPath = Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location);
        private class PcList
        {
            public Boolean check;
            public String PC;
            public String IP;
            public String ProductName;
            public String DrsDir;
            public String Updated;
            public Boolean NetworkMode;
            public String User;
            public String Password;
        }
    }
}
