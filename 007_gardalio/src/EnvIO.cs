/*
 * Loads and saves the program's settings as XML in a file beside the executable, named after the
 * assembly with "Setting.xml" appended. EnvXml is the serialized shape: its public fields become
 * elements, and XmlSerializer needs its parameterless constructor to create it. Read returns null
 * when the file is missing or cannot be parsed, reporting parse failures through
 * comfn.MessageBoxShow, with the message box optional. Write replaces the whole file from the
 * given object.
 */
using System;
using System.Text;
using System.IO;
using System.Xml.Serialization;
using System.Windows.Forms;
using System.Reflection;

namespace gardalio {
    /// <summary>
    /// 環境ファイルの設定
    /// </summary>
    public class EnvXml {
        /// <summary>
        /// DRS.exeの配置されているフォルダ
        /// </summary>
        public string DrsDir;

        /// <summary>
        /// ログ出力ディレクトリ
        /// </summary>
        public string LogDir;

        public string ServerDrsDir;

        public bool M16;

        public bool Oracle;

        public string OraUid;

        public string OraPwd;

        public string OraDns;

        public string DrstblInfo_SourceCsv;

        public bool DrstblInfo_UseTimer;

        public int DrstblInfo_TimerInterval;

        public string KHSourceDir;

        public string KHDestDir;

        public EnvXml() {
        }

    }

    /// <summary>
    /// 環境ファイルのIO
    /// </summary>
    class Env {
        /// <summary>
        /// 環境ファイルの読込
        /// </summary>
        public static EnvXml Read(bool ShowErrorMsg = true) {
            // EXEファイル置き場
            string executabledir = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);

            // EXEファイル名
            string executablename = Assembly.GetExecutingAssembly().GetName().Name;

            // 設定ファイル
            string settingFile = executabledir + @"\" + executablename + "Setting.xml";

            // Null is returned when the file does not exist, so callers such as getFiletblKHdir
            // must check for it.
            EnvXml envData = null;
            if (File.Exists(settingFile)==true) {
                try {
                    XmlSerializer serializer = new XmlSerializer(typeof(EnvXml));
                    // UTF-8 without a byte order mark, the same encoding Write uses.
                    StreamReader sr = new StreamReader(settingFile, new UTF8Encoding(false));
                    envData = (EnvXml)serializer.Deserialize(sr);
                    sr.Close();
                } catch (Exception ex) {
                    // Passing ShowErrorMsg false still logs the error but shows no box.
                    comfn.MessageBoxShow(ex.Message, ".Read()", ShowErrorMsg);
                }
            }

            return envData;
        }


        /// <summary>
        /// 環境ファイルの書込
        /// </summary>
        public static void Write(EnvXml obj) {
            string executabledir = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
            string executablename = Assembly.GetExecutingAssembly().GetName().Name;
            // For an assembly named Tool in C:\App this is C:\App\ToolSetting.xml, the same path
            // Read builds.
            string settingFile = executabledir + @"\" + executablename + "Setting.xml";

            try {
                XmlSerializer serializer = new XmlSerializer(typeof(EnvXml));
                // The append flag is false, so any existing file is overwritten rather than
                // extended.
                StreamWriter sw = new StreamWriter(settingFile, false, new UTF8Encoding(false));
                serializer.Serialize(sw, obj);
                sw.Close();
            } catch (Exception ex) {
                comfn.MessageBoxShow(ex.Message, ".Write()");
            }
        }
    }
}
