using System.IO;
using System.Windows.Forms;
using Xunit;

namespace SCSchemaUpdate.Tests
{
    // drs.ini [dbman] UseODBC: the tables are in an ODBC server (file.tbl maps them under "odbc\").
    public class OdbcTests
    {
        const string Tables = @".\odbc\";

        static Drs OdbcDrs(string drsIni)
        {
            var drs = new Drs("[dbman]\r\nUseODBC=1\r\n" + drsIni, Tables);
            Directory.CreateDirectory(drs.P("odbc"));
            foreach (string f in Directory.GetFiles(drs.Win3))
                if (f.EndsWith(".dbf") || f.EndsWith(".ndx")) File.Move(f, Path.Combine(drs.P("odbc"), Path.GetFileName(f)));
            return drs;
        }

        [Fact]
        public void MissingSettings_AreShownAndTheWindowCloses()
        {
            using (var drs = OdbcDrs("OdbcDrv=drs\r\nOdbcUID=drs\r\n[scschemaupdate]\r\nodbcKbn=4\r\nExmdcontSize=255\r\n"))
            {
                Ui.AnswerMessageBoxes(DialogResult.OK);
                var form = new MainForm();
                form.Show();
                Ui.Pump();
                Assert.True(form.IsDisposed);
                Assert.Contains(" DRS.INIファイルの次の設定が不正、又は不足しています：\r\nセクション[scschemaupdate] ⇒ キー[odbcKbn]\r\nセクション[scschemaupdate] ⇒ キー[ExecExmdcont]\r\nセクション[dbman] ⇒ キー[OdbcPass]" + System.Environment.NewLine, drs.Log);
            }
        }

        [Fact]
        public void PreCheck_StopsTheRunWhenTheServerCannotBeUsed()
        {
            using (var drs = OdbcDrs("OdbcDrv=drs\r\nOdbcUID=drs\r\nOdbcPass=drs\r\n[scschemaupdate]\r\nodbcKbn=0\r\nExecExmdcont=1\r\nExmdcontSize=255\r\n"))
            {
                // A PostgreSQL data source on a port of this machine where no server listens.
                File.WriteAllText(drs.P("odbc.ini"), "[drs]\nDriver=PostgreSQL Unicode\nServername=127.0.0.1\nPort=9\nDatabase=drs\n");
                drs.RunAuto(drs.P("odbc.ini"));

                // The tables under odbc\ are in the server: the engine cannot open mdeal.dbf.
                string log = drs.Log;
                Assert.Contains("【事前チェック】DB変換処理開始", log);
                Assert.Contains("mdeal.dbfのオープンに失敗しました。", log);
                Assert.Contains("事前チェック処理中にエラーが発生しました。処理を中止します。", log);
                Assert.DoesNotContain("mdeal.dbfの変換開始", log);
            }
        }
    }
}
