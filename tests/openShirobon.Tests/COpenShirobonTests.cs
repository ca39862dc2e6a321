using System;
using System.IO;
using System.Threading;
using openShirobon;
using Xunit;

namespace openShirobon.Tests
{
    // openShirobon() hands the address to the browser launcher: the stand-in xdg-open in stubs/
    // records it in $XDG_OPEN_LOG. One class, as the tests share that log.
    public class COpenShirobonTests
    {
        static string Open(int kuid, int ikaYakkyoku, string kubun, string name)
        {
            string dir = AppDomain.CurrentDomain.BaseDirectory;
            while (!File.Exists(Path.Combine(dir, "Enterprise.sln"))) dir = Path.GetDirectoryName(dir);
            string log = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + ".log");
            Environment.SetEnvironmentVariable("PATH", Path.Combine(dir, "stubs", "xdg-open") + ":" + Environment.GetEnvironmentVariable("PATH"));
            Environment.SetEnvironmentVariable("XDG_OPEN_LOG", log);
            var o = new COpenShirobon { nKuid = kuid, nIkaYakkyoku = ikaYakkyoku, strKubun = kubun, strName = name };
            o.openShirobon();
            for (int i = 0; i < 30 && !File.Exists(log); i++) Thread.Sleep(50);
            Thread.Sleep(50);
            return File.Exists(log) ? File.ReadAllText(log).Trim() : null;
        }

        [Fact]
        public void OpenShirobon_SendsTheFeeCodeAndNameToTheMedicalFeeSite()
        {
            Assert.Equal("https://shirobon.net/medicalfee/latest/ika/r06_ika/?search_keyword=A000-1-3+初診料", Open(1, 1, "A000-1-3", "初診料"));
        }

        [Fact]
        public void OpenShirobon_BuildsEachKuidRangeItsOwnWay()
        {
            // A medical code without a dash at index 4 keeps four characters; a dash group too short to take is left off.
            Assert.Equal("https://shirobon.net/medicalfee/latest/ika/r06_ika/?search_keyword=B001", Open(255, 1, "B00123", ""));
            Assert.Equal("https://shirobon.net/medicalfee/latest/ika/r06_ika/?search_keyword=B001-2", Open(115, 1, "B001-26-", ""));
            // Dispensing codes go whole, and a name alone is a keyword too.
            Assert.Equal("https://shirobon.net/medicalfee/latest/chozai/r06_chozai/?search_keyword=00-1+調剤基本料", Open(171, 3, "00-1", "調剤基本料"));
            Assert.Equal("https://shirobon.net/medicalfee/latest/chozai/r06_chozai/?search_keyword=名前", Open(173, 3, "", "名前"));
            // Drugs search the drug database by the widened name, only with a code set.
            Assert.Equal("https://www.kegg.jp/medicus-bin/search_drug?search_keyword=アスピリン錠", Open(160, 1, "1143001", "ｱｽﾋﾟﾘﾝ錠"));
            Assert.Equal("https://www.kegg.jp/medicus-bin/search_drug?search_keyword=", Open(150, 1, "", "ｱｽﾋﾟﾘﾝ"));
            // Other kuids, and the fee site with neither medical nor dispensing chosen, open nothing.
            Assert.Null(Open(120, 1, "A000", "x"));
            Assert.Null(Open(1, 2, "A000", "x"));
        }

        [Fact]
        public void ClearCondition_KeepsTheKuidAndTheKind()
        {
            var o = new COpenShirobon { nKuid = 151, nIkaYakkyoku = 3, strName = "n", strKubun = "k", strYJCode = "y", strPelsaliaCode = "p" };
            o.clearCondition();
            Assert.Equal(new object[] { 151, 3, "", "", "", "" }, new object[] { o.nKuid, o.nIkaYakkyoku, o.strName, o.strKubun, o.strYJCode, o.strPelsaliaCode });
        }

        [Fact]
        public void KanaHelpers_WidenOnlyHalfWidthKana()
        {
            Assert.True(COpenShirobon.isHanKana("ｱｲｳ ﾟ"));
            Assert.False(COpenShirobon.isHanKana("アa"));
            Assert.False(COpenShirobon.isHanKana(null));
            Assert.Equal("ガギ錠Aパ", COpenShirobon.HanKanaToZenKana("ｶﾞｷﾞ錠Aﾊﾟ"));
        }
    }
}
