/*
 * Appends timestamped, level-tagged lines to a Shift_JIS text file. The constructor creates the
 * directory if needed and fixes the file name from the application name and the current date, so
 * an instance kept past midnight keeps writing to the earlier day's file. Each write method builds
 * one line, opens the file for appending, writes the line and closes the file again, so no handle
 * is held between calls.
 */
using System;
using System.IO;
using System.Text;

namespace Utility
{
	/// <summary>
	/// ログクラス
	///  info		: 情報ログ出力
	///  warn		: 警告ログ出力
	///  error		: エラーログ出力
	/// </summary>
    public class Log {
        /// <summary>ログファイル</summary>
        private string _LogFile;

        //--------------------------------------
        /// <summary>
        /// コンストラクタ
        ///  ログディレクトリ作成
        ///  ログファイル名作成
        /// </summary>
		/// <param name="dir">ログ出力先ディレクトリ</param>
		/// <param name="appName">アプリケーション名</param>
		/// <returns>なし</returns>
        //--------------------------------------
        public Log(string dir, string appName){

            // ログディレクトリがなければ作成する
            if (!System.IO.Directory.Exists(dir)){
                // CreateDirectory also creates any missing parent directories.
                System.IO.Directory.CreateDirectory(dir);
            }

            // ログファイル名を生成("ログ出力ディレクトリ名\アプリケーション名_yyyyMMdd.log")
            _LogFile = dir + "\\" + appName + "_" + DateTime.Now.ToString("yyyyMMdd") + ".log";
        }

        //--------------------------------------
        /// <summary>
        /// 情報ログ出力
        /// </summary>
		/// <param name="msg">出力メッセージ</param>
		/// <param name="title1">タイトル①(省略可能)</param>
		/// <param name="title2">タイトル②(省略可能)</param>
		/// <param name="title3">タイトル③(省略可能)</param>
        /// <returns></returns>
        //--------------------------------------        
        public void Info(string msg, string title1 = "", string title2 = "", string title3 = "") {
            // ------- ファイル書き込み --------

            //一連の文字列を連結て本文作成
            StringBuilder sb = new StringBuilder();
            // Layout is timestamp|level|titles|message; Info("done", "Load", "", "Step") gives
            // "<yyyy-MM-dd HH:mm:ss>|info |Load|Step|done".
            sb.Append(DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss"));
            // The level tag is padded to five characters ("info ", "debug", "Error") so the
            // message columns line up across levels.
            sb.Append("|info |");
            // Empty titles are dropped with no placeholder, so a title's column shifts when an
            // earlier one is empty; a null title is not equal to "" and still adds an empty field
            // with its "|".
            if (title1 != "") sb.Append(title1).Append("|");
            if (title2 != "") sb.Append(title2).Append("|");
            if (title3 != "") sb.Append(title3).Append("|");
            sb.Append(msg);

            // 本文をファイルに出力
            using (var sw = new StreamWriter(_LogFile, true, Encoding.GetEncoding(Const.Shift_JIS))) {
                    // The writer was opened with append set to true, so the file is created on the
                    // first write and extended afterwards; leaving the using block flushes and
                    // closes it.
                    sw.WriteLine(sb.ToString());
            }
        }

        //--------------------------------------
        /// <summary>
        /// デバッグログ出力
        /// </summary>
		/// <param name="msg">出力メッセージ</param>
		/// <param name="title1">タイトル①(省略可能)</param>
		/// <param name="title2">タイトル②(省略可能)</param>
		/// <param name="title3">タイトル③(省略可能)</param>
        /// <returns></returns>
        //--------------------------------------        
        public void Debug(string msg, string title1 = "", string title2 = "", string title3 = "") {
                        // ------- ファイル書き込み --------

            //一連の文字列を連結て本文作成
            StringBuilder sb = new StringBuilder();
            sb.Append(DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss"));
            // Same layout as Info with the "debug" tag; nothing here filters by level, so every
            // Debug call is written.
            sb.Append("|debug|");
            if (title1 != "") sb.Append(title1).Append("|");
            if (title2 != "") sb.Append(title2).Append("|");
            if (title3 != "") sb.Append(title3).Append("|");
            sb.Append(msg);

            // 本文をファイルに出力
            using (var sw = new StreamWriter(_LogFile, true, Encoding.GetEncoding(Const.Shift_JIS))) {
                    sw.WriteLine(sb.ToString());
            }
        }

        //--------------------------------------
        /// <summary>
        /// エラーログ出力
        /// </summary>
		/// <param name="ex">Exception</param>
        /// <returns></returns>
        //--------------------------------------        
        public void Error(Exception ex) {
            // ------- ファイル書き込み --------

            //一連の文字列を連結て本文作成
            StringBuilder sb = new StringBuilder();
            sb.Append(DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss"));
            sb.Append("|Error|");
            // Only the exception's Message is written, with no type, stack trace, inner exception
            // or titles; a null ex throws NullReferenceException here.
            sb.Append(ex.Message);
          
            // 本文をファイルに出力
            using (var sw = new StreamWriter(_LogFile, true, Encoding.GetEncoding(Const.Shift_JIS))) {
                    sw.WriteLine(sb.ToString());
            }

        }

        //--------------------------------------
        /// <summary>
        /// エラーログ出力
        /// </summary>
		/// <param name="msg">出力メッセージ</param>
		/// <param name="title1">タイトル①(省略可能)</param>
		/// <param name="title2">タイトル②(省略可能)</param>
		/// <param name="title3">タイトル③(省略可能)</param>
        /// <returns></returns>
        //--------------------------------------        
        public void Error(string msg, string title1 = "", string title2 = "", string title3 = "") {
            // ------- ファイル書き込み --------

            //一連の文字列を連結て本文作成
            StringBuilder sb = new StringBuilder();
            sb.Append(DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss"));
            // Same layout as Info with the "Error" tag, the tag the Exception overload also uses,
            // so both kinds look alike in the file.
            sb.Append("|Error|");
            if (title1 != "") sb.Append(title1).Append("|");
            if (title2 != "") sb.Append(title2).Append("|");
            if (title3 != "") sb.Append(title3).Append("|");
            sb.Append(msg);

            // 本文をファイルに出力
            using (var sw = new StreamWriter(_LogFile, true, Encoding.GetEncoding(Const.Shift_JIS))) {
                    sw.WriteLine(sb.ToString());
            }
        }
    }
}
