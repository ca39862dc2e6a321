/*
 * Collects static helpers: lenient numeric parsing, conversion between Gregorian and Japanese-era
 * date strings through WarekiFunctions, age calculation, Shift_JIS byte-based substring, length
 * and splitting, hex conversion, a packed numeric date and its inverse, time formatting, process
 * lookup and termination, host and registry OS details, and display formatting for amounts, postal
 * codes and dates. Some build on others: ToNumber on IsNumeric, the era converters on ToNumber,
 * MidB on LenB, gfMakeBirthDay on HexToDec, getRegistryProductName on getRegistryx86. The methods
 * use no fields. Several catch exceptions and return 0 or an empty string instead.
 */
using System;
using System.Collections.Generic;
using System.Net;
using System.Text;
using renmeTia;

namespace Utility
{
    public partial class comfn
    {
        //--------------------------------------
        //=== ユーザ定義関数 ===
        //--------------------------------------

        //--------------------------------------
        //数値文字列であるかどうか確認
        //--------------------------------------
        //in stTarget　チェックする文字列
        //返り値：true:数値文字列、false:数値文字列でない

        //--------------------------------------
        public static bool IsNumeric(string stTarget)
        {
            double parseVal = 0;
            // NumberStyles.Any under the current culture accepts surrounding spaces, signs,
            // parentheses, thousands separators, currency symbols and exponents, so "1,000" and "
            // 5 " count as numeric; a null string returns false.
            bool rtn = double.TryParse(stTarget, System.Globalization.NumberStyles.Any, null, out parseVal);
            return rtn;
        }
        
        //--------------------------------------
        //数値に変換できるものは変換
        //変換できないものは0
        //--------------------------------------
        //in stTarget　変換する文字列
        //返り値：数値
        //--------------------------------------
        public static double ToNumber(string varTarget)
        {
            double dblVal = 0;

            try
            {
                if (!System.Convert.IsDBNull(varTarget))
                {
                    //日付を数値列に変換する際、書式「/」「:」「-」は考慮しないでよいため、文字列の置換処理を追加した。
                    //日付／時刻書式；年／月／日／時／分の場合の文字列置換処理を、汎用的に各文字列ごとに行えるように修正した。

                    varTarget = varTarget.ToString().Replace("/", "");
                    // Separators and the year, month, day, hour and minute kanji are removed so
                    // date or time text reads as one number, e.g. "10時30分" becomes "1030"; a
                    // leading minus goes too, so "-5" yields 5. A null input throws at the first
                    // ToString and the catch turns it into 0.
                    varTarget = varTarget.ToString().Replace(":", "");
                    varTarget = varTarget.ToString().Replace("-", "");
                    varTarget = varTarget.ToString().Replace("年", "");
                    varTarget = varTarget.ToString().Replace("月", "");
                    varTarget = varTarget.ToString().Replace("日", "");
                    varTarget = varTarget.ToString().Replace("時", "");
                    varTarget = varTarget.ToString().Replace("分", "");
                    
                    // IsNumeric allows more formats than the default double.Parse: "(5)" passes
                    // this check, Parse then throws, and the catch leaves the result at 0.
                    if (IsNumeric(varTarget))
                    {
                        //数値文字列に変換する
                        dblVal = double.Parse(varTarget);
                    }
                }
            }
            catch
            {
            }

            return dblVal;
        }

        //--------------------------------------
        //西暦を和暦に変換
        //--------------------------------------
        //in strSeireki　変換する文字列
        //返り値：和暦
        //使用方法：
        //  使用時は、「renmeTia.dll」を参照に追加すること
        //--------------------------------------
        public static string ChangeWareki(string strSeireki, bool space = false)
        {
            if (strSeireki == "")
            {
                return "";
            }

            // Text that ToNumber reduces to 0, including null, zero and non-numeric strings,
            // yields an empty string before WarekiFunctions is called; its failures below also
            // give an empty string.
            if (ToNumber(strSeireki) == 0)
            {
                return "";
            }

            try
            {
                WarekiFunctions wareki = new WarekiFunctions();
                // The patterns are interpreted by WarekiFunctions; this compact form is always
                // computed first and replaced by the spaced pattern when space is true.
                string retVal = wareki.Format(strSeireki, "gggee年mm月dd日");

                if (space == true)
                {
                    retVal = wareki.Format(strSeireki, "ggg e年 m月 d日");
                }

                return retVal;
            }
            catch
            {
                return "";
            }
        }

        //--------------------------------------
        //和暦を西暦に変換
        //--------------------------------------
        //in Wareki　和暦文字列
        //返り値：西暦
        //--------------------------------------
        public static string ChangeSeireki(string Wareki)
        {
            WarekiFunctions wareki = new WarekiFunctions();
            //'文字列整形用の変数
            string outDate;
            string tyear;
            string tmonth;
            string tday;

            //'頭の不要な文字を削除
            Wareki = Wareki.Replace("（", "").Replace("）", "")
                                .Replace("日", "").Replace("月", ".").Replace("火", ".").Replace("水", ".").Replace("木", ".").Replace("金", ".").Replace("土", ".");

            //’年月日に分解する
            string[] dt = Wareki.Substring(2).Replace("年", ".").Replace("月", ".").Replace("日", "").Split('.');
            // The cleanup above deletes every 日, turns 月 and the other weekday kanji into dots and
            // drops full-width parentheses; then the first two characters are cut off as the era,
            // 年 becomes a dot and the rest is split. For a two-character era followed by 3年4月5日（水）
            // the remainder is 3.4.5., giving 3, 4, 5 and an empty trailing part, padded here to
            // 03, 04, 05.
            tyear = ToNumber(dt[0]).ToString("00");
            // Fewer than three parts throws IndexOutOfRangeException here or on the next line, and
            // nothing in this method catches it.
            tmonth = ToNumber(dt[1]).ToString("00");
            tday = ToNumber(dt[2]).ToString("00");

            //’西暦に変換する
            outDate = wareki.ChangeSeireki(Wareki.Substring(0, 2) + tyear + "年" + tmonth + "月" + tday + "日");

            return outDate;
        }

        //--------------------------------------
        //和暦元号リストを取得
        //--------------------------------------
        //in Alphabet　アルファベット変換するかティフラグ
        //返り値：和暦元号リスト（string[]）
        //--------------------------------------
        public static string[] getGengoLists(bool Alphabet = false)
        {
            string[] retList = null;

            try
            {
                WarekiFunctions wareki = new WarekiFunctions();

                retList = wareki.getGengoList(Alphabet);
            }
            catch (Exception ex)
            {
                throw;
            }

            return retList;
        }

        //--------------------------------------
        //年齢計算
        //--------------------------------------
        //in birthDate　生年月日
        //返り値：年齢（int）
        //--------------------------------------
        public static int Age(string birthDate, string today = "")
        {
            if (today == "")
            {
                // The default is written as text and parsed again below, so both dates go through
                // DateTime.Parse under the current culture.
                today = DateTime.Today.ToString("yyyy/MM/dd");
            }

            int age = 0;
            try
            {
                DateTime birth = DateTime.Parse(birthDate);
                DateTime target = DateTime.Parse(today);

                // Subtracts the years, then one more if the birthday has not come yet in the
                // target year: born on day 20 of month 5 and measured on day 19 of month 5 gives
                // the year difference minus 1. A 29 February birthday counts from 1 March in
                // non-leap years; unparseable input leaves 0.
                age = target.Year - birth.Year;

                if (target.Month < birth.Month || ((target.Month == birth.Month) && (target.Day < birth.Day)))
                    age--;

            }
            catch { }

            return age;
        }

        //--------------------------------------
        //バイト位置、バイト長を指定し、文字を抽出する
        //--------------------------------------
        //in　"sData"       データ文字列
        //    "nStart"      抜き出し始め文字位置
        //    "nLen"        読み込みバイト数
        //返り値：抽出した文字列
        //--------------------------------------
        public static string MidB(string sData, int nStart, int nLen)
        {
            // nStart is a 1-based byte position and nLen a byte count in Shift_JIS; the requested
            // length is kept so the result can be space-padded to it at the end.
            int lenChk = nLen;

            System.Text.Encoding enc = System.Text.Encoding.GetEncoding(Utility.Const.Shift_JIS);

            //バイト数に変換
            byte[] b = enc.GetBytes(sData);

            // Starting past the last byte returns an empty string with no padding; nStart below 1
            // makes the GetString calls below throw.
            if (b.Length < nStart)      // 開始位置が取得データ数を超えている場合
            {
                return "";
            }

            if (b.Length < nStart - 1 + nLen)        // 取得文字数が取得データ数を超えている場合
            {
                // Clamps to the bytes that remain: for "abc" (3 bytes), start 2 and length 5, nLen
                // becomes 2 and the text "bc" is later padded to "bc   ".
                nLen = b.Length - (nStart - 1);
            }

            //指定されたバイト数を文字に変換する
            string rtnStr = enc.GetString(b, nStart - 1, nLen);

            // Decoding the first nStart bytes and taking its last character finds the original
            // character that owns the start byte; if the slice began on the second byte of a
            // double-byte character, the first decoded character differs and is dropped. For "aあb"
            // (4 bytes), start 3 and length 2 cover the second byte of あ and b, so "b" remains and
            // is padded to "b ".
            string StrChk = enc.GetString(b, 0, nStart);

            char CodeChk = sData[StrChk.Length - 1];

            if (rtnStr != "" && CodeChk != rtnStr[0])     //分割を始める文字が文字の中間から始まる場合は１文字詰める
            {
                rtnStr = rtnStr.Substring(1);
            }

            // The same check at the end byte drops the last character when the slice stops after
            // the first byte of a double-byte character.
            StrChk = enc.GetString(b, 0, nStart - 1 + nLen);

            CodeChk = sData[StrChk.Length - 1];

            if (rtnStr != "" && CodeChk != rtnStr[rtnStr.Length - 1])     //分割を終える文字が文字の中間で終る場合は１文字詰める
            {
                rtnStr = rtnStr.Substring(0, rtnStr.Length - 1);
            }

            //スペースで埋める
            if (LenB(rtnStr) < lenChk)
            {
                // Half-width spaces are one byte each, so trimmed or clamped results are padded
                // back to the requested byte length.
                rtnStr += new string(' ', lenChk - LenB(rtnStr));
            }

            return rtnStr;
        }

        //--------------------------------------
        //バイト長を返す
        //--------------------------------------
        //in value  文字列
        //返り値：文字列のバイト長
        //--------------------------------------
        public static int LenB(string value)
        {
            int rtn = 0;

            // Empty text returns 0 without the encoding; null passes this test and GetByteCount
            // then throws. Double-byte characters count 2, so "aあ" gives 3.
            if (value != "")
            {
                System.Text.Encoding enc = System.Text.Encoding.GetEncoding(Utility.Const.Shift_JIS);

                rtn = enc.GetByteCount(value);
            }

            return rtn;
        }

        //--------------------------------------
        //バイト長を指定して指定位置で分割した文字列配列を返す
        //--------------------------------------
        //in inStr  文字列
        //   length 文字列分割バイト長
        //返り値：分割後文字列配列
        //--------------------------------------
        public static string[] StrSplit(string inStr, int length)
        {
            List<string> rtnList = new List<string>();

            string addStr = "";

            System.Text.Encoding enc = System.Text.Encoding.GetEncoding(Utility.Const.Shift_JIS);

            if (inStr == null || length < 1)
            {
                return rtnList.ToArray();
            }

            for (int i = 0; i < inStr.Length; i++)
            {
                string iStr = inStr[i].ToString();

                // Packs characters greedily by Shift_JIS bytes; a character that would overflow
                // the chunk starts the next one, so double-byte characters are never split. With
                // length 2, "aあいb" gives "a", "あ", "い", "b".
                int chkLen = enc.GetByteCount(addStr) + enc.GetByteCount(iStr);

                if (chkLen == length)
                {
                    rtnList.Add(addStr + iStr);
                    addStr = "";
                }
                else if (chkLen > length)
                {   //分割長を超える場合は、取得文字を格納して次の文字列にスキップ
                    // A character wider than length is still emitted whole in its own chunk; when
                    // it comes first, the chunk added here is empty, so "あ" with length 1 gives ""
                    // and "あ".
                    rtnList.Add(addStr);
                    addStr = iStr;
                }
                else
                {
                    addStr += iStr;
                }

            }

            if (!addStr.Equals(""))
            {   //残存編集文字列がある場合は格納
                rtnList.Add(addStr);
            }

            return rtnList.ToArray();
        }

        //--------------------------------------
        //HEX--10進数変換関数
        //--------------------------------------
        //in inStr  変換HEX文字列
        //返り値：10進数値
        //--------------------------------------
        public static int HexToDec(string Hex)
        {
            // Removes "0x" wherever it appears; base-16 conversion reads "ff" as 255 and
            // eight-digit values as two's complement, so "ffffffff" gives -1. Non-hex text throws
            // FormatException to the caller.
            Hex = Hex.Replace("0x", "");

            return System.Convert.ToInt32(Hex, 16);
        }

        public static string Hex(int num, bool is0xAdd = true)
        {
            // Digits are lowercase and only a single digit is padded, so 10 gives "0x0a", 300
            // gives "0x12c", and negatives come out as eight two's-complement digits.
            string rtnStr = System.Convert.ToString(num, 16);

            if (rtnStr.Length == 1)
            {
                rtnStr = "0" + rtnStr;
            }

            if (is0xAdd)
            {
                rtnStr = "0x" + rtnStr;
            }
            return rtnStr;
        }

        //--------------------------------------
        //日付をCVISITへ変換
        //--------------------------------------
        //in dtmSourceYmd　元の日付
        //返り値：CVISIT変換値
        //--------------------------------------
        public static double ToCvisit(DateTime dtmSourceYmd)
        {
            double retVal = 0;

            try
            {
                int Year = dtmSourceYmd.Year;       //元号を除いた西暦の年
                int Month = dtmSourceYmd.Month;     //月
                int Day = dtmSourceYmd.Day;         //日

                // Packs the date as months counted from month 1 of year 1985, times 256, plus day
                // times 8, so the day (at most 248) stays in the low byte. Year 1985+1, month 3,
                // day 10 gives (12 + 2) * 256 + 80 = 3664; years before 1985 give negative values.
                retVal = (((Year - 1985) * 12 + Month - 1) * 256 + Day * 8);

            }
            catch (Exception ex)
            {
                throw;
            }

            return retVal;
        }

        //--------------------------------------
        //CVISITから元号つき日付に変換
        //--------------------------------------
        //in visit　変更日付のCVISIT値
        //返り値：日付
        //--------------------------------------
        public static string ChangeCvisitDate(double visit)
        {
            string retDate = "";

            try
            {
                // Reverses ToCvisit by truncation: for 3664, 3664 / 256 = 14.3125 gives year
                // offset 1 and month 14 % 12 + 1 = 3, and the low byte 80 / 8 gives day 10.
                int tmp_Year = (int)(visit / 256 / 12 + 1985);
                int tmp_Month = (int)(visit / 256 % 12 + 1);
                int tmp_Day = ((int)visit & 255) / 8; //％８バイト単位で割って商

                // The numeric format "0000/00/00" turns the eight digits into slash-separated text
                // that DateTime.Parse validates; an impossible day such as 0 throws and is
                // rethrown. In the output, "/" is the current culture's date separator.
                retDate = DateTime.Parse((tmp_Year * 10000 + tmp_Month * 100 + tmp_Day).ToString("0000/00/00")).ToString("yyyy/MM/dd");
            }
            catch (Exception ex)
            {
                throw;
            }

            return retDate;
        }

        //--------------------------------------
        //HEX--日付変換関数
        //--------------------------------------
        //in avBrthStr 変換日付HEX文字列
        //返り値：日付
        //--------------------------------------
        public static String gfMakeBirthDay(string avBrthStr)
        {
            //=== 宣言 ===
            string rtn = "";
            string year = "";
            string month = "";
            string day = "";
            double year2 = 0;

            //***********************************************************************
            //*    ■機能                                                           *
            //*       HEXTODEC変換したバースから日付を作成する                      *
            //*    ■構文                                                           *
            //*      gfMakeBirthDay(avBrthStr)                                      *
            //*    ■引数                                                           *
            //*      avBrthStr(値渡し):Varinat型。HEXで登録されている日付         *
            //*      gfMakeBirthDay:Variant型。日付変換後の値                       *
            //*    ■注意                                                           *
            //*      なし                                                           *
            //*    ■戻り値                                                         *
            //*      1900/1/1（日付変換できない時）                                 *
            //*    ■備考                                                           *
            //*      なし                                                           *
            //***********************************************************************

            //***********************************************************************
            //*    年の計算式                                                       *
            //*     ①DecToHex([年(西暦下2桁)-1900]) = "aa"                          *
            //*     ②aaを16進数で考えた値が年で、これを求める必要がある。           *
            //*     実際には8桁の16進数の上位2桁を以下の計算で求めるのと同じ    *
            //*      ②以下の計算式で求められる値が年となる（ａを16進数で考える）    *
            //*      　16*a + 0                                                     *
            //*     　　　　aがＦを超えたら以下の式で考える                        *
            //*        　 256 + (a - 16) * 16 + 0                                    *
            //***********************************************************************
            rtn = "1900/1/1";

            avBrthStr = avBrthStr.Replace("0x", "");

            // The first three hex bytes are the year offset from 1900, the month and the day;
            // input shorter than six characters or with non-hex digits throws here, before the try
            // block.
            year = avBrthStr.Substring(0, 2);
            month = avBrthStr.Substring(2, 2);
            day = avBrthStr.Substring(4, 2);

            year2 = HexToDec(year);

            // The year byte is signed: values above 127 count back from 1900, so 0xFF means one
            // year before 1900 while 0x05 means 1905.
            if (year2 > 127)
            {
                year = (1900 + (year2 - 256)).ToString("0000");
            }
            else
            {
                year = (1900 + (year2)).ToString("0000");
            }

            month = HexToDec(month).ToString("00");
            day = HexToDec(day).ToString("00");

            try
            {
                // An invalid combination, such as month 0, leaves the default "1900/1/1", which
                // unlike a successful result is not zero-padded.
                rtn = DateTime.Parse(year + "/" + month + "/" + day).ToString("yyyy/MM/dd");
            }
            catch (Exception ex)
            {
            }

            return rtn;
        }

        //--------------------------------------
        //時間計算：秒を文字列へ変換
        //--------------------------------------
        //in tm 変換秒
        //返り値：時間処理後文字列
        //--------------------------------------
        public static string ChangeTime(int tm)
        {
            string retStr = "";

            try
            {
                //秒を２倍する。 データを保存する時に、半分にしたため。
                tm = tm * 2;

                // The stored value is half the seconds, so it is doubled first: 1830 becomes 3660
                // seconds, giving 01:01:00. Hours do not wrap at 24, so 50000 gives 27:46:40.
                int HH = tm / 3600;
                int MM = (tm % 3600) / 60;
                int SS = (tm % 3600) % 60;
                retStr = HH.ToString("00") + ":" + MM.ToString("00") + ":" + SS.ToString("00");
            }
            catch { }

            return retStr;
        }

        //--------------------------------------
        //時間抽出
        //（秒まで保持しているため、時：分のみ抽出）
        //--------------------------------------
        //in st_seq　変換秒
        //返り値：時間変換値
        //--------------------------------------
        public static int getTime(int st_seq)
        {
            if (st_seq == 0)
            {
                //DBのレコードに値がない場合
                return 0;
            }
            // Divides by 60 for hours, keeps the remainder as minutes and packs them as HHMM: 605
            // becomes 10 and 5, returned as 1005.
            int hours = st_seq / 60;   //時
            int min = st_seq - hours * 60;   //分

            return hours * 100 + min;
        }

        //--------------------------------------
        //指定プロセスが存在するか
        //--------------------------------------
        //in targetName プロセス名
        //返り値:true:存在する、false:存在しない
        //--------------------------------------
        public static Boolean checkProcessesByName(string targetName)
        {
            Boolean IsRunning = false;

            try
            {
                // Cuts the name at its first dot because process names carry no extension:
                // "tool.exe" and "tool.v2.exe" both search for "tool".
                if (targetName.IndexOf(".") >= 0)
                {
                    targetName = targetName.Substring(0, targetName.IndexOf("."));
                }

                String ProcessName = "";
                //ターゲットプロセスの一覧
                System.Diagnostics.Process[] ps = System.Diagnostics.Process.GetProcessesByName(targetName);

                //目的のプロセスがいくつ起動しているか調べる
                foreach (System.Diagnostics.Process p in ps)
                {
                    // The joined IDs serve only as a non-empty flag: one or more matches makes the
                    // result true, and any exception, such as from a null name, yields false.
                    ProcessName += p.Id.ToString() + "/";
                }

                //プロセスの数が１つ以上なら存在する
                if (ProcessName != "")
                {
                    IsRunning = true;
                }
            }
            catch (Exception ex)
            {
            }

            return IsRunning;
        }
        //--------------------------------------
        //プロセスをkill
        //--------------------------------------
        //in ProcessName プロセス名
        //--------------------------------------
        public static void killProcess(string ProcessesName)
        {
            // No extension is stripped here, so "tool.exe" matches nothing. A Kill failure, e.g. a
            // process that has already exited or cannot be accessed, propagates and ends the loop.
            foreach (System.Diagnostics.Process p in System.Diagnostics.Process.GetProcessesByName(ProcessesName))
            {
                p.Kill();
            }
        }

        //--------------------------------------
        //PC名取得
        //--------------------------------------
        //返り値:PC名
        //--------------------------------------
        public static String getPcName()
        {
            return System.Net.Dns.GetHostName();
        }
        //--------------------------------------
        //OS情報取得（7以上ならバックアップデータのPCOSﾌﾗｸﾞに７をセット）
        //--------------------------------------
        //返り値：OS情報（"7"：7以上）
        //--------------------------------------
        public static String getOSver()
        {
            String OsName = "";

            OperatingSystem os = System.Environment.OSVersion;
            //プラットフォーム識別子
            PlatformID pid = os.Platform;
            switch (pid)
            {
                case PlatformID.Win32NT:
                    // Gives "7" for any NT-platform version with major number 6 or higher and an
                    // empty string otherwise, based on the version Environment.OSVersion reports
                    // to this process.
                    if (os.Version.Major >= 6)
                    {
                        OsName = "7";
                    }
                    break;
                default:
                    OsName = "";
                    break;
            }
            return OsName;
        }
        //--------------------------------------
        //レジストリよりＯＳ情報取得
        //--------------------------------------
        //in remoteComputerName 更新対象PC
        //返り値：験記対象PCのOS情報
        //--------------------------------------
        public static String getRegistryProductName(String remoteComputerName)
        {
            String retVal = "";

            try
            {
                const String SubKey = "SOFTWARE\\Microsoft\\Windows NT\\CurrentVersion";

                //レジストリキーを開く
                Microsoft.Win32.RegistryKey rk = Microsoft.Win32.RegistryKey.OpenRemoteBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, remoteComputerName).OpenSubKey(SubKey);

                // Names are matched case-insensitively by lowercasing; a failed remote connection
                // or a missing subkey (OpenSubKey returns null) ends in the empty catch, so an
                // empty string is returned.
                string[] ValueNames = rk.GetValueNames();
                foreach (string f in ValueNames)
                {
                    if (f.ToLower() == "productname")
                    {
                        string ProductName = rk.GetValue(f).ToString().Trim();

                        if (ProductName != "")
                        {
                            string suffixString = "";

                            suffixString = getRegistryx86(remoteComputerName).ToString().Trim();

                            if (suffixString != "")
                            {
                                ProductName += " " + suffixString;
                            }
                           
                            retVal = ProductName;
                            break;
                        }
                    }
                }

                rk.Close();
            }
            catch
            {
            }

            return retVal;
        }
        //--------------------------------------
        //レジストリよりＯＳの64tbitか取得
        //--------------------------------------
        //in name 更新対象PC
        //返り値："64bit"：64bit
        //--------------------------------------
        public static String getRegistryx86(String remoteComputerName)
        {
            String retVal = "";

            try
            {

                const String SubKey = "SYSTEM\\CurrentControlSet\\Control\\Session Manager\\Environment";

                //レジストリキーを開く
                Microsoft.Win32.RegistryKey rk = Microsoft.Win32.RegistryKey.OpenRemoteBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, remoteComputerName).OpenSubKey(SubKey);

                string[] ValueNames = rk.GetValueNames();
                foreach (string f in ValueNames)
                {
                    if (f.ToUpper() == "PROCESSOR_ARCHITECTURE")
                    {
                        string Architecture = rk.GetValue(f).ToString().Trim().ToLower();

                        // Any non-blank architecture other than x86, such as amd64, counts as
                        // 64-bit; a missing value or failed lookup leaves the result empty, and
                        // getRegistryProductName then adds no suffix.
                        if (Architecture != "" && Architecture != "x86")
                        {
                            retVal = "64bit";
                        }
                    }
                }

                rk.Close();
            }
            catch { }

            return retVal;
        }
        //--------------------------------------
        //書式変換
        //--------------------------------------
        //in value　数値：金額
        //動作：金額を３桁区切りに変換。（1000→1,000）
        //返り値：金額文字列
        //--------------------------------------
        public static String FormatKingaku(String value)
        {
            if (string.IsNullOrEmpty(value)) { return string.Empty; }

            if (value == " " || value == "　")
            {
                return value;
            }

            try
            {
                // Parses under the current culture and formats with grouping and no decimals, so
                // "1234567.6" becomes "1,234,568" and "-1000" becomes "-1,000"; unparseable text
                // returns "-0", while a lone half- or full-width space was passed through above.
                return string.Format("{0:#,0}", double.Parse(value));
            }
            catch (Exception ex)
            {
                return "-0";
            }
        }
        //--------------------------------------
        //書式変換
        //--------------------------------------
        //in value　数値：郵便番号（3桁以上の数値に限られる）
        //動作：郵便番号に変換。（1000→100-0）
        //返り値：郵便番号文字列
        //--------------------------------------
        public static String FormatZip(String value)
        {
            if (string.IsNullOrEmpty(value)) { return value; }
            // A hyphen goes after the third character: "1234567" gives "123-4567" and exactly
            // three characters give "123-"; null, empty or shorter text is returned as is.
            if (value.Length < 3) { return value; }

            StringBuilder retVal = new StringBuilder(value);
            return retVal.Insert(3, "-").ToString();
        }
        //--------------------------------------
        //書式変換
        //--------------------------------------
        //in value　日付
        //動作：日付を「yyyy/MM/dd」形式に変換
        //返り値：yyyy/MM/dd文字列
        //--------------------------------------
        public static String FormatYMD(DateTime dtDate)
        {
            String retVal = null;
            try
            {
                // The "/" in a custom date format is replaced by the current culture's date
                // separator, so the output need not contain slashes.
                retVal = dtDate.ToString("yyyy/MM/dd");
            }
            catch (Exception ex)
            {
                retVal = null;
            }
            return retVal;
        }

        /// <summary>
        /// Gives the year followed by a two-digit month with no separator, so month 3 ends in "03".
        /// </summary>
        public static String FormatYYYYMM(DateTime dtDate)
        {
            String retVal = null;
            try
            {
                retVal = dtDate.ToString("yyyyMM");
            }
            catch (Exception ex)
            {
                retVal = null;
            }
            return retVal;
        }
    }

}
