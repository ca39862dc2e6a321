/*
 * Saves and loads Settings as an XML file in comfn.AppPath named after comfn.AppName, using
 * XmlSerializer and UTF-8 without a byte order mark. Read returns null when the file is missing or
 * cannot be deserialized, because its exceptions are discarded, and replaces an interval of 0 with
 * 500; Write replaces the whole file.
 */
namespace Utility {
    using System;
    using System.Drawing;
    using System.IO;
    using System.Text;
    using System.Xml.Serialization;

    #region Settings クラス
    /// <summary>
    /// XmlSerializer writes and reads these public fields by name, so renaming one makes older
    /// files load that field with its default value.
    /// </summary>
    public class Settings {
        /// <summary>
        /// ウィンドウの位置
        /// </summary>
        public Point FormLocation;
        /// <summary>
        /// カルテバージョン
        /// </summary>
        public string Monica;
        /// <summary>
        /// サーバー監視間隔(ms) ※ゼロの場合は500msとして読み込む
        /// </summary>
        public int interval;
        public bool isGetShinryokoui;
        /// <summary>
        /// DEBUG用：情報を取得しないで全てデフォルト値で処理する
        /// </summary>
        public bool isDebug;
        /// <summary>
        /// 自動アップデートにおけるソースのパス
        /// </summary>
        public string UpdateSourceDir;
        /// <summary>
        /// RefWatcher事前取得モードで起動する
        /// RefWatcherは処理速度を向上させるために、常にRSRefのWatch処理を起動させておくモード
        /// 経過観察時間に左右されずに、直ちにController処理を行う
        /// </summary>
        public bool is7sbMode;
    }
    #endregion

    internal class Env {
        #region XMLファイルの読み込み
        /// <summary>
        /// 設定値の読み込み
        /// </summary>
        /// <remarks></remarks>
        public static Settings Read() {
            string path = comfn.AppPath + @"\" + comfn.AppName + ".xml";

            Settings obj = null;

            try {
                XmlSerializer serializer = new XmlSerializer(typeof(Settings));
                StreamReader sr = new StreamReader(path, new UTF8Encoding(false));
                obj = (Settings)serializer.Deserialize(sr);
                sr.Close();
            } catch (Exception ex) {  }
            //念の為、誤ってinterval値ゼロ設定されていた場合500msにセットしておく。
          if (obj != null && obj.interval == 0) {
            obj.interval = 500;
          }
            return obj;

        }
        #endregion

        #region XMLファイルの書き込み
        /// <summary>
        /// 設定値を保存する
        /// </summary>
        /// <param name="obj"></param>
        /// <remarks></remarks>
        public static void Write(Settings obj) {
          string path = comfn.AppPath + @"\" + comfn.AppName + ".xml";
          
          try {
                XmlSerializer serializer = new XmlSerializer(typeof(Settings));
                // append is false, so an existing file is replaced.
                StreamWriter sw = new StreamWriter(path, false, new UTF8Encoding(false));
                serializer.Serialize(sw, obj);
                sw.Close();
            } catch (Exception ex) { throw; }

        }
        #endregion
    }
}
