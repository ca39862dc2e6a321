/*
 * Runs the claim checker on sample claim files in a fresh DRS installation and compares what it
 * writes to UkeCheckResult.txt with the expected errors. Each test builds a new Drs, edits or
 * writes a claim file in Shift_JIS, and calls Check through a Host made in a fresh AppDomain.
 * Results then cuts each result line down to the fields the expected strings hold. IkaErrors is
 * the expected output for the unedited IKA.UKE, so several tests compare against it or a shifted
 * or filtered copy of it.
 */
using System;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Text;
using AutoFCTest;
using Xunit;

namespace RecednChecker.Tests
{
    public class CheckUKETests
    {
        // UkeCheckResult.txt: No, 診療年月, レセプト種別, line, カルテ番号, name, record, column, error, message, handling.
        static string[] Results(Drs drs)
        {
            // Skip(3).Take(7) keeps the fields line through message and drops the three leading
            // fields and the trailing handling field. For example,
            // "1,202406,1112,8,1002,テスト花子,RE,0,RE_NAME_NO_SPACE,氏名にスペースが入力されていません。," becomes
            // "8,1002,テスト花子,RE,0,RE_NAME_NO_SPACE,氏名にスペースが入力されていません。".
            return File.ReadAllLines(Path.Combine(drs.Win3, "UkeCheckResult.txt"))
                .Select(l => string.Join(",", l.Split(',').Skip(3).Take(7))).ToArray();
        }

        /// <summary>
        /// Assert.Equal compares these in order, so the order in which the checker reports the
        /// errors is part of what is tested. Each entry holds line, カルテ番号, name, record, column,
        /// error and message.
        /// </summary>
        static readonly string[] IkaErrors =
        {
            "8,1002,テスト花子,RE,0,RE_NAME_NO_SPACE,氏名にスペースが入力されていません。",
            "9,1002,テスト花子,HO,0,HO_GOUKEI_TENSU_DIFFERENT,HOレコードの合計点数が集計結果と不一致です。(合計点数:999 集計結果:180)",
            "8,1002,テスト花子,RE,0,SY_NOT_EXIST,SYレコードが出力されていません。",
            "10,1002,テスト花子,SI,0,SHOHO_TEN_TOTAL_DIFFERENT,[112007410:再診料]から始まる1項目の合計点数・金額が誤っています。(誤:80 正:75)",
            "11,1002,テスト花子,SI,0,SI_NOT_EXIST_HISSU_SENTAKUCOMMENT,[160000310:血液検査]必須出力の選択コメントが入力されていません。",
        };

        [Fact]
        public void Check_MedicalClaim_WritesEachErrorOfTheMedicalRulesToUkeCheckResult()
        {
            using (var drs = new Drs(yakkyoku: 0))
            {
                // Check returns 0 here even though errors are written, so the return value alone
                // does not show whether the claim was clean.
                Assert.Equal(0, drs.Domain<Host>().Check(Path.Combine(drs.Rece, "IKA.UKE")));
                // The first patient's claim is right; the second has five faults.
                Assert.Equal(IkaErrors, Results(drs));
            }
        }

        [Fact]
        public void Check_ReportsADayOrMonthThatDoesNotExist_InAnEraDateField()
        {
            using (var drs = new Drs(yakkyoku: 0))
            {
                // Billed in May 2020 (50205), the layout in which RE dates are era dates: 入院年月日
                // is 31 April 2020 and 記録条件仕様年月情報 has month 13.
                string uke = Path.Combine(drs.Rece, "IKA.UKE");
                Encoding sjis = Encoding.GetEncoding(932);
                // String.Replace changes every occurrence, so the month values change in each
                // record that holds them, not only in RE. The two inserted values land in RE
                // columns 9 and 20, counting the record name as column 1: after 1001 in column 14,
                // six commas reach column 20.
                File.WriteAllText(uke, File.ReadAllText(uke, sjis).Replace(",202407,", ",50205,").Replace(",202406,", ",50204,")
                    .Replace("19600101,,,", "19600101,,5020431,").Replace("1001,,,,,,", "1001,,,,,,50213"), sjis);
                drs.Domain<Host>().Check(uke);
                string[] results = Results(drs);
                Assert.Contains("2,1001,テスト　一郎,RE,9,FIELD_TYPE_DIFFERENT,入院年月日:2020/04には31日は存在しません。", results);
                Assert.Contains("2,1001,テスト　一郎,RE,20,FIELD_TYPE_DIFFERENT,記録条件仕様年月情報:13は不正な月です。", results);
            }
        }

        [Fact]
        public void Check_KOTotal_LeavesOutOnlyTheGroupOfMixedBurdenClasses()
        {
            using (var drs = new Drs(yakkyoku: 0))
            {
                // The 血液検査 group has burden classes 2 and 1; the 再診料 group alone counts for KO.
                string uke = Path.Combine(drs.Rece, "KO.UKE");
                File.WriteAllLines(uke, new[]
                {
                    "IR,1,13,1,1234567,,テスト診療所,202407,00,0312345678",
                    "RE,1,1122,202406,テスト　一郎,1,19600101,,,,,,,1001,,,,,,,,,,,,,,,,,,,,,,,,",
                    "HO,06123456,12,345,1,250,,,,,,,,,",
                    "KO,12130010,1234567,,1,999,,,,",
                    "SI,60,2,160000310,,100,1,,,,,,,,,,,,,,,,1,,,,,,,,,,,,,,,,,,,,,",
                    "SI,,1,112007410,,75,1,,,,,,,,,,,,,,,,1,,,,,,,,,,,,,,,,,,,,,",
                    "SI,12,2,112007410,,75,1,,,,,,,,,,,,,,,,1,,,,,,,,,,,,,,,,,,,,,",
                    "GO,1,250,99",
                }, Encoding.GetEncoding(932));
                drs.Domain<Host>().Check(uke);
                // The expected total is 75, not 250 or 175: the 100 + 75 group is dropped because
                // it mixes burden classes 2 and 1.
                Assert.Contains("4,1001,テスト　一郎,KO,0,KO_GOUKEI_TENSU_DIFFERENT,KOレコードの合計点数が集計結果と不一致です。(合計点数:999 集計結果:75)", Results(drs));
            }
        }

        [Fact]
        public void Check_TekiyoRecordsTakeTheLayoutOfTheBillingMonth()
        {
            using (var drs = new Drs(yakkyoku: 0))
            {
                // From the billing month 42405 (May 2012) on, a procedure line must give its count.
                string uke = Path.Combine(drs.Rece, "IKA.UKE");
                Encoding sjis = Encoding.GetEncoding(932);
                // Only the second patient's 再診料 line has 80 points, so only that line loses its
                // count (column 7, counting SI as column 1).
                File.WriteAllText(uke, File.ReadAllText(uke, sjis).Replace("SI,12,1,112007410,,80,1,", "SI,12,1,112007410,,80,,"), sjis);
                drs.Domain<Host>().Check(uke);
                Assert.Contains("10,1002,テスト花子,SI,7,FIELD_VACANT,回数:必須フィールドです。", Results(drs));
            }
        }

        [Fact]
        public void Check_AnAfterCareReceipt_ReportsTheFormTypeOfItsARRecord()
        {
            using (var drs = new Drs(yakkyoku: 0))
            {
                // The second patient's receipt has an AR record of form type 1, examined on 3 June 2024.
                string uke = Path.Combine(drs.Rece, "IKA.UKE");
                Encoding sjis = Encoding.GetEncoding(932);
                // The AR record goes in after the second patient's HO record. This shifts only the
                // lines after it, so the RE row looked up below keeps its line number.
                File.WriteAllText(uke, File.ReadAllText(uke, sjis).Replace("HO,06123456,12,346,1,999,,,,,,,,,\r\n",
                    "HO,06123456,12,346,1,999,,,,,,,,,\r\nAR,,,1,01,,,,,20240603,,,ﾃｽﾄ ﾊﾅｺ,,,経過良好,180,2160,0,,,2160\r\n"), sjis);
                drs.Domain<Host>().Check(uke);
                // The raw line is read because Results drops the third field (レセプト種別), which is
                // the one that carries the form type.
                string[] row = File.ReadAllLines(Path.Combine(drs.Win3, "UkeCheckResult.txt")).First(l => l.Contains("RE_NAME_NO_SPACE")).Split(',');
                Assert.Equal("1", row[2]);
            }
        }

        [Fact]
        public void Check_PharmacyRules_WhenDrsIniSaysYakkyoku()
        {
            using (var drs = new Drs(yakkyoku: 1))
            {
                // The month overload ends up in the same check. The file's records and its receipts
                // are checked: the second's (4122) HO and KO are right, the third's KO total is wrong;
                // both give 7 points as the unit drug fee of one 10.10 yen tablet (1 point).
                drs.Domain<Host>().Check(Path.Combine(drs.Rece, "CHOZAI.UKE"), "0606");
                // In these rows the カルテ番号 field is 0. File-level records (YK, GO) have an empty
                // name, and the IY and SH rows have an empty record field.
                Assert.Equal(new[]
                {
                    "1,0,,YK,5,FIELD_SIZE_DIFFERENT,薬局コード:サイズが異なります。(正:7 誤:6)",
                    "2,0,テスト花子,RE,0,RE_NAME_NO_SPACE,氏名にスペースが入力されていません。",
                    "3,0,テスト花子,HO,0,HO_GOUKEI_TENSU_DIFFERENT,HOレコードの合計点数が集計結果と不一致です。(合計点数:999 集計結果:98)",
                    "6,0,テスト花子,,0,IY_DENCD_NOT_FOUND,[629999999医薬品の電算コードがマスタで見つかりません。",
                    "10,0,テスト　太郎,,0,SH_TANIYAKUZAIRYO_DIFFERENT,単位薬剤料の合計はSHの単位薬剤料と同じでなければならない。",
                    "15,0,テスト　太郎,KO,0,KO_GOUKEI_TENSU_DIFFERENT,KOレコードの合計点数が集計結果と不一致です。(合計点数:50 集計結果:98)",
                    "16,0,テスト　太郎,,0,SH_TANIYAKUZAIRYO_DIFFERENT,単位薬剤料の合計はSHの単位薬剤料と同じでなければならない。",
                    "19,0,,GO,3,FIELD_TYPE_DIFFERENT,総合計点数:数値フィールドに数値以外が出力されています。",
                }, Results(drs));
            }
        }

        [Fact]
        public void Check_PharmacyClaim_CountsTheBasicFee_AndReportsTheDrugFeeAndAnAbolishedDrug()
        {
            using (var drs = new Drs(yakkyoku: 1))
            {
                // The first patient: a KI record with a basic fee of 45 points, a CZ record whose
                // quantity 15 times the unit drug fee 7 is not its drug fee 98, and a drug abolished
                // in March 2024 that the June claim (30 days) still gives.
                string uke = Path.Combine(drs.Rece, "CHOZAI.UKE");
                Encoding sjis = Encoding.GetEncoding(932);
                // Quantity 14 becomes 15, so 15 × 7 = 105 no longer equals the drug fee of 98. The
                // unknown drug code is swapped for the abolished one, and a KI record is added
                // whose remaining fields are the 79 commas.
                File.WriteAllText(uke, File.ReadAllText(uke, sjis).Replace("5060603,1,14,1,1,01,", "5060603,1,15,1,1,01,")
                    .Replace("IY,1,629999999,1,,,,,,\r\n", "IY,1,620000002,1,,,,,,\r\nKI,,1,1,042000110,45" + new string(',', 79) + "\r\n"), sjis);
                drs.Domain<Host>().Check(uke);
                string[] results = Results(drs);
                // 143 = the drug fee 98 + the basic fee 45 from the added KI record.
                Assert.Contains("3,0,テスト花子,HO,0,HO_GOUKEI_TENSU_DIFFERENT,HOレコードの合計点数が集計結果と不一致です。(合計点数:999 集計結果:143)", results);
                Assert.Contains("5,0,テスト花子,,14,CZ_YAKUZAIRYO_DIFFERENT,薬剤料 点数:単位薬剤料*調剤数量の値が薬剤料と一致しない。", results);
                Assert.Contains("6,0,テスト花子,,0,IY_DENCD_HAISHI,[620000002:旧テスト錠]廃止された医薬品です。", results);
            }
        }

        [Fact]
        public void Check_FindsTheFileMasters_InAMonthTheGovernmentMasterCovers()
        {
            using (var drs = new Drs(yakkyoku: 0))
            {
                // The DBF tables go into the working folder, which Drs has set to Root.
                LibraryTests.GovernmentMaster();
                // The second patient alone: no drug of the claim has loaded the file masters before
                // the procedures are looked up in the government master.
                string uke = Path.Combine(drs.Rece, "IKA.UKE");
                Encoding sjis = Encoding.GetEncoding(932);
                string[] lines = File.ReadAllLines(uke, sjis);
                File.WriteAllLines(uke, lines.Take(1).Concat(lines.Skip(7)).ToArray(), sjis);
                drs.Domain<Host>().Check(uke);
                // This subtracts 6 from each expected line number and keeps the rest from the
                // first comma on. For example, "8,1002,..." becomes "2,1002,...".
                Assert.Equal(IkaErrors.Select(e => (int.Parse(e.Split(',')[0]) - 6) + e.Substring(e.IndexOf(','))), Results(drs));
            }
        }

        [Fact]
        public void Check_FromTheReceiptProgram_ShowsTheErrorsInTheResultWindow()
        {
            using (var drs = new Drs(yakkyoku: 0))
            {
                // A file pattern checks every file it matches.
                File.Copy(Path.Combine(drs.Rece, "IKA.UKE"), Path.Combine(drs.Rece, "IKA2.UKE"));
                // The pattern matches IKA.UKE and IKA2.UKE, so the five errors appear twice.
                // shown[0] is the window title and the rest are grid rows.
                string[] shown = drs.Domain<WindowHost>().Check(Path.Combine(drs.Rece, "IKA*.UKE"));
                Assert.StartsWith("レセプト電算チェック結果 エラー10件 (", shown[0]);
                Assert.Equal(10, shown.Length - 1);
                // Grid rows keep all eleven fields, including the empty handling field after the
                // last comma.
                Assert.Equal("1,202406,1112,8,1002,テスト花子,RE,0,RE_NAME_NO_SPACE,氏名にスペースが入力されていません。,", shown[1]);
            }
        }

        [Fact]
        public void Check_FirstDownloadsAndUnpacksTheMasters_UnlessDrsIniSaysSkip()
        {
            // The server holds a fee master in which 再診料 is 80 points, so the second patient's
            // 再診料 is then right.
            using (var drs = new Drs(yakkyoku: 0, skipRecednMasterInstall: 0))
            {
                // Root/server/ is the RecednMasterURL that Drs writes to drs.ini, so the library
                // fetches win3/recdnchk_s.zip from this folder.
                string folder = Path.Combine(drs.Root, "server", "win3");
                Directory.CreateDirectory(folder);
                string s = Path.Combine(drs.Win3, "recdnchk_s.csv");
                Encoding sjis = Encoding.GetEncoding(932);
                string updated = File.ReadAllText(s, sjis).Replace("\"再診料\",\"0\",\"\",\"0\",\"0\",\"\",\"3\",\"75\"", "\"再診料\",\"0\",\"\",\"0\",\"0\",\"\",\"3\",\"80\"");
                // This guards that the replacement matched. Otherwise the download would leave the
                // file unchanged and the assertions below could not tell an update happened.
                Assert.Contains("\"3\",\"80\"", updated);
                // The zip entry is written in Shift_JIS, like the local master, so the unpacked
                // file can be compared with it as text.
                using (ZipArchive zip = ZipFile.Open(Path.Combine(folder, "recdnchk_s.zip"), ZipArchiveMode.Create))
                using (StreamWriter w = new StreamWriter(zip.CreateEntry("recdnchk_s.csv").Open(), sjis))
                    w.Write(updated);

                drs.Domain<Host>().Check(Path.Combine(drs.Rece, "IKA.UKE"));
                Assert.Equal(updated, File.ReadAllText(s, sjis));
                // With 再診料 at 80 points in the master, the second patient's 80-point line is
                // right, so only its SHOHO error goes away.
                Assert.Equal(IkaErrors.Where(e => !e.Contains("SHOHO_TEN_TOTAL_DIFFERENT")), Results(drs));
                string log = File.ReadAllText(Path.Combine(drs.Win3, "RecednMasterInstall.log"));
                Assert.Contains("RecednMasterDownloads Start", log);
                Assert.Contains(@"drs\win3\recdnchk_s.csvをダウンロードしました", log);
                Assert.Contains("RecednMasterDownloads Finished", log);
            }
        }

        [Fact]
        public void Check_SkipRecednMasterInstall_LeavesTheMastersAlone()
        {
            using (var drs = new Drs(yakkyoku: 0, skipRecednMasterInstall: 1))
            {
                string folder = Path.Combine(drs.Root, "server", "win3");
                Directory.CreateDirectory(folder);
                // The entry is empty, so unpacking it would empty the local master and change the
                // errors. The unchanged IkaErrors show nothing was fetched.
                using (ZipArchive zip = ZipFile.Open(Path.Combine(folder, "recdnchk_s.zip"), ZipArchiveMode.Create))
                    zip.CreateEntry("recdnchk_s.csv");
                drs.Domain<Host>().Check(Path.Combine(drs.Rece, "IKA.UKE"));
                Assert.Equal(IkaErrors, Results(drs));
                Assert.False(File.Exists(Path.Combine(drs.Win3, "RecednMasterInstall.log")));
            }
        }
    }
}
