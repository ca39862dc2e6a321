/*
 * Static helpers for parsing numbers and dates, Japanese-era conversion, Shift_JIS byte-length
 * slicing, and the packed BrH date, birthday and time keys, along with process, local-account and
 * remote-registry lookups. IniFile wraps the kernel32 profile API around a path fixed at
 * construction. The ip class takes the host's first IPv4 address and matches it against the
 * adapter configurations WMI reports. Log appends timestamped lines to a Shift_JIS file whose name
 * is fixed when the instance is built. Apart from those per-instance paths and comfn's constants,
 * nothing keeps state, so the methods can be called in any order.
 */
using Microsoft.Win32;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Data.OleDb;
using System.DirectoryServices;
using System.Text;
using System.Windows.Forms;
using System.Management;
using System.Xml.Serialization;
using System.IO;
using System.Net;
using System.Diagnostics;
using System.Net.NetworkInformation;
using System.Globalization;
using System.Runtime.InteropServices;

namespace Utility
{
    /// <summary>
    /// 汎用処理クラス
    /// </summary>
    public class comfn
    {
        /// <summary>デフォルト最小日付</summary>
        public static DateTime Min_Datetime = DateTime.Parse("1900/01/01 00:00:00");
        /// <summary>改行</summary>
        public const string CrLf = "\r\n";
        /// <summary>タブ</summary>
        public const string Tab = "\t";
        /// <summary>Shift_JISエンコード</summary>
        public const string Shift_JIS = "Shift_JIS";
        /// <summary>数値チェック</summary>
        /// <param name="stTarget">チェック対象文字列</param>
        /// <returns>数値true、非数値false</returns>
        public static bool IsNumeric(string stTarget)
        {
            // NumberStyles.Any with a null provider uses the current culture and accepts
            // separators, currency symbols, parentheses and exponents, so "(1,234)" counts as
            // numeric; null gives false rather than throwing.
            Double result;
            return Double.TryParse(stTarget, System.Globalization.NumberStyles.Any, null, out result);
        }
        /// <summary>数値変換</summary>
        /// <param name="varTarget">文字列</param>
        /// <returns>Double値</returns>
        public static double ToNumber(string varTarget)
        {
            // Anything that fails to parse yields 0, and so does a null argument, because the
            // NullReferenceException from ToString is swallowed by the empty catch.
            double vNum = 0;

            try
            {
                if (!Convert.IsDBNull(varTarget))
                {
                    // Stripping the date and time separators and the kanji markers turns
                    // "2020/03/15" into 20200315 and "12:30" into 1230. Every "-" is removed as
                    // well, so "-5" comes out as 5.
                    varTarget = varTarget.ToString().Replace("/", "");
                    varTarget = varTarget.ToString().Replace(":", "");
                    varTarget = varTarget.ToString().Replace("-", "");
                    varTarget = varTarget.ToString().Replace("年", "");
                    varTarget = varTarget.ToString().Replace("月", "");
                    varTarget = varTarget.ToString().Replace("日", "");
                    varTarget = varTarget.ToString().Replace("時", "");
                    varTarget = varTarget.ToString().Replace("分", "");
                    if (IsNumeric(varTarget))
                    {
                        vNum = double.Parse(varTarget);
                    }
                }
            }
            catch
            {
            }

            return vNum;
        }
        /// <summary>
        /// 西暦→和暦変換
        /// </summary>
        /// <param name="strSeireki">西暦文字列</param>
        /// <returns>和暦文字列</returns>
        /// <remarks>yyyy/MM/dd → 令和 n年 M月 d日</remarks>
        public static string ChangeWareki(string strSeireki, bool space = false)
        {
            // A value that strips down to zero, such as "0000/00/00", is rejected before any date
            // parsing is tried.
            if (strSeireki == "") { return ""; }
            if (comfn.ToNumber(strSeireki) == 0) { return ""; }

            try
            {
                // With JapaneseCalendar on the ja-JP culture, "gg" produces the era name and "yy"
                // the year within that era. "2020/03/15" becomes "令和02年03月15日", or "令和 02年 3月 15日"
                // when space is set. Parsing itself uses the current culture, and any failure
                // returns "".
                System.Globalization.CultureInfo ci = new System.Globalization.CultureInfo("ja-JP", true);
                ci.DateTimeFormat.Calendar = new System.Globalization.JapaneseCalendar();
                DateTime dtmDate = DateTime.Parse(strSeireki);
                String result = dtmDate.ToString("ggyy年MM月dd日", ci);
                if (space)
                    result = dtmDate.ToString("gg yy年 M月 d日", ci);

                return result;
            }
            catch
            {
                return "";
            }
        }
        /// <summary>
        /// 和暦→西暦変換
        /// </summary>
        /// <param name="Wareki">和暦文字列</param>
        /// <returns>西暦文字列</returns>
        public static string ChangeSeireki(string Wareki)
        {
            string seireki = "";

            // Only "" short-circuits. There is no try block, so null or unparseable text throws to
            // the caller. The "/" in the format is the current culture's date separator.
            if (Wareki != "")
            {
                seireki = DateTime.Parse(Wareki).ToString("yyyy/MM/dd");
            }
            return seireki;
        }
        /// <summary>
        /// 年齢計算（リスケジュールデータ用）
        /// </summary>
        /// <param name="birthDate">生年月日(西暦文字)</param>
        /// <param name="today">指定年月日(西暦文字)</param>
        /// <returns>年齢(int)</returns>
        public static int Age(string birthDate, string today = "")
        {
            // The default reference date is today, written in the same string form that is parsed
            // just below.
            if (today == "")
                today = DateTime.Today.ToString("yyyy/MM/dd");

            int age = 0;
            try
            {
                DateTime birthday = DateTime.Parse(birthDate);
                DateTime tday = DateTime.Parse(today);

                // Starts from the year difference and subtracts one if the birthday has not yet
                // come round: born 2000/03/15, on 2020/03/14 this gives 20 - 1 = 19. A parse
                // failure returns 0.
                age = tday.Year - birthday.Year;
                if (tday.Month < birthday.Month || tday.Month == birthday.Month && tday.Day < birthday.Day)
                {
                    age--;
                }
            }
            catch
            {
            }
            return age;
        }
        /// <summary>バイト数で指定した位置と長さで文字列を抽出します</summary>
        /// <param name="sData">処理対象の文字列</param>
        /// <param name="nStart">開始位置</param>
        /// <param name="nLen">抽出するバイト数</param>
        public static string MidB(string sData, int nStart, int nLen)
        {
            // The requested byte count is kept so the result can be padded back up to it after
            // broken edge characters are trimmed.
            int nSetLen = nLen;

            // 日本語の文字列をバイト配列に変換
            Encoding sjisEnc = Encoding.GetEncoding(Shift_JIS);
            byte[] bytes = sjisEnc.GetBytes(sData);
            // nStart is a 1-based byte position and must be at least 1. A start past the end
            // returns "", and a length that runs past the end is clamped to the bytes that remain.
            if (bytes.Length < nStart)
            {
                return "";
            }
            if (bytes.Length < (nStart - 1 + nLen))
            {
                nLen = bytes.Length - (nStart - 1);
            }
            // 指定位置から指定の長さで文字列化
            string sMid = sjisEnc.GetString(bytes, nStart - 1, nLen);

            // 先頭の文字が半角で切れていた場合の調整
            string sTmpA = sjisEnc.GetString(bytes, 0, nStart);
            char cEL1 = sData[sTmpA.Length - 1];
            if (sMid != "" && cEL1 != sMid[0])
            {
                sMid = sMid.Substring(1);
            }

            // 末尾の文字が半角で切れていた場合の調整
            string sTmpB = sjisEnc.GetString(bytes, 0, (nStart - 1 + nLen));
            char cEL2 = sData[sTmpB.Length - 1];
            if (sMid != "" && cEL2 != sMid[sMid.Length - 1])
            {
                sMid = sMid.Substring(0, sMid.Length - 1);
            }

            // 指定されたバイト数に満たない場合は文字列を足して調整する
            if (LenB(sMid) < nSetLen)
            {
                sMid = sMid + new String(' ', nSetLen - LenB(sMid));
            }

            return sMid;
        }
        /// <summary>文字列のバイト数を取得します</summary>
        /// <param name="value">処理対象の文字列</param>
        public static int LenB(string value)
        {
            int len = 0;

            // 空白ならば0を返す
            if (value != "")
            {
                // Counts Shift_JIS bytes: full-width characters take 2 and ASCII characters take
                // 1, so "aあ" gives 3. An empty string gives 0.
                len = Encoding.GetEncoding(Shift_JIS).GetByteCount(value);
            }

            return len;
        }
        /// <summary>
        /// 指定されたバイト数で文字列を分割する
        /// </summary>
        /// <param name="inStr">分割したい文字列</param>
        /// <param name="length">分割したいバイト数</param>
        /// <returns>分割された文字列の配列</returns>
        public static string[] StrSplit(string inStr, int length)
        {
            List<string> retList = new List<string>();
            string tmpStr = "";
            Encoding sjisEnc = Encoding.GetEncoding(Shift_JIS);

            // A null input or a non-positive length returns an empty array.
            if (inStr == null || length < 1)
            {
                return retList.ToArray();
            }

            for (int i = 0; i < inStr.Length; i++)
            {
                string c;
                c = inStr[i].ToString();

                // Adds characters whole, never splitting one. "abあc" with length 3 goes "a", "ab",
                // then "あ" would make 4 bytes, so "ab" is emitted; "あc" reaches exactly 3 and is
                // emitted. The result is ["ab", "あc"].
                int tmpStrLen = sjisEnc.GetByteCount(tmpStr) + sjisEnc.GetByteCount(c);
                if (tmpStrLen == length)
                {
                    retList.Add(tmpStr + c);
                    tmpStr = "";
                }
                else if (tmpStrLen > length)
                {
                    retList.Add(tmpStr);
                    tmpStr = c;
                }
                else
                {
                    tmpStr += c;
                }
            }

            // A trailing piece shorter than length is kept as the last element.
            if (!tmpStr.Equals(""))
            {
                retList.Add(tmpStr);
            }

            return retList.ToArray();
        }
        /// <summary>
        /// 16進数を10進数へ変換
        /// </summary>
        /// <param name="Hex">変換対象値</param>
        /// <returns>変換後値</returns>
        public static int HexToDec(string Hex)
        {
            // Every "0x" is removed, not only a leading one; then base-16 parsing runs, so "0x1F"
            // gives 31 and a non-hex digit throws FormatException.
            Hex = Hex.Replace("0x", "");
            return Convert.ToInt32(Hex, 16);
        }
        /// <summary>
        /// 10進数→16進数へ変換
        /// </summary>
        /// <param name="num">変換対象値</param>
        /// <param name="is0xAdd">0x付与true、非付与false</param>
        /// <remarks>HexToDecの逆</remarks>
        public static string Hex(int num, bool is0xAdd = true)
        {
            // Hex digits come out in lowercase and a single digit is padded, so 10 gives "0x0a". A
            // negative number gives eight digits, such as "ffffffff".
            var result = Convert.ToString(num, 16);
            if (result.Length == 1) result = "0" + result;
            if (is0xAdd) result = "0x" + result;
            return result;
        }

        /// <summary>西暦をBrHでの日付キーに変換します</summary>
        /// <param name="dtmSourceYmd">西暦の日付</param>
        public static double ToCvisit(DateTime dtmSourceYmd)
        {
            double dblCvisit = 0;

            try
            {
                int iYear = dtmSourceYmd.Year;  //年
                int iMonth = dtmSourceYmd.Month;//月
                int iDay = dtmSourceYmd.Day;    //日

                // Packs the year offset from 1985 and the zero-based month in steps of 256, then
                // adds the day times 8. For 2020/03/15 this is ((35*12+2)*256) + 15*8 = 108152.
                dblCvisit = ((iYear - 1985) * 12 + iMonth - 1) * 256 + iDay * 8;

            }
            catch (Exception)
            {
                throw;
            }

            return dblCvisit;
        }
        /// <summary>BrHでの日付キーを西暦に変換します</summary>
        /// <param name="visit">日付キー</param>
        public static string ChangeCvisitDate(double visit)
        {
            string strAskDate = "";

            try
            {
                // Reverses ToCvisit. For 108152: 108152/256/12 ≈ 35.2, giving 2020; 108152/256 %
                // 12 ≈ 2.47, giving month 3; the low byte is 120, and 120/8 gives day 15.
                int iYear = (int)(visit / 256 / 12 + 1985);    //年
                int iMonth = (int)(visit / 256 % 12 + 1);      //月
                int iDay = ((int)visit & 0xff) / 8;            //日

                // The fields are combined as yyyyMMdd, so 20200315 is formatted with "0000/00/00"
                // into "2020/03/15" and parsed again. A key with an invalid day, such as a low
                // byte under 8, throws to the caller.
                strAskDate = DateTime.Parse(((double)(iYear * 10000 + iMonth * 100 + iDay)).ToString("0000/00/00")).ToString("yyyy/MM/dd");
            }
            catch (Exception)
            {
                throw;
            }

            return strAskDate;
        }
        /// <summary>BrHでの生年月日キーを西暦に変換します</summary>
        /// <param name="avBrthStr">11桁の生年月日文字</param>
        public static string gfMakeBirthDay(string avBrthStr)
        {
            string lsRtnBrth = "";
            string strBrthY = "";
            string strBrthM = "";
            string strBrthD = "";
            double dblChgY = 0;

            // This fallback is returned unchanged when the decoded date cannot be parsed. Unlike
            // successful results, it is not zero-padded.
            lsRtnBrth = "1900/1/1";

            avBrthStr = avBrthStr.Replace("0x", "");
            // Only the first six characters left after removing "0x" are read, as hex pairs for
            // year, month and day. A shorter string makes Substring throw.
            strBrthY = avBrthStr.Substring(0, 2);  //生年下2桁
            strBrthM = avBrthStr.Substring(2, 2);  //生月
            strBrthD = avBrthStr.Substring(4, 2);  //生日

            dblChgY = HexToDec(strBrthY);

            // The year byte is read as signed: 0x5A (90) gives 1990, while 0xFF (255) wraps to -1
            // and gives 1899.
            if (dblChgY > 127)
            {
                strBrthY = (1900 + (dblChgY - 256)).ToString("0000");
            }
            else
            {
                strBrthY = (1900 + dblChgY).ToString("0000");
            }

            // Month and day are hex as well, so "0x5A0C1F" decodes to 1990/12/31.
            strBrthM = HexToDec(strBrthM).ToString("00");
            strBrthD = HexToDec(strBrthD).ToString("00");

            try
            {
                lsRtnBrth = DateTime.Parse(strBrthY + "/" + strBrthM + "/" + strBrthD).ToString("yyyy/MM/dd");
            }
            catch (Exception)
            {
            }

            return lsRtnBrth;
        }
        /// <summary>時刻計算処理（リスケ用）
        /// BR8では1回予約コードあたり使用する時間が２分単位で保存されている。
        /// そのため2分をかける</summary>
        /// <param name="tm">タイムシーケンスキー</param>
        /// <returns>hh:mm:ss</returns>
        public static string ChangeTime(int tm)
        {
            string strTime = "";

            try
            {
                // The doubled value is split the way a count of seconds would be: tm 1845 becomes
                // 3690, which gives "01:01:30".
                tm = tm * 2;
                int intHH = tm / 3600;
                int intMI = (tm % 3600) / 60;
                int intSS = (tm % 3600) % 60;

                strTime = intHH.ToString("00") + ":" + intMI.ToString("00") + ":" + intSS.ToString("00");
            }
            catch
            {
            }

            return strTime;
        }
        /// <summary>時刻計算処理（SS5用）2分単位で保存されているものを60分表記に変換する</summary>
        /// <param name="st_seq">タイムシーケンスキー</param>
        public static int getTime(int st_seq)
        {
            if (st_seq == 0){ return 0; }

            // Turns a minute count into an HHMM integer, so 135 gives 2*100 + 15 = 215.
            int hh = st_seq / 60;
            int mm = st_seq - (hh * 60);

            return (hh * 100) + mm;
        }
        /// <summary>プロセスチェック
        /// プロセスの名称で起動の有無をチェックする
        /// (引数に拡張子は含めないこと)
        /// </summary>
        /// <param name="targetName">strExeFileName = pID;</param>
        public static Boolean checkProcessesByName(string targetName)
        {
            Boolean chkFlg = false;

            try
            {
                // Everything from the first "." on is cut off, so "app.exe" becomes "app" and
                // "my.app.exe" becomes "my". Any exception gives false.
                if (targetName.IndexOf(".") >= 0)
                {
                    targetName = targetName.Substring(0, targetName.IndexOf("."));
                }

                String rtnStr = "";
                foreach (Process p in Process.GetProcessesByName(targetName))
                {
                    rtnStr = rtnStr + p.Id.ToString() + "/";
                }

                if (rtnStr != "")
                {
                    chkFlg = true;
                }
            }
            catch (Exception)
            {
            }

            return chkFlg;
        }
        /// <summary>プロセス停止処理
        /// プロセスの名称でプロセスを停止する
        /// 起動回数が多い場合は複数一気に停止を行う
        /// (引数に拡張子は含めないこと)　</summary>
        /// <param name="ProcessesName">strExeFileName = pID;</param>
        public static void killProcess(string ProcessesName)
        {
            // Unlike checkProcessesByName, the extension is not stripped here. An exception from
            // Kill is not caught, so it propagates and stops the loop.
            foreach (System.Diagnostics.Process p in System.Diagnostics.Process.GetProcessesByName(ProcessesName))
            {
                p.Kill();
            }
        }

        /// <summary>ＰＣ名取得</summary>
        public static String getPcName()
        {
            return Dns.GetHostName();
        }
        /// <summary> OS頭文字取得</summary>
        public static String getOSver()
        {
            string strRet = "";

            //OS判定
            OperatingSystem osInfo = System.Environment.OSVersion;
            // Any NT-platform version with major number 6 or higher gives "7". Every other
            // platform, including Unix under Mono, gives "".
            if (osInfo.Platform == PlatformID.Win32NT && osInfo.Version.Major >= 6)
            {
                strRet = "7";
            }

            return strRet;
        }
        /// <summary>ユーザー一覧取得</summary>
        /// <param name="existDesktopOnly">デスクトップフォルダ有無フラグ）true、なしfalse</param>
        public static String[] getUserLists(Boolean existDesktopOnly = true)
        {
            String[] retStr = null;
            try
            {
                string myName = System.Environment.UserName.ToLower();
                string myDesktop = System.Environment.GetFolderPath(System.Environment.SpecialFolder.DesktopDirectory).ToLower();

                Int32 cnt = 0;
                // The WinNT provider lists the machine's users, groups and services together, so
                // SchemaClassName is used to keep only the users.
                DirectoryEntry localMachine = new DirectoryEntry("WinNT://" + System.Environment.MachineName);
                foreach (DirectoryEntry child in localMachine.Children)
                {
                    if (child.SchemaClassName == "User")
                    {
                        if (existDesktopOnly)
                        {
                            if (System.IO.Directory.Exists(myDesktop.Replace(myName, child.Name.ToLower())) == true)
                            {
                                // The array grows by one for each match, so the method returns
                                // null rather than an empty array when no account qualifies.
                                Array.Resize(ref retStr, cnt + 1);
                                retStr[cnt] = child.Name;
                                cnt = cnt + 1;
                            }
                        }
                        else
                        {
                            Array.Resize(ref retStr, cnt + 1);
                            retStr[cnt] = child.Name;
                            cnt = cnt + 1;
                        }
                    }
                }
            }
            catch (Exception)
            {
                throw;
            }

            return retStr;
        }
        /// <summary>リモート先のOS情報取得処理</summary>
        /// <param name="remoteComputerName">ホスト名またはIPアドレス</param>
        public static String getRegistryProductName(String remoteComputerName)
        {
            String strRet = "";
            try
            {
                String regPath = @"SOFTWARE\Microsoft\Windows NT\CurrentVersion";
                // The remote registry has to be reachable and readable. Any failure along the way,
                // including a missing key, leaves the result as "".
                RegistryKey regKey = RegistryKey.OpenRemoteBaseKey(RegistryHive.LocalMachine, remoteComputerName).OpenSubKey(regPath);
                String[] sName = regKey.GetValueNames();
                foreach (String s in sName)
                {
                    // Value names are matched without regard to case. The architecture suffix is
                    // added only when ProductName is non-empty, giving for example "Windows 10 Pro
                    // 64bit".
                    if (s.ToLower() == "productname")
                    {
                        String myStr = regKey.GetValue(s).ToString().Trim();
                        if (myStr != "")
                        {
                            String byteStr = getRegistryx86(remoteComputerName).ToString().Trim();
                            if (byteStr != "")
                            {
                                myStr = myStr + " " + byteStr;
                            }

                            strRet = myStr;
                            break;
                        }
                    }
                }
                regKey.Close();
            }
            catch
            {
            }

            return strRet;
        }
        /// <summary>リモート先のOS情報取得処理</summary>
        /// <param name="remoteComputerName">ホスト名またはIPアドレス</param>
        public static String getRegistryx86(String remoteComputerName)
        {
            String strRet = "";
            try
            {
                String regPath = @"SYSTEM\CurrentControlSet\Control\Session Manager\Environment";
                RegistryKey regKey = RegistryKey.OpenRemoteBaseKey(RegistryHive.LocalMachine, remoteComputerName).OpenSubKey(regPath);
                String[] sValue = regKey.GetValueNames();
                foreach (String s in sValue)
                {
                    if (s.ToUpper() == "PROCESSOR_ARCHITECTURE")
                    {
                        String myStr = regKey.GetValue(s).ToString().Trim().ToLower();
                        // Any non-empty architecture other than x86, such as "AMD64", gives
                        // "64bit". x86, an empty value or a failed lookup gives "".
                        if (myStr != "" && myStr != "x86")
                        {
                            strRet = "64bit";
                        }
                    }
                }
                regKey.Close();
            }
            catch
            {
            }

            return strRet;
        }
        /// <summary>金額をフォーマットを行う</summary>
        /// <param name="value">金額</param>
        public static string FormatKingaku(string value)
        {
            if (string.IsNullOrEmpty(value))
            {
                return string.Empty;
            }

            // A single half-width or full-width space is passed through, so a blank cell stays
            // blank instead of becoming a number.
            if (value == " " || value == "　")
            {
                return value;
            }

            try
            {
                // The "#,0" format adds group separators and rounds away the fraction, so
                // "1234567.6" gives "1,234,568". Text that does not parse gives "-0".
                return string.Format("{0:#,0}", double.Parse(value));
            }
            catch (Exception ex)
            {
                return "-0";
            }
        }
        /// <summary>郵便番号をフォーマットを行う</summary>
        /// <param name="value">文字列</param>
        public static string FormatZip(string value)
        {
            if (string.IsNullOrEmpty(value))
            {
                return value;
            }

            // Strings shorter than three characters come back unchanged. Otherwise a hyphen goes
            // after the third character, whatever follows it, so "1234567" becomes "123-4567".
            if (value.Length < 3)
            {
                return value;
            }

            var sb = new StringBuilder(value);
            return sb.Insert(3, "-").ToString();
        }
        /// <summary>年月日を文字列に変換</summary>
        /// <param name="dtDate">日付</param>
        public static string FormatYMD(DateTime dtDate)
        {
            string ret = null;
            try
            {
                // "/" in a custom format is the current culture's date separator, so the output
                // reads like "2020/03/15" only where that separator is "/".
                ret = dtDate.ToString("yyyy/MM/dd");
            }
            catch(Exception ex)
            {
                ret = null;
            }

            return ret;
        }
        /// <summary>年月日を文字列に変換</summary>
        /// <param name="dtDate">日付</param>
        public static string FormatYYYYMM(DateTime dtDate)
        {
            string ret = null;
            try
            {
                ret = dtDate.ToString("yyyyMM");
            }
            catch (Exception ex)
            {
                ret = null;
            }

            return ret;
        }
    }


    /// <summary>
    /// Iniファイル操作クラス
    /// </summary>
    public class IniFile
    {
        /// <summary>
        /// The kernel32 private-profile functions read and write the INI file directly on each
        /// call, with no caching in this class.
        /// </summary>
        [System.Runtime.InteropServices.DllImport("kernel32.dll")]
        static extern int GetPrivateProfileString(string lpApplicationName, string lpKeyName, string lpDefault, System.Text.StringBuilder lpReturnedstring, int nSize, string lpFileName);

        [System.Runtime.InteropServices.DllImport("kernel32.dll")]
        static extern bool WritePrivateProfileString(string lpApplicationName, string lpKeyName, string lpstring, string lpFileName);

        /// <summary>
        /// This path is passed unchanged to every call. For a bare file name with no directory, the
        /// profile API looks in the Windows directory, not the working directory.
        /// </summary>
        private string filePath;

        /// <summary>
        /// コンストラクタ
        /// </summary>
        /// <param name="filePath">Iniファイル名</param>
        public IniFile(string filePath)
        {
            this.filePath = filePath;
        }

        /// <summary>
        /// 値を取得または設定
        /// </summary>
        /// <param name="section">セクション名</param>
        /// <param name="key">キー名</param>
        public string this[string section, string key]
        {
            get
            {
                // The 256-character buffer caps the values that are read at 255 characters. A
                // missing key or section gives "".
                System.Text.StringBuilder temp = new System.Text.StringBuilder(256);
                GetPrivateProfileString(section, key, string.Empty, temp, temp.Capacity, filePath);
                return temp.ToString();
            }

            set
            {
                // The result of the write is discarded. Passing a null value to the profile API
                // deletes the key.
                WritePrivateProfileString(section, key, value, filePath);
            }
        }

        /// <summary>
        /// 指定されたセクション名、キー名に対応する値を取得する
        /// </summary>
        /// <param name="section">セクション名</param>
        /// <param name="key">キー名</param>
        /// <param name="defaultvalue">デフォルト値</param>
        public string GetValue(string section, string key, string defaultvalue)
        {
            System.Text.StringBuilder temp = new System.Text.StringBuilder(256);
            // Returns defaultvalue when the key or section is absent. The same 255-character limit
            // applies.
            GetPrivateProfileString(section, key, defaultvalue, temp, temp.Capacity, filePath);
            return temp.ToString();
        }

        /// <summary>
        /// 指定されたセクション名、キー名に値をセットする
        /// </summary>
        /// <param name="section">セクション名</param>
        /// <param name="key">キー名</param>
        /// <param name="value">指定キーに設定させる値</param>
        public bool WriteValue(string section, string key, string value)
        {
            // Returns false when the profile API reports that the write failed.
            return WritePrivateProfileString(section, key, value, filePath);
        }
    }
    

    /// <summary>IP情報クラス</summary>
    class ip
    {
        public static string GetIpAddress()
        {
            string ipAddress = "";
            // Takes the first IPv4 address of the local host's DNS entry, or "" when it has none.
            foreach (IPAddress addr in Dns.GetHostEntry(Dns.GetHostName()).AddressList)
            {
                if (addr.AddressFamily == System.Net.Sockets.AddressFamily.InterNetwork)
                {
                    ipAddress = addr.ToString();
                    break;
                }
            }
            return ipAddress;
        }
        /// <summary>ネットワーク情報取得</summary>
        /// <param name="pIpAddress">指定IPアドレス</param>
        public static Hashtable GetNetworkConfig(string pIpAddress = "")
        {
            string strAddress = string.Empty;
            if (pIpAddress.Equals(string.Empty))
                strAddress = GetIpAddress();
            else
                strAddress = pIpAddress;

            Hashtable hashParam = new Hashtable();

            // Only IP-enabled adapters are queried. Each one is compared by the first entry of its
            // IPAddress array.
            ManagementObjectSearcher searcher = new ManagementObjectSearcher("Select * From Win32_NetworkAdapterConfiguration Where IPEnabled = True");
            foreach (ManagementObject queryObj in searcher.Get())
            {
                // The first matching adapter fills in the table and the loop breaks. If no adapter
                // matches, an empty Hashtable comes back.
                if (((string[])queryObj.Properties["IPAddress"].Value)[0].Equals(strAddress))
                {
                    if (queryObj["IPAddress"] == null)
                    {
                        hashParam.Add("IPAddress", string.Empty);
                    }
                    else
                    {
                        hashParam.Add("IPAddress", ((string[])queryObj.Properties["IPAddress"].Value)[0]);
                    }

                    if (queryObj["IPSubnet"] == null)
                    {
                        hashParam.Add("IPSubnet", string.Empty);
                        break;
                    }
                    // Only the first subnet mask is kept, which pairs with the first address
                    // matched above.
                    hashParam.Add("IPSubnet", ((string[])queryObj.Properties["IPSubnet"].Value)[0]);
                    break;
                }
            }
            return hashParam;
        }
    }

    /// <summary>Logファイル作成と追記処理</summary>
    public class Log
    {
        private string _LogFile;

        /// <summary>constructor</summary>
        /// <param name="dir">ログフォルダのフルパス。存在しない場合は、新規作成する。</param>
        /// <param name="appName">アプリケーション名"_yyyyMMdd.log" の前につけるファイル名</param>
        public Log(string dir, string appName)
        {
            // The folder is created if needed, and the date in the file name is taken here once.
            // An instance used past midnight keeps writing to the file for the day it was created.
            if (!System.IO.Directory.Exists(dir)) { System.IO.Directory.CreateDirectory(dir); }
            _LogFile = dir + @"\" + appName + "_" + DateTime.Now.ToString("yyyyMMdd") + ".log";
        }

        /// <summary>Info出力を行う</summary>
        /// <param name="msg">メッセージ内容</param>
        /// <param name="title1">タイトル１（なければ空文字）</param>
        /// <param name="title2">タイトル２（なければ空文字）</param>
        /// <param name="title3">タイトル３（なければ空文字）</param>
        public void Info(String msg, String title1 = "", String title2 = "", String title3 = "")
        {
            StringBuilder sb = new StringBuilder();
            // Lines take the form "2020-03-15 10:00:00|info |title1|msg". Empty titles are left
            // out along with their separators.
            sb.Append(DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss"));
            sb.Append("|info |");
            if (title1 != "") { sb.Append(title1).Append("|"); }
            if (title2 != "") { sb.Append(title2).Append("|"); }
            if (title3 != "") { sb.Append(title3).Append("|"); }
            sb.Append(msg);

            // The file is opened in append mode, written and closed on every call, so each line is
            // on disk as soon as the call returns.
            using (System.IO.StreamWriter writer = new System.IO.StreamWriter(_LogFile, true, Encoding.GetEncoding("shift_jis")))
            {
                writer.WriteLine(sb.ToString());
            }
        }

        /// <summary>Debug出力を行う</summary>
        /// <param name="msg">メッセージ内容</param>
        /// <param name="title1">タイトル１（なければ空文字）</param>
        /// <param name="title2">タイトル２（なければ空文字）</param>
        /// <param name="title3">タイトル３（なければ空文字）</param>
        public void Debug(String msg, String title1 = "", String title2 = "", String title3 = "")
        {
            StringBuilder sb = new StringBuilder();
            sb.Append(DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss"));
            sb.Append("|debug|");
            if (title1 != "") { sb.Append(title1).Append("|"); }
            if (title2 != "") { sb.Append(title2).Append("|"); }
            if (title3 != "") { sb.Append(title3).Append("|"); }
            sb.Append(msg);

            using (System.IO.StreamWriter writer = new System.IO.StreamWriter(_LogFile, true, Encoding.GetEncoding("shift_jis")))
            {
                writer.WriteLine(sb.ToString());
            }
        }

        /// <summary>Error出力を行う</summary>
        /// <param name="ex">Exceptionオブジェクト</param>
        public void Error(Exception ex)
        {
            StringBuilder sb = new StringBuilder();
            sb.Append(DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss"));
            sb.Append("|Error|");
            // Only the exception's Message is written; the stack trace and inner exceptions are
            // not.
            sb.Append(ex.Message);

            using (System.IO.StreamWriter writer = new System.IO.StreamWriter(_LogFile, true, Encoding.GetEncoding("shift_jis")))
            {
                writer.WriteLine(sb.ToString());
            }
        }

        /// <summary>Error出力を行う</summary>
        /// <param name="msg">メッセージ内容</param>
        /// <param name="title1">タイトル１（なければ空文字）</param>
        /// <param name="title2">タイトル２（なければ空文字）</param>
        /// <param name="title3">タイトル３（なければ空文字）</param>
        public void Error(String msg, String title1 = "", String title2 = "", String title3 = "")
        {
            StringBuilder sb = new StringBuilder();
            sb.Append(DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss"));
            sb.Append("|Error|");
            if (title1 != "") { sb.Append(title1).Append("|"); }
            if (title2 != "") { sb.Append(title2).Append("|"); }
            if (title3 != "") { sb.Append(title3).Append("|"); }
            sb.Append(msg);

            using (System.IO.StreamWriter writer = new System.IO.StreamWriter(_LogFile, true, Encoding.GetEncoding("shift_jis")))
            {
                writer.WriteLine(sb.ToString());
            }
        }

        /// <summary>ログ表示</summary>
        public void Open()
        {
            if (!System.IO.File.Exists(_LogFile))
                return;

            // Opens the log with the program associated with .log files; does nothing when no log
            // has been written yet.
            // Mono 6 no longer hands a file on to xdg-open itself, so it is named there.
            Process.Start(Environment.OSVersion.Platform == PlatformID.Unix ? new ProcessStartInfo("xdg-open", "\"" + _LogFile + "\"") : new ProcessStartInfo(_LogFile));
        }

        /// <summary>ログファイルのコピー</summary>
        /// <param name="destFile">複製したファイル</param>
        /// <remarks>移行ツールアプリが、異常終了中でもログを把握できるように、複製キャプチャ用</remarks>
        public void Copy(string destFile)
        {
            if(!System.IO.File.Exists(_LogFile))
                return;

            // The destination is overwritten if it exists. Nothing is copied when no log has been
            // written yet.
            System.IO.File.Copy(_LogFile, destFile, true);
        }
    }
}
