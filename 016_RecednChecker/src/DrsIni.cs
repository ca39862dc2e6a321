/*
 * Reads settings from an ini file through functions exported by a native library, each call saving
 * the process working folder, switching it to this assembly's folder and restoring it afterwards.
 * Integer values are fetched as text with the default passed in as text, then parsed, falling back
 * to the default when parsing fails. The single shared instance is created on first use of
 * Settings; CheckKihonkoumoku is read once at that moment and cached, while every other property
 * goes back to the file on each read.
 */
using System;
using System.IO;
using System.Reflection;
using System.Text;
using System.Runtime.InteropServices;

namespace RecednChecker
{
    /// <summary>
    /// drs.iniを扱う
    /// </summary>
    public class DrsIni
    {
        // 2. Import 
        [DllImport("cdrs_ini.dll", EntryPoint = "DRS_GetProfileInt")]
        static extern int GetProfileInt(string lpFileName, string lpAppName, string Key, int defaultval);

        /// <summary>
        /// Both read helpers go through this import; the integer helper hands it the default as
        /// text and parses what comes back.
        /// </summary>
        [DllImport("cdrs_ini.dll", EntryPoint = "DRS_GetProfileString")]
        static extern int GetProfileString(string lpFileName, string lpAppName, string lpKeyName, string lpDefault, StringBuilder ReturnedString, int nSize);

        /// <summary>
        /// The only write path: DRSWriteProfileString wraps it in the same folder switch and passes
        /// its integer result back unchanged.
        /// </summary>
        [DllImport("cdrs_ini.dll", EntryPoint = "DRS_WriteProfileString")]
        static extern int WriteProfileString(string lpFileName, string lpAppName, string lpKeyName, string lpString);

        /// <summary>
        /// drs.iniの値を扱う関数
        /// </summary>
        /// <param name="lpFileName"></param>
        /// <param name="lpAppName"></param>
        /// <param name="Key"></param>
        /// <param name="defaultval"></param>
        /// <returns></returns>
        private static int DRSGetProfileInt(string lpFileName, string lpAppName, string Key, int defaultval)
        {
            // The caller's working folder is saved so it can be put back after the native call;
            // the working folder is process-wide, so leaving it switched would change how every
            // later relative path in the process resolves.
            string currentFolder = Directory.GetCurrentDirectory();

            // 現在のフォルダを切り替える
            string providerAssemblyFolder = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location); // /drs/win3
            // The ini file is named only as the relative name drs.ini, so the assembly's own
            // folder is made current while the native code runs.
            Directory.SetCurrentDirectory(providerAssemblyFolder);

            // 1. Declare String
            StringBuilder sBuffer = new StringBuilder(256);

            // 3. dllから値を取得する
            GetProfileString(lpFileName, lpAppName, Key, defaultval.ToString(), sBuffer, 256);

            // 現在のフォルダを復元する
            Directory.SetCurrentDirectory(currentFolder);

            // 数値に変換する
            int value;
            // int.TryParse accepts an optional sign and surrounding white space: "12" gives 12 and
            // "-3" gives -3, while "1.5", "abc" or an empty buffer fail and fall through.
            if (int.TryParse(sBuffer.ToString(), out value))
            {
                return value;
            }
            // Non-numeric text is treated like a missing key, so callers always get either a
            // parsed number or their own default.
            return defaultval;
        }

        /// <summary>
        /// drs.iniの値を扱う関数
        /// </summary>
        /// <param name="lpFileName"></param>
        /// <param name="lpAppName"></param>
        /// <param name="Key"></param>
        /// <param name="defStr"></param>
        /// <returns></returns>
        private static String DRSGetProfileString(string lpFileName, string lpAppName, string Key, string defStr)
        {
            // Same save, switch, call and restore order as the integer helper, but the text is
            // handed back without parsing.
            string currentFolder = Directory.GetCurrentDirectory();

            // 1. Declare String
            StringBuilder sBuffer = new StringBuilder(256);

            // 現在のフォルダを切り替える
            string providerAssemblyFolder = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location); // /drs/win3
            Directory.SetCurrentDirectory(providerAssemblyFolder);

            // 3. dllから値を取得する
            GetProfileString(lpFileName, lpAppName, Key, defStr, sBuffer, 256);

            // 現在のフォルダを復元する
            Directory.SetCurrentDirectory(currentFolder);

            // Whatever the native call put in the 256-character buffer is returned as is, with no
            // trimming and no further substitution of defStr.
            return sBuffer.ToString();
        }

        /// <summary>
        /// drs.iniの値を書き込む関数
        /// </summary>
        /// <param name="lpFileName"></param>
        /// <param name="lpAppName"></param>
        /// <param name="lpKeyName"></param>
        /// <param name="lpString"></param>
        /// <returns></returns>
        private static int DRSWriteProfileString(string lpFileName, string lpAppName, string lpKeyName, string lpString)
        {
            // 現在のフォルダを保存する
            string currentFolder = Directory.GetCurrentDirectory();

            // 現在のフォルダを切り替える
            string providerAssemblyFolder = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location); // /drs/win3
            Directory.SetCurrentDirectory(providerAssemblyFolder);

            // 3. WriteProfileString ini ファイルに書き込む
            int iResult = WriteProfileString(lpFileName, lpAppName, lpKeyName, lpString);

            // 現在のフォルダを復元する
            Directory.SetCurrentDirectory(currentFolder);

            // Passes back the native result unchanged.
            return iResult;
        }

        /// <summary>
        /// インスタンスを生成する
        /// </summary>
        private DrsIni()
        {
            // The constructor is private, so Settings is the only place an instance is made and
            // Init runs once per process.
            Init();
        }

        /// <summary>
        /// 書き込める値は、CheckKihonkoumokuだけなので
        /// それ以外の値は、プロパティから取得する
        /// </summary>
        private void Init()
        {
            // Cached here, so later edits to this key in the ini file are not seen until the
            // process starts again.
            _CheckKihonkoumoku = DRSGetProfileInt("drs.ini", "recednchecker", "CheckKihonkoumoku", 0);
        }

        /// <summary>
        /// 初期化したインスタンスは、1つだけしか作らない
        /// </summary>
        static private DrsIni instance;

        /// <summary>
        /// 設定のインスタンス
        /// </summary>
        public static RecednChecker.DrsIni Settings
        {
            get
            {
                // Lazy creation: the first property access constructs the instance and every later
                // one gets the same object.
                if (instance == null)
                {
                    instance = new DrsIni();
                }
                return instance;
            }
        }

        /// <summary>
        /// YAKKYOKU
        /// </summary>
        public int YAKKYOKU
        {
            // Read from the file on every access, unlike CheckKihonkoumoku.
            get { return DRSGetProfileInt("drs.ini", "madoguchi", "YAKKYOKU", 0); }
        }

        /// <summary>
        /// SkipRecednMasterInstall
        /// </summary>
        public int SkipRecednMasterInstall
        {
            get { return DRSGetProfileInt("drs.ini", "getu", "SkipRecednMasterInstall", 0); }
        }

        /// <summary>
        /// RecednMasterURL: マスタをダウンロードするURL
        /// </summary>
        public string RecednMasterURL
        {
            // RecednMasterDownloads appends a folder name and a zip name directly to this value,
            // so the built-in default ends with a slash.
            get { return DRSGetProfileString("drs.ini", "getu", "RecednMasterURL", "http://updates.example/MasterUpdate/RecednChecker/"); }
        }

        /// <summary>
        /// Set only by Init; there is no setter.
        /// </summary>
        int _CheckKihonkoumoku;
        /// <summary>
        /// CheckKihonkoumoku
        /// </summary>
        public int CheckKihonkoumoku
        {
            get { return _CheckKihonkoumoku; }
        }
    }
}
