/*
 * Drives the wizard's start page through the Site and Wizard helpers: each test builds a scratch
 * site (registry key, drs.ini, optional Oracle schema), starts the wizard on it, then sets options
 * and clicks buttons by control name and checks the page shown, the message texts kept in Said and
 * the files written. The site must exist before the wizard is made, because the wizard reads its
 * defaults from that site as it starts. A test that needs a second site disposes both helpers
 * before opening the next.
 */
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Xunit;

namespace Brains8sc移行ツール.Tests
{
    // The start page: its defaults, the folders, the Oracle connection test and where Next leads;
    // and the option boxes of the pages.
    public class StartPageTests : IDisposable
    {
        Site site;
        Wizard w;

        /// <summary>
        /// The wizard's forms are closed before the site is deleted and the working directory
        /// restored; a test that never opened leaves both null, hence the null checks.
        /// </summary>
        public void Dispose()
        {
            w?.Dispose();
            site?.Dispose();
        }

        /// <summary>
        /// Site comes first: it rewrites the updater's registry key and drs.ini that the new wizard
        /// reads.
        /// </summary>
        Wizard Open(bool oracle = false)
        {
            site = new Site(oracle);
            return w = new Wizard();
        }

        /// <summary>
        /// Radio buttons and check boxes keep Checked on separate classes, so the control is tested
        /// for RadioButton first; any other control type fails the CheckBox cast.
        /// </summary>
        bool Checked(string name) => w.Ctl<Control>(name) is RadioButton ? w.Ctl<RadioButton>(name).Checked : w.Ctl<CheckBox>(name).Checked;
        string Text(string name) => w.Ctl<Control>(name).Text;

        [Fact]
        public void Defaults_ComeFromTheUpdatersRegistryKeyAndDrsIni()
        {
            Open();
            // The last three are the server DRS folders of the three run pages; each starts as the
            // local DRS folder.
            Assert.Equal(new[] { site.Drs, site.LogDir, site.BackupDir, site.Drs, site.Drs, site.Drs },
                new[] { "txtDrsDir", "txtLogDir", "txtBackupDir", "txt7sbOracle1st_ServerDrsDir", "txt8sblOracle1st_ServerDrsDir", "txt8sblM161st_ServerDrsDir" }.Select(Text));
            // M16 (UseODBC=0) on the server (a local log folder): the database update is offered.
            Assert.True(Checked("opt8sbl") && Checked("optM16") && Checked("optToSchemaUpdate"));
            Assert.False(Checked("optOracle") || Checked("optToClientUpdate"));
            // Both helpers go before the second Open, which overwrites the fields; Dispose at the
            // end only sees the last pair.
            w.Dispose();

            // Oracle (UseODBC=1): its connection from drs.ini, and the client update.
            site.Dispose();
            Open(oracle: true);
            Assert.True(Checked("optOracle") && Checked("optToClientUpdate"));
            // These are the OdbcUID, OdbcPass and OdbcDrv values that Site writes into drs.ini for
            // Oracle.
            Assert.Equal(new[] { "brains", "brains", "BRAINS" }, new[] { "txtOraUid", "txtOraPwd", "txtOraDrv" }.Select(Text));
            Assert.True(w.Ctl<Panel>("pnlOracle").Enabled);
        }

        [Fact]
        public void Defaults_WithoutTheDatabaseSettingInDrsIni_AreM16AndTheClientUpdate()
        {
            site = new Site();
            // drs.ini is replaced before the wizard exists, so it starts with no UseODBC line at
            // all.
            File.WriteAllText(Path.Combine(site.Win3, "drs.ini"), "[NB1]\r\nUseKaigo=0\r\n", Site.Sjis);
            w = new Wizard();
            Assert.True(Checked("optM16") && Checked("optToClientUpdate"));
            Assert.False(Checked("optOracle") || Checked("optToSchemaUpdate"));
        }

        [Fact]
        public void Folders_AreChosenInTheFolderDialog_AndOpened()
        {
            Open();
            string other = Path.Combine(site.Root, "backup2");
            Directory.CreateDirectory(other);
            // With FolderChoice set, the timer answers the folder dialog with OK and this path,
            // and adds the dialog's description to Said.
            w.FolderChoice = other;
            w.Click("btnDialogBackupDir");
            Assert.Contains("退避先フォルダを指定してください。", w.Said);
            Assert.Equal(other, Text("txtBackupDir"));

            w.Click("btnOpenDrsDir");
            w.Click("btnOpenBackupDir");
            w.Click("btnOpenLogDir"); // not made yet: nothing opens
            // The stub xdg-open writes one line per opened folder; the log folder, made only by
            // Next, gives no line.
            Assert.Equal(new[] { site.Drs, other }, File.ReadAllLines(site.XdgOpenLog));
        }

        [Fact]
        public void OracleTest_SaysWhetherTheSchemaOpens()
        {
            Open(oracle: true);
            w.Click("btnOracleTest");
            Assert.Equal("接続OK!!", w.Said.Last());
            // A driver name with no schema behind it makes the test fail with the Oracle error.
            w.Ctl<TextBox>("txtOraDrv").Text = "NOWHERE";
            w.Click("btnOracleTest");
            Assert.StartsWith("ORA-12154", w.Said.Last());

            // Next does not leave the page while the schema does not open.
            w.Click("btnNext01");
            Assert.Equal("接続できませんでした。BRAINS接続情報を確認して下さい。", w.Said.Last());
            Assert.Equal("tabPageStart", w.Page);
        }

        [Fact]
        public void Next_LeadsToThePageOfTheEditionAndDatabase_AfterCheckingTheFolders()
        {
            Open(oracle: true);
            // LogDir is built with backslashes; the existence checks use its slash form.
            string log = site.LogDir.Replace('\\', '/');
            Assert.False(Directory.Exists(log));
            w.Ctl<TextBox>("txtDrsDir").Text = Path.Combine(site.Root, "nowhere");
            w.Click("btnNext01");
            Assert.Equal("DRSフォルダを確認して下さい。", w.Said.Last());
            Assert.Equal("tabPageStart", w.Page);
            w.Ctl<TextBox>("txtDrsDir").Text = site.Drs;

            // Each row: the run choice, edition and database to tick, the page Next must show, and
            // that page's Back button. Every row sets all three, so no choice carries over.
            var pages = new[] {
                new[] { "optToClientUpdate", "opt8sbl", "optOracle", "tabPageClientUpdate", "btnPrev04" },
                new[] { "optToSchemaUpdate", "opt7sb", "optOracle", "tabPage7sbOracle1st", "btnPrev03_2" },
                new[] { "optToSchemaUpdate", "opt8sbl", "optOracle", "tabPage8sblOracle1st", "btnPrev03_3" },
                new[] { "optToSchemaUpdate", "opt7sb", "optM16", "tabPage7sbM161st", "btnPrev02" },
                new[] { "optToSchemaUpdate", "opt8sbl", "optM16", "tabPage8sblM161st", "btnPrev03_4" } };
            foreach (var p in pages)
            {
                w.Check(p[0]);
                w.Check(p[1]);
                w.Check(p[2]);
                w.Click("btnNext01");
                Assert.Equal(p[3], w.Page);
                // Click refuses a button that is not visible, so this also proves the Back button
                // belongs to the page shown.
                w.Click(p[4]);
                Assert.Equal("tabPageStart", w.Page);
            }
            // The log and backup folders under the tool's name were made on the way.
            Assert.True(Directory.Exists(log) && Directory.Exists(site.BackupDir.Replace('\\', '/')));
        }

        [Fact]
        public void OptionBoxes_ColourWhenTicked_AndCsvImportOnlyNeedsMdealInUseAndSql()
        {
            Open();
            var csvOnly = w.Ctl<CheckBox>("chkMdealCsvImportOnly");
            // As the page starts: MDEAL not used, so no CSV import only.
            Assert.True(Checked("chkMdealNotUse") && Checked("chkSchemaUpdateUseSQL8sbl"));
            // CSV import only is offered just while MDEAL is in use and SQL is ticked.
            Assert.False(csvOnly.Enabled);
            Assert.Equal(System.Drawing.Color.IndianRed, w.Ctl<CheckBox>("chkMdealNotUse").ForeColor);

            w.Check("chkMdealNotUse", false);
            Assert.True(csvOnly.Enabled);
            Assert.Equal(System.Drawing.Color.Black, w.Ctl<CheckBox>("chkMdealNotUse").ForeColor);
            csvOnly.Checked = true;
            Assert.Equal(System.Drawing.Color.IndianRed, csvOnly.ForeColor);

            w.Check("chkSchemaUpdateUseSQL8sbl", false);
            // Unticking SQL both disables and unticks CSV import only, even though it was ticked
            // just before.
            Assert.False(csvOnly.Enabled || csvOnly.Checked);
            Assert.Equal(System.Drawing.Color.Black, w.Ctl<CheckBox>("chkSchemaUpdateUseSQL8sbl").ForeColor);

            w.Check("chk8sblOracleSchemaUpdateOnly", false);
            Assert.Equal(System.Drawing.Color.Black, w.Ctl<CheckBox>("chk8sblOracleSchemaUpdateOnly").ForeColor);
            w.Check("chkSchemaUpdateUseSQL", false);
            Assert.Equal(System.Drawing.Color.Black, w.Ctl<CheckBox>("chkSchemaUpdateUseSQL").ForeColor);

            // The shutdown box of the client page (network mode) enables its settings.
            w.Check("optToClientUpdate");
            w.Click("btnNext01");
            w.Check("optModeNetwork");
            // The shutdown settings stay disabled until the box is ticked.
            Assert.False(w.Ctl<Panel>("pnlShutdown").Enabled);
            w.Check("chkShutDown");
            Assert.True(w.Ctl<Panel>("pnlShutdown").Enabled);
        }
    }
}
