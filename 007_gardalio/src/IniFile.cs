/*
 * Reads and writes key values in an INI file through the Windows kernel32 profile-string
 * functions, with the file path fixed at construction. The indexer reads with an empty default and
 * writes straight through, while GetValue lets the caller pick the default; each read uses a
 * 256-character buffer, so longer values come back cut short.
 */
using System.Text;
using System.Runtime.InteropServices;
/// <summary>
/// iniファイルを扱います。
/// </summary>

namespace gardalio
{
    public class IniFile
    {
        [DllImport("kernel32.dll", EntryPoint = "GetPrivateProfileString")]
        private static extern int GetPrivateProfileString(string lpApplicationName,
            string lpKeyName, string lpDefault,
           System.Text.StringBuilder lpReturnedstring, int nSize, string lpFileName);

        [DllImport("kernel32.dll", EntryPoint = "WritePrivateProfileString")]
        private static extern int WritePrivateProfileString(string lpApplicationName,
            string lpKeyName, string lpstring, string lpFileName);
        
        private string filePath;

        /// <summary>
        /// コンストラクタ(ファイルのパスを取得)
        /// </summary>
        /// <param name="filePath"></param>
        public IniFile(string filePath)
        {
            this.filePath =filePath;
        }

        /// <summary>
        /// Inifileの設定
        /// </summary>
        public string this[string section, string key]
        {
            get
            {
                var bldr = new System.Text.StringBuilder(256);
                // The returned length is ignored; a missing section or key yields the empty
                // default, so an absent key and an empty value look the same.
                GetPrivateProfileString(section, key, string.Empty, bldr, bldr.Capacity, this.filePath);

                return bldr.ToString();
            }

            set
            {
                // Under the Windows API, a null value deletes the key rather than writing an empty
                // string.
                WritePrivateProfileString(section, key, value, this.filePath);
            }
        }
        /// <summary>
        /// Inifileの値を取得
        /// </summary>
        public string GetValue(string section, string key,string defaultvalue)
        {
            var bldr = new System.Text.StringBuilder(256);
            GetPrivateProfileString(section, key, defaultvalue, bldr, bldr.Capacity, this.filePath);

            return bldr.ToString();
        }
    }
}
