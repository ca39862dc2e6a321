using System;
using System.IO;
using System.Linq;
using PantbLib;
using Xunit;
using Xunit.Abstractions;

namespace Brains8sc移行ツール.Tests
{
    // Each migration from the start page on a sample DRS of its own (see Site), as a user runs it:
    // choose the edition and the database, Next, then the run button of the page shown. A run
    // ends with the client update of this PC, whose registration batch takes the program's 90 s.
    public class MigrationTests : IDisposable
    {
        readonly ITestOutputHelper output;
        Site site;
        Wizard w;

        public MigrationTests(ITestOutputHelper output)
        {
            this.output = output;
        }

        public void Dispose()
        {
            w?.Dispose();
            output.WriteLine(site?.Logs());
            site?.Dispose();
        }

        Wizard Start(bool oracle, bool sb7)
        {
            site = new Site(oracle);
            w = new Wizard();
            if (sb7) w.Check("opt7sb");
            // With Oracle the start page offers the client update: the database update is chosen.
            w.Check("optToSchemaUpdate");
            return w;
        }

        static DbfTable Table(string path) => DbfTable.Open(path);

        static int Mdconts(string path, out int records)
        {
            var t = Table(path);
            try
            {
                records = t.RecordCount;
                return t.Fields.Count(f => f.Name.StartsWith("MDCONT"));
            }
            finally
            {
                t.Release();
            }
        }

        string Win3(string file) => site.Text(Path.Combine(site.Win3, file));

        [Fact]
        public void Sb7M16_ReplacesAndWidensMdeal_UpdatesTheSchema_AndTheClientFiles()
        {
            Start(false, true);
            string desktop = site.Desktop();
            var old = (IWshRuntimeLibrary.WshShortcut)new IWshRuntimeLibrary.WshShellClass().CreateShortcut(Path.Combine(desktop, "nb7sb.lnk"));
            old.TargetPath = @"C:\drs\nb7sb.exe";
            old.Save();

            w.Click("btnNext01");
            Assert.Equal("tabPage7sbM161st", w.Page);
            w.Click("btnExec7sbM161st");
            Assert.StartsWith("[M16 スキーマアップデート]は完了しました。", w.Said.Last());

            // The prepared MDEAL (4 records) took the place of the old one (3, kept), then got 21 MDCONT fields.
            int records;
            Assert.Equal(21, Mdconts(Path.Combine(site.Dbf, "MDEAL.DBF"), out records));
            Assert.Equal(4, records);
            Assert.Equal(3, Mdconts(site.BackupDir + @"\" + System.Net.Dns.GetHostName() + @"\MDEAL差し替え前\dbf\MDEAL.DBF", out records));
            Assert.Equal(3, records);
            // 020's SCSchemaUpdate ran with /auto in win3.
            Assert.Contains("処理終了", Win3("SCSchemaUpdate.log"));
            // The kim and template folders of the server, named in file.tbl; position.ini and drs.ini.
            Assert.True(File.Exists(Path.Combine(site.Drs, "kim", "dummy.kim")));
            Assert.True(File.Exists(Path.Combine(site.Drs, "template", "bottan_white.sel")));
            string tbl = Win3("file.tbl");
            Assert.Contains("#define " + site.Drs + @"\kim\*.kim", tbl);
            Assert.Contains("#define " + site.Drs + @"\template\*.sel", tbl);
            Assert.Contains("DefaultGamenMV00=ｶﾙﾃ記入 ( WHITE )", Win3("position.ini"));
            Assert.DoesNotContain("(karte)", Win3("position.ini"));
            Assert.Contains("DefaultGamen00=ｶﾙﾃ記入 ( WHITE )", Win3("drs.ini"));
            Assert.Contains("UseSC=1", Win3("drs.ini"));
            // The client files, their registration batch, the shortcuts and the log.
            Assert.True(File.Exists(Path.Combine(site.Win3, "belsadex_all_reg.log")));
            Assert.Equal(new[] { "ﾏﾙﾁﾒﾃﾞｨｱ患者登録 ｶﾙﾃ記入(nb8sc).lnk" }, Directory.GetFiles(desktop).Select(Path.GetFileName));
            Assert.True(File.Exists(site.Drs + "/Brains8sc移行ツール_client.log"));
            Assert.Contains("Brains8sc移行ツール_スキーマアップデート_", File.ReadAllText(site.XdgOpenLog));
        }

        [Fact]
        public void Sbl8M16_WidensMdeal_RunsScSchemaUpdate_AndUpdatesTheClient()
        {
            Start(false, false);
            w.Click("btnNext01");
            Assert.Equal("tabPage8sblM161st", w.Page);
            w.Click("btnExec8sblM161st");
            Assert.StartsWith("[8SBL M16]は完了しました。", w.Said.Last());

            int records;
            Assert.Equal(21, Mdconts(Path.Combine(site.Dbf, "MDEAL.DBF"), out records));
            Assert.Equal(3, records);
            // The table as it was, kept before the widening.
            Assert.Equal(3, Mdconts(site.BackupDir + @"\8sblM161st\mdeal拡張前\dbf\MDEAL.DBF", out records));
            string log = site.Log("Brains8sc移行ツール_8sblM161st_");
            Assert.Contains("mdcont = 3", log);
            Assert.Contains("変換が終了しました。", log);
            Assert.Contains("MishukinShuseiMode=1", Win3("drs.ini"));
            // 8SBL keeps its karte screen setting and file.tbl.
            Assert.Contains("DefaultGamen00=ｶﾙﾃ記入 (karte)", Win3("drs.ini"));
            Assert.DoesNotContain("kim", Win3("file.tbl"));
            Assert.True(File.Exists(Path.Combine(site.Win3, "belsadex_all_reg.log")));
        }

        [Fact]
        public void Sb7Oracle_MovesMdealIntoOracle_RunsTheSqlSchemaUpdate_AndDbmanM()
        {
            Start(true, true);
            Assert.True(w.Ctl<System.Windows.Forms.RadioButton>("optOracle").Checked);
            Directory.CreateDirectory(Path.Combine(site.Dbf, "0a"));
            w.Click("btnNext01");
            Assert.Equal("tabPage7sbOracle1st", w.Page);
            Assert.True(w.Ctl<System.Windows.Forms.CheckBox>("chkSchemaUpdateUseSQL").Checked);
            w.Click("btnExec7sbOracle1st");
            Assert.StartsWith("[7sb Oracle]は完了しました。", w.Said.Last());

            // The old MDEAL_DBF kept as MDEAL_DBF_BAK; the prepared one copied in, with its indexes.
            Assert.Equal(new[] { "3" }, site.Sql("select count(*) from MDEAL_DBF_BAK"));
            Assert.Equal(new[] { "4" }, site.Sql("select count(*) from MDEAL_DBF"));
            Assert.Equal(new[] { "MDEAL2_NDX", "MDEAL_NDX" }, site.Sql("select name from sqlite_master where type = 'index' and tbl_name = 'MDEAL_DBF' order by name"));
            // The SQL schema update: each table backed up and given CNTNTUPT0B5.
            string today = DateTime.Now.ToString("yyyyMMdd");
            foreach (var t in new[] { "COMEH_DBF", "PERSON_DBF", "MDEAL_DBF" })
            {
                Assert.Single(site.Sql("select 1 from sqlite_master where upper(name) = '" + t + "_" + today + "'"));
                Assert.Single(site.Sql("select 1 from pragma_table_info('" + t + "') where name = 'CNTNTUPT0B5'"));
            }
            // The unneeded server DBF folder moved to the backup; DBMAN /M ran to its end.
            Assert.False(Directory.Exists(Path.Combine(site.Dbf, "0a")));
            Assert.Contains("dbman32.exe: end /M", Win3("dbg.txt"));
            string ini = Win3("drs.ini");
            Assert.Contains("[scschemaupdate]\r\nOdbcKbn=3\r\nExecExmdcont=1\r\nExmdcontSize=90", ini);
            Assert.Contains("#define " + site.Drs + @"\template\*.sel", Win3("file.tbl"));
            Assert.True(File.Exists(Path.Combine(site.Win3, "belsadex_all_reg.log")));
        }

        [Fact]
        public void Sb7Oracle_WithATableTheSqlSchemaUpdateCannotAlter_StopsBeforeDbmanM()
        {
            Start(true, true);
            site.Sql("drop table COMEH_DBF");
            w.Click("btnNext01");
            w.Click("btnExec7sbOracle1st");

            // ALTER TABLE COMEH_DBF fails: the run ends there, not as done.
            Assert.DoesNotContain(w.Said, s => s.StartsWith("[7sb Oracle]は完了しました。"));
            string dbg = Path.Combine(site.Win3, "dbg.txt");
            Assert.False(File.Exists(dbg) && site.Text(dbg).Contains("dbman32.exe: end /M"));
            Assert.False(File.Exists(Path.Combine(site.Win3, "belsadex_all_reg.log")));
        }

        [Fact]
        public void Sbl8Oracle_SchemaUpdateOnly_ImportsMdealThroughCsvInto21Mdconts()
        {
            Start(true, false);
            w.Click("btnNext01");
            Assert.Equal("tabPage8sblOracle1st", w.Page);
            // The options as the page starts: MDEAL not used (its table replaced), SQL, schema update only.
            Assert.True(w.Ctl<System.Windows.Forms.CheckBox>("chkMdealNotUse").Checked);
            Assert.True(w.Ctl<System.Windows.Forms.CheckBox>("chkSchemaUpdateUseSQL8sbl").Checked);
            Assert.True(w.Ctl<System.Windows.Forms.CheckBox>("chk8sblOracleSchemaUpdateOnly").Checked);
            string ini = Win3("drs.ini");
            w.Click("btnExec8sblOracle1st");
            Assert.StartsWith("[8sbl Oracle]は完了しました。", w.Said.Last());

            // MDEAL_DBF was replaced by the prepared table, then rebuilt from its CSV with 21 MDCONT
            // columns of 90 bytes and CNTNTUPT0B5.
            Assert.Equal(new[] { "3" }, site.Sql("select count(*) from MDEAL_DBF_BAK"));
            Assert.Equal(new[] { "4" }, site.Sql("select count(*) from MDEAL_DBF"));
            Assert.Equal(21, site.Sql("select name from pragma_table_info('MDEAL_DBF') where name like 'MDCONT%0B90'").Count);
            Assert.Equal(new[] { "0000000000" }, site.Sql("select distinct CNTNTUPT0B5 from MDEAL_DBF"));
            Assert.Equal(new[] { "533a20686561646163686500" }, site.Sql("select substr(MDCONT0B90, 1, 24) from MDEAL_DBF where RECNO = 1"));
            Assert.Single(site.Sql("select 1 from pragma_table_info('COMEH_DBF') where name = 'CNTNTUPT0B5'"));
            Assert.Single(site.Sql("select 1 from pragma_table_info('PERSON_DBF') where name = 'CNTNTUPT0B5'"));
            // Schema update only: drs.ini and the client files are left alone.
            Assert.Equal(ini, Win3("drs.ini"));
            Assert.False(File.Exists(Path.Combine(site.Win3, "belsadex_all_reg.log")));
        }
    }
}
