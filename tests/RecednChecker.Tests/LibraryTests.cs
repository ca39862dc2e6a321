/*
 * Drives the library's other entry points through Host in a fresh Drs. These are master lookups
 * for a month, lookups through a government master, writing a viewer copy of a claim, the master
 * settings window, and reading ini values. GovernmentMaster builds two DBF tables in the working
 * folder before the domain is made, and CheckUKETests also uses it. Cvisit builds the day values
 * those tables hold.
 */
using System.IO;
using System.Linq;
using System.Text;
using System.Xml;
using AutoFCTest;
using DRSUTILCOMLib;
using PantbLib;
using Xunit;

namespace RecednChecker.Tests
{
    public class LibraryTests
    {
        /// <summary>
        /// This counts months from January 1985, multiplies by 256, and adds the day times 8. For
        /// example, Cvisit(2024, 6, 1) = ((39 × 12 + 5) × 256) + 8 = 121096.
        /// </summary>
        static int Cvisit(int y, int m, int d) { return ((y - 1985) * 12 + m - 1) * 256 + d * 8; }

        /// <summary>
        /// The government master (OLEMAS32) in the working folder: a generation from April 2024 in
        /// which 初診料 is 300 points, and a drug whose price changed to 9.80 in April 2024.
        /// </summary>
        internal static void GovernmentMaster()
        {
            Encoding sjis = Encoding.GetEncoding(932);
            // This takes the first fee master line (初診料) and changes its points from 291 to 300. A
            // lookup that returns 300 therefore shows the government master was asked.
            string shoshin = File.ReadAllLines(Path.Combine("drs", "win3", "recdnchk_s.csv"), sjis)[0].Replace("\"3\",\"291\"", "\"3\",\"300\"");
            string drug = File.ReadAllLines(Path.Combine("drs", "win3", "recdnchk_y.csv"), sjis)[0];
            DrsUtil du = new DrsUtil();
            // makeKIGEN's value is shifted into the high 16 bits.
            uint april2024 = (uint)du.makeKIGEN(2024, 4, 1) << 16;
            // This packs the start day into the high 16 bits and the end day into the low 16 bits.
            uint fy2023 = (uint)du.makeKIGEN(2023, 4, 1) << 16 | (uint)du.makeKIGEN(2024, 3, 31);
            // This registers govmas.dbf as the GOVMASTER table, in force from 1 April 2024 to 31
            // December 2099.
            Table("masver.dbf", "KIND C 10,TBLNAME C 12,VERCHAR C 4,STARTDATE N 8,ENDDATE N 8,NDXNAMES C 160",
                "KIND \"GOVMASTER\",TBLNAME \"govmas.dbf\",STARTDATE " + Cvisit(2024, 4, 1) + ",ENDDATE " + Cvisit(2099, 12, 31));
            // GM_FIELDS holds a whole CSV line inside a quoted value, so its quotes are doubled.
            // The drug has two rows with different GM_KIGEN values, the second with the price
            // 9.80.
            Table("govmas.dbf", "GM_DENCD C 9,GM_TYPE C 1,GM_KIGEN I 4,GM_FIELDS C 2000",
                "GM_DENCD \"111000110\",GM_TYPE \"S\",GM_KIGEN 0,GM_FIELDS \"" + shoshin.Replace("\"", "\"\"") + "\"",
                "GM_DENCD \"620000001\",GM_TYPE \"Y\",GM_KIGEN " + fy2023 + ",GM_FIELDS \"" + drug.Replace("\"", "\"\"") + "\"",
                "GM_DENCD \"620000001\",GM_TYPE \"Y\",GM_KIGEN " + april2024 + ",GM_FIELDS \"" + drug.Replace("10.10", "9.80").Replace("\"", "\"\"") + "\"");
        }

        /// <summary>
        /// Each row is a text of field-value pairs that Apply puts into a blank record before it is
        /// written. Release must follow the writes before the library opens the table.
        /// </summary>
        static void Table(string name, string fields, params string[] rows)
        {
            DbfTable.Create(name, fields);
            DbfTable t = DbfTable.Open(Path.GetFullPath(name));
            foreach (string row in rows)
            {
                byte[] rec = t.Blank();
                t.Apply(rec, row);
                t.Write(0, rec);
            }
            t.Release();
        }

        [Fact]
        public void Init_LoadsTheMastersOfTheMonth_ForGetRecednMasterInfo()
        {
            using (var drs = new Drs(yakkyoku: 0))
            {
                // Each lookup is code, master kind and column. An unknown column or code gives an
                // empty string rather than an error.
                string[] found = drs.Domain<Host>().MasterInfo(50606, new[]
                {
                    new[] { "111000110", "s", "5" },    // 診療行為: name
                    new[] { "620000001", "y", "12" },   // 医薬品: price
                    new[] { "8830052", "b", "6" },      // 傷病名: name
                    new[] { "810000001", "c", "8" },    // コメント: keyed by three columns
                    new[] { "160000110", "h", "2" },    // 廃止診療行為: keyed by column 6
                    new[] { "111000110", "s", "200" },  // no such field
                    new[] { "999999999", "y", "5" },    // no such code
                });
                Assert.Equal(new[] { "初診料", "10.10", "高血圧症", "自由文コメント", "旧検査", "", "" }, found);
            }
        }

        [Fact]
        public void InitByComeh_ConnectsTheGovernmentMaster_WhichGetRecednMasterInfoAsksFirst()
        {
            using (var drs = new Drs(yakkyoku: 0))
            {
                GovernmentMaster();
                string[] found = drs.Domain<Host>().GovernmentMasterInfo(Cvisit(2024, 6, 1), new[]
                {
                    new[] { "111000110", "s", "12" },   // the government's points, not the file master's 291
                    new[] { "620000001", "y", "12" },   // the price in force in June 2024
                    new[] { "112007410", "s", "5" },    // in the file masters only
                });
                // The third lookup is expected to be empty, so this init path returns nothing for
                // a code that only the file masters hold.
                Assert.Equal(new[] { "300", "9.80", "" }, found);
            }
        }

        [Fact]
        public void MakeViewerFile_WritesTheClaimWithMasterNamesInPlaceOfTheCodes()
        {
            using (var drs = new Drs(yakkyoku: 0))
            {
                string uke = Path.Combine(drs.Rece, "IKA.UKE");
                // SetMaster takes these nine paths by position, so the order must match its
                // parameters.
                string[] masters = { "recdnchk_s.csv", "recdnchk_m.csv", "recdnchk_b.txt", "recdnchk_y.csv", "recdnchk_t.csv", "recdnchk_z.txt", "recdnchk_c.csv", "recdnchk_DlPutDSP.txt", "recdnchk_DlPutDYP.txt" };
                string[] shown = drs.Domain<Host>().ViewerFile(uke, masters.Select(m => @"drs\win3\" + m).ToArray());
                // Make returns 0, and the claim file name is unchanged.
                Assert.Equal(new[] { "0", uke }, shown.Take(2));
                Assert.Single(shown.Skip(2));   // 出力が完了しました。
                string[] view = File.ReadAllLines(Path.Combine(drs.Rece, "IKA_For_View.txt"));
                string[] claim = File.ReadAllLines(uke, Encoding.GetEncoding(932));
                // One view line is written for each claim line, so line indexes match between the
                // two files.
                Assert.Equal(claim.Length, view.Length);
                Assert.Equal("SY,高血圧症,20240603,0,,,01,", view[3]);
                Assert.StartsWith("SI,11,1,初診料,,291,1,", view[4]);
                Assert.StartsWith("IY,21,1,テスト錠１０ｍｇ,1,7,14,", view[5]);
                Assert.Equal(claim[6], view[6]);    // CO keeps its code
            }
        }

        [Fact]
        public void MakeViewerFile_TakesTheNamesFromTheGovernmentMasterWhenItHasOne()
        {
            using (var drs = new Drs(yakkyoku: 0))
            {
                GovernmentMaster();
                string uke = Path.Combine(drs.Rece, "IKA.UKE");
                // All nine master paths are null, so any names in the view come from the
                // government master alone.
                drs.Domain<Host>().ViewerFile(uke, new string[9]);
                string[] view = File.ReadAllLines(Path.Combine(drs.Rece, "IKA_For_View.txt"));
                // The file masters, which also hold the disease, are not read then.
                Assert.Equal("SY,8830052,20240603,0,,,01,", view[3]);
                Assert.StartsWith("SI,11,1,初診料,,291,1,", view[4]);
                Assert.StartsWith("IY,21,1,テスト錠１０ｍｇ,1,7,14,", view[5]);
            }
        }

        [Fact]
        public void SetMaster2_ShowsTheMasterSettings_AndOkSavesThem()
        {
            using (var drs = new Drs(yakkyoku: 0))
            {
                // The cells are read before the edit, so they show the settings as loaded. The XML
                // is read after OK to see what was saved.
                string[] cells = drs.Domain<Host>().SetMasterWindow(0, "s", @"drs\win3\new_s.csv");
                Assert.Contains("sta=50101", cells);
                Assert.Contains(@"s=drs\win3\recdnchk_s.csv", cells);
                Assert.Contains(@"sc=drs\win3\recdnchk_sc.csv", cells);
                var doc = new XmlDocument();
                doc.Load(Path.Combine(drs.Win3, "RecednChecker.xml"));
                Assert.Equal(@"drs\win3\new_s.csv", doc.SelectSingleNode("//master/s").InnerText);
                // A cell that was not edited keeps its loaded value in the saved file.
                Assert.Equal(@"drs\win3\recdnchk_m.csv", doc.SelectSingleNode("//master/m").InnerText);
            }
        }

        [Fact]
        public void DRSGetProfileString_ReadsTheIniBesideTheLibrary_AndFallsBackOnAValueOfTheWrongType()
        {
            using (var drs = new Drs(yakkyoku: 0))
            {
                // The ini is written in Shift_JIS into drs\win3. ProfileString is expected to read
                // it there by file name.
                File.WriteAllText(Path.Combine(drs.Win3, "cdrs.ini"), "[recedn]\nname=テスト\ncount=12\nbad=x1\n", Encoding.GetEncoding(932));
                Host host = drs.Domain<Host>();
                // Each result is the raw API value, then the typed read, then the title of any
                // window the typed read opened.
                Assert.Equal(new[] { "テスト", "テスト" }, host.ProfileString("cdrs.ini", "recedn", "name", "d", false));
                Assert.Equal(new[] { "12", "12" }, host.ProfileString("cdrs.ini", "recedn", "count", "3", true));
                // A missing key gives the default on both paths and opens no window.
                Assert.Equal(new[] { "d", "d" }, host.ProfileString("cdrs.ini", "recedn", "none", "d", false));
                // A number that is not one is shown to the user and the default taken.
                Assert.Equal(new[] { "x1", "3", "エラー" }, host.ProfileString("cdrs.ini", "recedn", "bad", "3", true));
            }
        }
    }
}
