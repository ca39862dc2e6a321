using System.IO;
using System.Linq;
using System.Text;
using System.Xml;
using AutoFCTest;
using Xunit;

namespace RecednChecker.Tests
{
    public class LibraryTests
    {
        [Fact]
        public void Init_LoadsTheMastersOfTheMonth_ForGetRecednMasterInfo()
        {
            using (var drs = new Drs(yakkyoku: 0))
            {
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
        public void MakeViewerFile_WritesTheClaimWithMasterNamesInPlaceOfTheCodes()
        {
            using (var drs = new Drs(yakkyoku: 0))
            {
                string uke = Path.Combine(drs.Rece, "IKA.UKE");
                string[] masters = { "recdnchk_s.csv", "recdnchk_m.csv", "recdnchk_b.txt", "recdnchk_y.csv", "recdnchk_t.csv", "recdnchk_z.txt", "recdnchk_c.csv", "recdnchk_DlPutDSP.txt", "recdnchk_DlPutDYP.txt" };
                string[] shown = drs.Domain<Host>().ViewerFile(uke, masters.Select(m => @"drs\win3\" + m).ToArray());
                Assert.Equal(new[] { "0", uke }, shown.Take(2));
                Assert.Single(shown.Skip(2));   // 出力が完了しました。
                string[] view = File.ReadAllLines(Path.Combine(drs.Rece, "IKA_For_View.txt"));
                string[] claim = File.ReadAllLines(uke, Encoding.GetEncoding(932));
                Assert.Equal(claim.Length, view.Length);
                Assert.Equal("SY,高血圧症,20240603,0,,,01,", view[3]);
                Assert.StartsWith("SI,11,1,初診料,,291,1,", view[4]);
                Assert.StartsWith("IY,21,1,テスト錠１０ｍｇ,1,7,14,", view[5]);
                Assert.Equal(claim[6], view[6]);    // CO keeps its code
            }
        }

        [Fact]
        public void SetMaster2_ShowsTheMasterSettings_AndOkSavesThem()
        {
            using (var drs = new Drs(yakkyoku: 0))
            {
                string[] cells = drs.Domain<Host>().SetMasterWindow(0, "s", @"drs\win3\new_s.csv");
                Assert.Contains("sta=50101", cells);
                Assert.Contains(@"s=drs\win3\recdnchk_s.csv", cells);
                Assert.Contains(@"sc=drs\win3\recdnchk_sc.csv", cells);
                var doc = new XmlDocument();
                doc.Load(Path.Combine(drs.Win3, "RecednChecker.xml"));
                Assert.Equal(@"drs\win3\new_s.csv", doc.SelectSingleNode("//master/s").InnerText);
                Assert.Equal(@"drs\win3\recdnchk_m.csv", doc.SelectSingleNode("//master/m").InnerText);
            }
        }

        [Fact]
        public void DRSGetProfileString_ReadsTheIniBesideTheLibrary_AndFallsBackOnAValueOfTheWrongType()
        {
            using (var drs = new Drs(yakkyoku: 0))
            {
                File.WriteAllText(Path.Combine(drs.Win3, "cdrs.ini"), "[recedn]\nname=テスト\ncount=12\nbad=x1\n", Encoding.GetEncoding(932));
                Host host = drs.Domain<Host>();
                Assert.Equal(new[] { "テスト", "テスト" }, host.ProfileString("cdrs.ini", "recedn", "name", "d", false));
                Assert.Equal(new[] { "12", "12" }, host.ProfileString("cdrs.ini", "recedn", "count", "3", true));
                Assert.Equal(new[] { "d", "d" }, host.ProfileString("cdrs.ini", "recedn", "none", "d", false));
                // A number that is not one is shown to the user and the default taken.
                Assert.Equal(new[] { "x1", "3", "エラー" }, host.ProfileString("cdrs.ini", "recedn", "bad", "3", true));
            }
        }
    }
}
