/*
 * Shared helpers: error reporting that shows a warning box and writes to the log, lenient number
 * parsing, hex conversions, and byte-based string functions that measure text in Shift_JIS bytes,
 * so a double-byte character counts as two. The byte helpers encode the string, cut the byte array
 * and decode the slice back. MidB also trims characters split at either edge of the slice and pads
 * the result with spaces to the requested byte width.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text;
using System.Windows.Forms;

namespace gardalio {
    class comfn {
        public static Color BackColorEnter = Color.MistyRose;
        public static Color BackColorLeave = Color.White;
        public const string CrLf = "\r\n";
        public const string Tab = "\t";
        /// <summary>
        /// Encoding name used by MidB, LenB and RightB.
        /// </summary>
        public const string Shift_JIS = "Shift_JIS";


        /// <summary>
        /// メッセージ表示、ログ出力
        /// </summary>
        public static void MessageBoxShow(string Msg, string Caption, bool ShowMsgbox = true) {
            string executablepath = System.Reflection.Assembly.GetExecutingAssembly().Location;
            string executabledir = Path.GetDirectoryName(executablepath);
            string ProductName = Application.ProductName;

            try {
                if (ShowMsgbox == true) {
                    // The caption is the product name followed by the caller's Caption, such as
                    // ".Read()".
                    System.Windows.Forms.MessageBox.Show(Msg, ProductName + Caption, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                }
                // Logging happens whether or not the box is shown, so ShowMsgbox false gives a
                // log-only report.
                Log.Write(Msg, Caption, "ERR", false);
            } catch (Exception ex) {
                // If showing or logging throws, that exception's message is shown in a box, even
                // when ShowMsgbox was false.
                System.Windows.Forms.MessageBox.Show(ex.Message, ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }


        /// <summary>
        /// 数値であるか
        /// </summary>
        public static bool IsNumeric(string stTarget) {
            double dblTemp;
            // NumberStyles.Any with a null provider uses the current culture and accepts signs,
            // separators, currency symbols and exponents; only the success flag is returned.
            return double.TryParse(stTarget, System.Globalization.NumberStyles.Any,
                null, out dblTemp);
        }


        /// <summary>
        /// 数値にキャスト
        /// </summary>
        public static double ToNumber(string varTarget) {
            double result = 0;

            try {
                // A string is never DBNull, so this passes for every string; a null string throws
                // on ToString and the catch returns 0.
                if (System.Convert.IsDBNull(varTarget) == false) {
                    varTarget = varTarget.ToString().Replace("/", "");
                    varTarget = varTarget.ToString().Replace(":", "");
                    varTarget = varTarget.ToString().Replace(",", "");
                    // The decimal point is removed too, so "1.5" becomes 15 and "12:30" becomes
                    // 1230.
                    varTarget = varTarget.ToString().Replace(".", "");
                    varTarget = varTarget.ToString().Replace("・", "");
                    varTarget = varTarget.ToString().Replace("'", "");
                    varTarget = varTarget.ToString().Replace("年", "");
                    varTarget = varTarget.ToString().Replace("月", "");
                    varTarget = varTarget.ToString().Replace("日", "");
                    // Text that is still not numeric after stripping yields 0.
                    if (comfn.IsNumeric(varTarget)) {
                        result = double.Parse(varTarget);
                    }
                }
            } catch {
            }

            return result;
        }


        /// <summary>
        /// 引数で渡した16進数文字列を 10進数の数値にして返す
        /// 
        /// [ 0x4E → 78, ]
        /// </summary>
        /// <param name="Hex">16進数文字列</param>
        public static int HexToDec(string Hex) {
            // "0x4E" becomes "4E" and then 78; Convert.ToInt32 throws on an empty string or a
            // non-hex digit.
            Hex = Hex.Replace("0x", "");
            return Convert.ToInt32(Hex, 16);
        }


        /// <summary>
        /// 数字 → 16進数
        /// </summary>
        public static string Hex(int num) {
            // Digits come out lower-case and single digits are padded: 5 gives "05", 255 gives
            // "ff", and 256 gives "100" unpadded.
            string str = Convert.ToString(num, 16);
            if (str.Length == 1) {
                str = "0" + str;
            }
            return str;
        }


        /// <summary>
        /// バイト単位でデータを抽出する
        /// </summary>
        public static string MidB(string sData, int nStart, int nLen) {
            // Stringが受け取るデータ長Byte数を
            // 制限した値
            int iOutBufferByteNum = nLen;

            // StringデータをShift_JISに変換
            Encoding enc = Encoding.GetEncoding(Shift_JIS);
            // 変換したデータに対して、受け取りたい
            // スタート位置から受け取りたいサイズで仕分けを実施
            byte[] ret = enc.GetBytes(sData);

            // nStart is 1-based; a start past the last byte returns an empty string.
            if (ret.Length < nStart) {
                return "";
            }

            // Example: "abc" (3 bytes) with nStart 2 and nLen 5 shortens nLen to 2, giving "bc",
            // later padded to "bc   ".
            if (ret.Length < (nStart - 1 + nLen)) {
                nLen = (ret.Length) - (nStart - 1);
            }

            string dataOverLoop = enc.GetString(ret, nStart - 1, nLen);

            // MidBで放り込む時にShift-jisの文字コードで
            // 切れた場合に_を挿入するのではなく、正常な文字に直してしまうのを防ぐ（前半から開始）
            string strFore = enc.GetString(ret, 0, nStart);
            // The last character decoded from the first nStart bytes is the one covering the start
            // byte; if the slice begins with a different character, the slice started inside a
            // double-byte character and that first character is dropped.
            char testFoS = sData[(strFore.Length) - 1];
            if (dataOverLoop != "" && testFoS != dataOverLoop[0]) {
                dataOverLoop = dataOverLoop.Substring(1);
            }

            // MidBで放り込む時にShift-jisの文字コードで
            // 切れた場合に_を挿入するのではなく、正常な文字に直してしまうのを防ぐ（後半から終了）
            strFore = enc.GetString(ret, 0, (nStart - 1 + nLen));
            // The same test at the end byte drops a final character cut in half.
            char testFoE = sData[(strFore.Length) - 1];
            if (dataOverLoop != "" && testFoE != dataOverLoop[dataOverLoop.Length - 1]) {
                dataOverLoop = dataOverLoop.Substring(0, dataOverLoop.Length - 1);
            }

            // 規定値に足りない場合は半角スペースでパディングする
            if (LenB(dataOverLoop) < iOutBufferByteNum) {
                dataOverLoop = dataOverLoop + new string(' ', iOutBufferByteNum - LenB(dataOverLoop));
            }

            return dataOverLoop;
        }


        /// <summary>
        /// バイト数を返す
        /// </summary>
        public static int LenB(string value) {
            int iResult = 0;
            // An empty string gives 0 without encoding; otherwise, for example, "aあ" counts 3
            // bytes.
            if (value != "") {
                iResult = Encoding.GetEncoding(Shift_JIS).GetByteCount(value);
            }
            return iResult;
        }


        /// <summary>
        /// バイト単位で右からデータを抽出する
        /// </summary>
        public static string RightB(string value, int length) {
            Encoding enc = Encoding.GetEncoding(Shift_JIS);
            // PadLeft pads by characters, so "ab" with length 4 becomes "  ab" and the last 4
            // bytes are returned whole.
            byte[] enc_str = enc.GetBytes(value.PadLeft(length));
            int nStart = 0;
            nStart = enc_str.Length - length;

            return enc.GetString(enc_str, nStart, length);
        }


        /// <summary>
        /// 16進数文字列をbyteに変換する
        /// </summary>
        public static byte[] StringToBytes(string str) {
            List<byte> result = new List<byte>();
            // Each pair of hex digits becomes one byte, so "0aff" gives {10, 255}; an odd final
            // digit is ignored.
            for (int i = 0; i < (str.Length / 2); i++) {
                result.Add(Convert.ToByte(str.Substring(i * 2, 2), 16));
            }
            return result.ToArray();
        }


    }
}
