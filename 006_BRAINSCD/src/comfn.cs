/*
 * Static helpers shared by the screens. They cover error reporting (a warning dialog plus an
 * append to Err.log beside the executable) and number and date conversions: separator stripping,
 * Japanese era formatting, age, a packed integer date and a hex-coded birth date. There are also
 * hex and Shift_JIS byte-length helpers, plus queries and actions on the local machine: host name,
 * IPv4 address, OS level, process checks and kills, and recursive deletion that clears read-only
 * flags first. ToNumber gates ChangeWareki, HexToDec feeds gfMakeBirthDay, and the packed-date
 * converters report errors through MessageBoxShow. Several methods parse without a catch and let
 * exceptions reach the caller.
 */
using System;

using System.Text;
using System.Windows.Forms;
using System.Diagnostics;
using System.Net;
using System.Net.Sockets;
using System.Net.NetworkInformation;
using System.Reflection;
using System.IO;
using System.Globalization;
using Microsoft.Win32;






namespace BRAINSファイル更新CDコピー
{
    class comfn
    {

        #region 各画面共通関数
        /// <summary>
        /// 改行文字
        /// </summary>
        public const string CrLf = "\r\n";
            
        #region MessageBoxShow
        /// <summary>
        /// The dialog title is the product name followed by Caption; with ShowMsgbox false, only
        /// the log entry is written.
        /// </summary>
        public static void MessageBoxShow(String Msg, String Caption, bool ShowMsgbox = true)
        {
            string ProdectNm = Application.ProductName;
            string ExePath = System.IO.Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
            string errLogFile = ExePath + @"\Err.log";

            try
            {
                if (ShowMsgbox)
                {
                    MessageBox.Show(Msg, ProdectNm + Caption,
                                MessageBoxButtons.OK, MessageBoxIcon.Warning);
                }
                // Appends in Shift_JIS to Err.log in the executable's folder, creating it if
                // absent. Each entry is a dashed rule, a timestamp line, the product name and the
                // message prefixed with >, and WriteLine adds a blank line after it.
                using (StreamWriter sw = new StreamWriter(errLogFile, true, System.Text.Encoding.GetEncoding("shift_jis")))
                {
                    string inserttxt = "";
                    inserttxt += "-----------------------------------------------------------------------------------------\r\n";
                    inserttxt += "■ " + DateTime.Now.ToString("yyyy/MM/dd HH:mm:ss") + " ■\r\n";
                    inserttxt += ProdectNm + CrLf;
                    inserttxt += ">" + Msg + CrLf;

                    sw.WriteLine(inserttxt);
                }
            }
            catch (Exception e)
            {
                // A failure to write the log is reported in a dialog holding the exception
                // message, even when ShowMsgbox is false.
                MessageBox.Show(e.Message, ProdectNm,
                            MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }
        #endregion

        #region 数値に変換可能かチェックする関数
        public static bool IsNumeric(string stTarget)
        {
            double dbNum;
            // NumberStyles.Any with the current culture accepts signs, currency symbols,
            // parentheses, thousands separators, exponents and surrounding white space, e.g.
            // (1,000) passes.
            return Double.TryParse(stTarget, NumberStyles.Any, null, out dbNum);
        }

        #endregion

        #region 全角数字、半角数字を数値に変換する関数

        public static double ToNumber(string varTarget)
        {
            double dblReturn = 0;
            try
            {
                if (Convert.IsDBNull(varTarget))
                {
                }
                else
                {
                    // Removing separators turns 1,234 into 1234 and 12:30 into 1230; a null
                    // argument throws here and the method returns 0.
                    varTarget = varTarget.ToString().Replace("/", "");
                    varTarget = varTarget.ToString().Replace(":", "");
                    varTarget = varTarget.ToString().Replace(",", "");
                    varTarget = varTarget.ToString().Replace("年", "");
                    varTarget = varTarget.ToString().Replace("月", "");
                    varTarget = varTarget.ToString().Replace("日", "");

                    // Non-numeric text returns 0. A form that IsNumeric accepts but Double.Parse's
                    // default style rejects, such as one with a currency symbol, throws and also
                    // returns 0.
                    if (comfn.IsNumeric(varTarget))
                    {
                        dblReturn = Double.Parse(varTarget);
                    }
                }
            }
            catch
            {
            }
            return dblReturn;
        }

        #endregion

        #region 西暦和暦変換
        public static string ChangeWareki(string strSeireki, bool space = false, int opt = 0)
        {
            if (strSeireki == "") return "";
            // Text with no numeric value after stripping the date separators gives an empty result
            // before any parsing.
            if (ToNumber(strSeireki) == 0) return "";
            try
            {
                CultureInfo ci = new CultureInfo("ja-JP", true);
                ci.DateTimeFormat.Calendar = new System.Globalization.JapaneseCalendar();
                // Parsing uses the current culture; only the output uses the Japanese calendar, so
                // gg gives the era name and yy the two-digit year within that era.
                DateTime dtm = DateTime.Parse(strSeireki);
                string ret = dtm.ToString("ggyy年MM月dd日", ci);
                // space switches to unpadded month and day with spaces between the parts.
                if (space) ret = dtm.ToString("gg yy年 M月 d日", ci);
                // opt 1 shortens the four listed era names to one Latin letter, e.g. 平成 becomes H;
                // any other era name stays as formatted.
                if (opt == 1) {
                    ret = ret.Replace("明治", "M");
                    ret = ret.Replace("大正", "T");
                    ret = ret.Replace("昭和", "S");
                    ret = ret.Replace("平成", "H");
                }
                return ret;
            }
            catch { return ""; };

        }
        #endregion
        #region 和暦西暦変換

        public static string ChangeSeireki(string Target)
        {
            // No catch: text that DateTime.Parse cannot read throws to the caller.
            if (Target == "") return "";
            else return DateTime.Parse(Target).ToString("yyyy/MM/dd");
        }

        #endregion

        #region 年齢の取得
        public static string Age(string birthday)
        {
            if (birthday == "") return "";
            #region 年齢を求める

            //生年月日
            DateTime birth = DateTime.Parse(birthday);
            //今日の日付
            DateTime now = DateTime.Now;
            //年齢の計算の計算
            int age = now.Year - birth.Year;
            // The year difference drops by one while this year's birthday has not yet come, e.g.
            // born on month 6 day 15 and checked on month 6 day 14 gives one less than the
            // difference.
            if (now.Month < birth.Month || (now.Month == birth.Month &&
                now.Day < birth.Day))
            { age--; }

            #endregion
            return Convert.ToString(age);
        }

        #endregion
        /// <summary>
        /// 16進数を10進数に変換
        /// </summary>
        /// <param name="Hex">16進数</param>
        /// <returns>10進数(Integer)</returns>
        public static int HexToDec(string Hex)
        {
            // Every 0x in the string is removed, not only a leading one. Convert.ToInt32 with base
            // 16 reads up to eight hex digits, so FF gives 255 and FFFFFFFF gives -1; non-hex text
            // throws.
            Hex = Hex.Replace("0x", "");
            return Convert.ToInt32(Hex, 16);
        }


        public static string Hex(int num)
        {
            string ghex = "";
            ghex = Convert.ToString(num, 16);
            // Output is lower case and padded to two digits only when a single digit results, e.g.
            // 10 gives 0a, 255 gives ff and 4096 gives 1000.
            if (ghex.Length == 1)
            {
                ghex = "0" + ghex;
            }
            return ghex;
        }
        #region 日付:アクセス管理用データベースの日付⇒管理T上の日付

        public static double ToCvisit(DateTime dtmSourceYmd)
        {
            double Ret = 0;
            try
            {
                int wYear = dtmSourceYmd.Year;
                int wMonth = dtmSourceYmd.Month;
                int wDay = dtmSourceYmd.Day;
                // Packs months since the 1985 base into bits 8 and up and the day into bits 3 to
                // 7; + and - bind tighter than <<. For example, one year after the base, month 3,
                // day 10 gives (12+2)<<8 + 10<<3 = 3584 + 80 = 3664.
                Ret = ((wYear - 1985) * 12 + wMonth - 1 << 8) + (wDay << 3);
            }
            catch (Exception ex)
            {
                comfn.MessageBoxShow(ex.Message, "ToCvisit()");
            }
            return Ret;
        }

        #endregion
        #region アクセス管理データベースの日付 変換 yyyy/mm/dd
        public static string ChangeCvisitDate(double visit)
        {
            string Ret = "";
            try
            {
                int vi = (int)visit;

                // Reverses ToCvisit. For 3664, 3664/256/12 is about 1.19, truncated to 1 year past
                // the base; 3664/256 is 14, and 14 % 12 + 1 gives month 3; 3664 & 255 is 80, and
                // 80/8 gives day 10.
                int wYear = (int)((double)vi / 256 / 12 + 1985);
                int wMonth = (vi / 256 % 12) + 1;
                int wDay = (vi & 255) / 8;
                // The number year*10000 + month*100 + day is split by the custom format 0000/00/00
                // into year/month/day text and parsed; an impossible date goes to MessageBoxShow
                // and returns an empty string.
                Ret = DateTime.Parse(((double)wYear * 10000 + wMonth * 100 + wDay).ToString("0000/00/00")).ToString("yyyy/MM/dd");
            }
            catch (Exception ex)
            {
                comfn.MessageBoxShow(ex.Message, "ChangeCvisitDate()");
            }
            return Ret;
        }
        #endregion

        #region データファイル：happy「生年月日」から日付に変換する関数
        //
        // ■基本的事項
        // ８バイト目【No.0】上位2桁は 1900年からの差し引きで 例：80 なら 1900 + 80 ＝ 1980年
        // ８バイト目【No.1】下位2桁は 月日
        // ８バイト目【No.2】は 日
        //

        public static string gfMakeBirthDay(string avBrthStr)
        {

            string gfMakeBirthDayRet = "";
            string vLBrKai = "";
            string vLBrTuki = "";
            string vLBrHi = "";
            double vLWrk = 0;

            //'//★日付を求める処理
            gfMakeBirthDayRet = "1900/1/1";
            // Only the first six hex digits are read, two per field. Shorter input makes Substring
            // throw and non-hex text makes HexToDec throw, both outside the try.
            avBrthStr = avBrthStr.Replace("0x", "");

            vLBrKai = avBrthStr.Substring(0, 2);
            vLBrTuki = avBrthStr.Substring(2, 2);
            vLBrHi = avBrthStr.Substring(4, 2);

            vLWrk = HexToDec(vLBrKai);
            // The year byte is signed: 50 hex is 80 and gives 1980, while F6 hex is 246, taken as
            // -10, and gives 1890.
            if ((vLWrk) > 127)
            {
                vLBrKai = (1900 + (vLWrk - 256)).ToString("0000");
            }
            else
            {
                vLBrKai = (1900 + vLWrk).ToString("0000");
            }
            vLBrTuki = HexToDec(vLBrTuki).ToString("00");
            vLBrHi = HexToDec(vLBrHi).ToString("00");

            try
            {
                // When the fields do not form a valid date, the default 1900/1/1 is returned,
                // which unlike the normal result is not zero-padded.
                gfMakeBirthDayRet = DateTime.Parse(vLBrKai + "/" + vLBrTuki + "/" + vLBrHi).ToString("yyyy/MM/dd");
            }
            catch { }
            return gfMakeBirthDayRet;
        }
        #endregion

        #region RigthB( ) 右部分文字列 バイト版
        /// <summary>
        /// 右文字列取得（バイト版）
        /// </summary>
        /// <param name="value">検査対象</param>
        /// <param name="length">取得するバイト数</param>
        /// <returns></returns>
        public static string RightB(string value, int length)
        {
            Encoding enc = Encoding.GetEncoding("Shift_JIS");
            int startIndex;
            byte[] bytValue;

            // Length counts Shift_JIS bytes, where a full-width character takes two: あいう with
            // length 4 is six bytes, and starting at byte 2 gives いう. PadLeft pads by characters,
            // so abc with 5 gives two spaces then abc.
            bytValue = enc.GetBytes(value.PadLeft(length));
            startIndex = 0;
            startIndex = bytValue.Length - length;

            return enc.GetString(bytValue, startIndex, length);
        }
        #endregion

        #region OS種別を返す
        /// <summary>
        /// OSバージョンの取得（"7"）
        /// </summary>
        public static string getOSver()
        {
            string result = "";
            System.OperatingSystem osInfo = System.Environment.OSVersion;
            // Any NT platform at major version 6 or above reports 7; anything else gives an empty
            // string.
            if (osInfo.Platform == System.PlatformID.Win32NT && osInfo.Version.Major >= 6)
            {
                result = "7";
            }
            return result;
        }
        #endregion

        #region PCの名前
        public static string getPcName()
        {
            // The DNS host name, which copyLogfile also uses to tag copied log file names.
            return System.Net.Dns.GetHostName();
        }
        #endregion

        #region PCのIPアドレス
        public static string getIpAddress()
        {
            string strRet = "";
            //コンピュータ名からIPアドレスを取得する
            foreach (IPAddress add in System.Net.Dns.GetHostEntry(System.Net.Dns.GetHostName()).AddressList)
            {
                // Returns the first IPv4 address in the host entry's list, or an empty string when
                // there is none; name resolution errors are not caught.
                if (add.AddressFamily == AddressFamily.InterNetwork)
                {
                    strRet = add.ToString();
                    break;
                }
            }
            return strRet;
        }
        #endregion

        #region CheckOffice();
        /// <summary>	
        /// オフィスがインストールされているか調べる関数	
        /// </summary>	
        /// <returns></returns>	
        public static bool CheckOffice()
        {
            bool Ret = false;
            try
            {
                RegistryKey regKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(@"Software\Microsoft\Office", false);
                if (regKey != null)
                {
                    foreach (string subKeyName in regKey.GetSubKeyNames())
                    {
                        // A subkey whose name IsNumeric accepts counts as an installed version and
                        // other names are ignored; a missing key or a read error gives false.
                        if (IsNumeric(subKeyName))
                        {
                            Ret = true;
                            break;
                        }
                    }
                }
            }
            catch (Exception)
            {
            }
            return Ret;
        }
        #endregion

        #region 指定したプロセス名が起動中かチェックする関数
        public static bool checkProcessesByName(string targetName)
        {
            bool ret = false;
            try
            {
                // Drops everything from the first dot, since GetProcessesByName takes names
                // without an extension, e.g. app.exe becomes app and a.b.exe becomes a.
                if (targetName.IndexOf(".") >= 0) { targetName = targetName.Substring(0, targetName.IndexOf(".")); }
                string gid = "";
                Process[] ps1 = Process.GetProcessesByName(targetName);
                foreach (Process p1 in ps1)
                {
                    gid += p1.Id.ToString() + "/";
                }
                // The collected id list is only tested for being non-empty, so the result is true
                // when at least one process matches.
                if (gid != "") { ret = true; }
            }
            catch (Exception)
            {
            }
            return ret;
        }
        #endregion

        #region プロセスを終了させる
        public static void killProcess(string ProcessesName)
        {
            // Unlike checkProcessesByName, the name is used as given, so it must not include an
            // extension; an exception from Kill stops the loop and reaches the caller.
            Process[] ps1 = Process.GetProcessesByName(ProcessesName);
            foreach (Process p1 in ps1)
            {
                p1.Kill();
            }
        }
        #endregion


        #region 指定したディレクトリ以下の削除
        ///<summary>
        /// 指定したディレクトリ以下を削除する
        ///</summary>
        ///<param name="dir">削除するディレクトリ</param>
        public static void DeleteDirectory(string dir)
        {

            //ディレクトリ情報を取得
            DirectoryInfo di = new DirectoryInfo(dir);
   
            //ディレクトリ以下のすべてのファイル、フォルダの属性を削除
            RemoveReadonlyAttribute(di);
   
            //ディレクトリを根こそぎ削除
            di.Delete(true);
        }

        /// <summary>
        /// 指定したディレクトリ以下のすべてのファイル、ディレクトリの属性を削除
        /// </summary>
        /// <param name="dirInfo">属性を削除するディレクトリ</param>
        public static void RemoveReadonlyAttribute(DirectoryInfo dirInfo)
        {
            // ディレクトリの属性を削除
            if ((dirInfo.Attributes & FileAttributes.ReadOnly) == FileAttributes.ReadOnly)
            {
                // Assigning Normal clears every other attribute as well, such as hidden, not only
                // read-only.
                dirInfo.Attributes = FileAttributes.Normal;
            }

            // ディレクトリ内のファイルの属性を削除
            FileInfo[] fis = dirInfo.GetFiles();
            // Files are cleared of read-only before DeleteDirectory's recursive Delete, which
            // fails on read-only entries.
            foreach (FileInfo fi in fis)
            {
                if ((fi.Attributes & FileAttributes.ReadOnly) == FileAttributes.ReadOnly)
                {
                    fi.Attributes = FileAttributes.Normal;
                }
            }

            // 再帰を使って、サブディレクトリ内も同様に処理
            DirectoryInfo[] dis = dirInfo.GetDirectories();
            // Recursion reaches every nested folder before Delete(true) runs, adding one stack
            // frame per level of depth.
            foreach (DirectoryInfo di in dis)
            {
                RemoveReadonlyAttribute(di);
            }
        }
        #endregion


    }
    #endregion
}
