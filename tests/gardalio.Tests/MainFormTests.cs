/*
 * Drives gardalio's MainForm in-process against a DRS folder tree, a server folder, KH files, a
 * SQLite BRAINS schema and a DRSTBL_INFO CSV, all built under a fresh tmp folder, plus registry
 * values a first start reads. Save writes gardalioSetting.xml through the EnvXml serializer, so a
 * test can start from stored settings. Open starts a timer that answers each message box with Yes,
 * keeping its text in said, and each folder dialog with folderChoice, then shows the form. Click
 * selects a button's tab before clicking it, and Rows reads the table back for the restore checks.
 * One test runs gardalio.exe as its own process with /exec /kh.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text;
using System.Threading;
using System.Windows.Forms;
using System.Xml.Serialization;
using Microsoft.Win32;
using Mono.Data.Sqlite;
using gardalio;
using Xunit;

namespace gardalio.Tests
{
    // A DRS folder with its drs.ini (Oracle mode) and file.tbl, the server's DRS folder, KH files, the
    // Oracle schema BRAINS (the stand-in's SQLite file) and a DRSTBL_INFO CSV. The program keeps its
    // settings and default_kh beside its exe, here the test's bin folder: one class, run in turn.
    public class MainFormTests : IDisposable
    {
        static readonly Encoding Sjis = Encoding.GetEncoding(932);
        /// <summary>
        /// The settings file and default_kh live beside the assembly, so they are created and
        /// deleted around every test.
        /// </summary>
        static readonly string Bin = Path.GetDirectoryName(typeof(MainForm).Assembly.Location);
        static readonly string Settings = Path.Combine(Bin, "gardalioSetting.xml");
        readonly string tmp = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
        string Drs => Path.Combine(tmp, "drs");
        string KhDir => Path.Combine(Drs, "khdata");
        string Server => Path.Combine(tmp, "srv", "drs");
        string Csv => Path.Combine(tmp, "DRSTBL_INFO.csv");
        string Db => Path.Combine(tmp, "ora", "BRAINS.db");
        /// <summary>
        /// Texts of the answered message boxes, in the order shown; tests check Contains, Last or
        /// the one before last.
        /// </summary>
        readonly List<string> said = new List<string>();
        /// <summary>
        /// A 50 ms WinForms timer on the UI thread; a modal box's own message loop still fires it,
        /// which is how the boxes get answered.
        /// </summary>
        readonly System.Windows.Forms.Timer answering = new System.Windows.Forms.Timer { Interval = 50 };
        /// <summary>
        /// The folder handed to the next folder dialog; null until a test sets it.
        /// </summary>
        string folderChoice;

        public MainFormTests()
        {
            foreach (var d in new[] { Path.Combine(Drs, "win3"), KhDir, Path.Combine(Server, "win3"), Path.Combine(tmp, "ora"), Path.Combine(tmp, "log"), Path.Combine(Bin, "default_kh") })
                Directory.CreateDirectory(d);
            // UseODBC=1 with OdbcDrv, OdbcUID and OdbcPass; the first-run test expects Oracle mode
            // and BRAINS/drs/pw taken from here.
            File.WriteAllText(Path.Combine(Drs, "win3", "Drs.ini"), "[dbman]\r\nUseODBC=1\r\nOdbcDrv=BRAINS\r\nOdbcUID=drs\r\nOdbcPass=pw\r\n", Sjis);
            // The \drs\khdata\kh*.dbf line is the one the KH tab test expects the source folder to
            // be derived from.
            File.WriteAllText(Path.Combine(Drs, "win3", "file.tbl"), "#define \\drs\\khdata\\kh*.dbf\r\n#define \\drs\\data\\*.dbf\r\n", Sjis);
            // KH, index and rdtyou files plus person.dbf: deletion moves the first three and
            // leaves person.dbf.
            foreach (var f in new[] { "kh01.dbf", "kh01.ndx", "rdtyou40.dbf", "person.dbf" }) File.WriteAllText(Path.Combine(KhDir, f), f);
            // The default copied back after deletion; its text "empty" tells it apart from the
            // moved original, whose text is its own name.
            File.WriteAllText(Path.Combine(Bin, "default_kh", "kh01.dbf"), "empty");
            // Two rows that differ from the table's single row, so a restore has a visible effect.
            File.WriteAllText(Csv, "1,'D','deal','D202404','','',''\r\n2,'I','mdeal','I202404','x','y','z'\r\n", Sjis);
            Sql("create table drstbl_info (RECNO integer, TBLKIND text, TBLNAME text, NDXNAME0C15 text, NDXNAME1 text, NDXNAME2 text, NDXNAME3 text)",
                "insert into drstbl_info values (1, 'D', 'deal', 'D202304', '', '', '')");
            // The folder holding BRAINS.db is given through DATAACCESS_ORACLE_DIR; the tests
            // expect BRAINS to open and NOWHERE to fail.
            Environment.SetEnvironmentVariable("DATAACCESS_ORACLE_DIR", Path.Combine(tmp, "ora"));
            // First-start defaults: FileDir is the server DRS folder plus \BRAINSファイル更新, and the
            // test expects the server folder box to show its parent, Server.
            var reg = Registry.LocalMachine.CreateSubKey(@"Software\jaltebex\BRAINSファイル更新");
            reg.SetValue("DrsDir", Drs);
            reg.SetValue("FileDir", Server + @"\BRAINSファイル更新");
            // Without a settings file the form behaves as on a first start.
            File.Delete(Settings);
        }

        public void Dispose()
        {
            answering.Stop();
            foreach (Form f in Application.OpenForms.Cast<Form>().ToList()) f.Dispose();
            File.Delete(Settings);
            Directory.Delete(Path.Combine(Bin, "default_kh"), true);
            Directory.Delete(tmp, true);
        }

        void Sql(params string[] statements)
        {
            using (var c = new SqliteConnection("Data Source=" + Db))
            {
                c.Open();
                foreach (var s in statements) using (var cmd = new SqliteCommand(s, c)) cmd.ExecuteNonQuery();
            }
        }

        List<string> Rows()
        {
            var rows = new List<string>();
            using (var c = new SqliteConnection("Data Source=" + Db))
            {
                c.Open();
                // Each row comes out as RECNO:NDXNAME0C15, ordered by RECNO, for example
                // "1:D202404".
                using (var r = new SqliteCommand("select RECNO, NDXNAME0C15 from drstbl_info order by RECNO", c).ExecuteReader())
                    while (r.Read()) rows.Add(r[0] + ":" + r[1]);
            }
            return rows;
        }

        void Save(bool timer = false)
        {
            // Timer on gives an interval of 1 and off gives 0. KHDestDir is KH退避 under khdata.
            var env = new EnvXml { DrsDir = Drs, LogDir = Path.Combine(tmp, "log"), ServerDrsDir = Server, Oracle = true, OraDns = "BRAINS", OraUid = "drs", OraPwd = "pw",
                DrstblInfo_SourceCsv = Csv, DrstblInfo_UseTimer = timer, DrstblInfo_TimerInterval = timer ? 1 : 0, KHSourceDir = KhDir, KHDestDir = Path.Combine(KhDir, "KH退避") };
            using (var w = new StreamWriter(Settings, false, new UTF8Encoding(false))) new XmlSerializer(typeof(EnvXml)).Serialize(w, env);
        }

        // Opens the main window as Program does; its message boxes are answered and their texts kept.
        MainForm Open()
        {
            // Handlers are added once per test instance; later Open calls reuse the running timer.
            if (!answering.Enabled)
            {
                answering.Tick += (s, e) =>
                {
                    foreach (Form f in Application.OpenForms.Cast<Form>().Where(f => f.GetType().Name == "MessageBoxForm").ToList())
                    {
                        // msgbox_text is a private field of Mono's message box form, read through
                        // reflection.
                        said.Add((string)f.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(f));
                        // Setting DialogResult ends the modal loop, so plain OK boxes close the
                        // same way.
                        f.DialogResult = DialogResult.Yes;
                    }
                    // The folder dialog (Mono's DialogForm of a FolderBrowserDialog) is answered with folderChoice.
                    foreach (Form f in Application.OpenForms.Cast<Form>().Where(f => f.GetType().Name == "DialogForm").ToList())
                    {
                        var dialog = (FolderBrowserDialog)f.GetType().GetField("owner", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(f);
                        // Writing the private selectedPath field makes SelectedPath return
                        // folderChoice once OK is given.
                        typeof(FolderBrowserDialog).GetField("selectedPath", BindingFlags.NonPublic | BindingFlags.Instance).SetValue(dialog, folderChoice);
                        f.DialogResult = DialogResult.OK;
                    }
                };
                answering.Start();
            }
            var form = new MainForm();
            form.Show();
            Pump();
            return form;
        }

        static void Pump(int ms = 300) { for (int i = 0; i < ms / 10; i++) { Application.DoEvents(); Thread.Sleep(10); } }
        static T Ctl<T>(Form f, string name) where T : Control => (T)f.Controls.Find(name, true).Single();
        // Clicks a button as a user would, on its tab.
        static void Click(Form f, string button)
        {
            var b = Ctl<Button>(f, button);
            Control page = b;
            while (!(page is TabPage)) page = page.Parent;
            Ctl<TabControl>(f, "tabControl1").SelectedTab = (TabPage)page;
            Pump(100);
            b.PerformClick();
            Pump();
        }

        [Fact]
        public void FirstRun_TakesDefaultsFromTheRegistryAndDrsIni_SaveWritesThemAndTheNextStartShowsThem()
        {
            var form = Open();
            Assert.Contains("環境を設定してください。", said);
            Assert.Equal(Drs, Ctl<TextBox>(form, "txtDrsDir").Text);
            Assert.Equal(Server, Ctl<TextBox>(form, "txtServerDrsDir").Text);
            Assert.True(Ctl<RadioButton>(form, "optBrainsDB_Oracle").Checked);
            Assert.Equal("BRAINS/drs/pw", Ctl<TextBox>(form, "txtBrainsDBinfoOracleDns").Text + "/" + Ctl<TextBox>(form, "txtBrainsDBinfoOracleUid").Text + "/" + Ctl<TextBox>(form, "txtBrainsDBinfoOraclePwd").Text);

            // An Oracle schema that does not open stops the save.
            Ctl<TextBox>(form, "txtBrainsDBinfoOracleDns").Text = "NOWHERE";
            Click(form, "btnSaveSetting");
            Assert.Contains("接続できません。設定を確認してください。", said);
            Assert.False(File.Exists(Settings));

            Ctl<TextBox>(form, "txtBrainsDBinfoOracleDns").Text = "BRAINS";
            Ctl<TextBox>(form, "txtDrstblInfo_SourceCsv").Text = Csv;
            Click(form, "btnSaveSetting");
            Assert.Contains("保存しました。", said);
            // Reads the saved XML back through the same EnvXml serializer.
            var env = (EnvXml)new XmlSerializer(typeof(EnvXml)).Deserialize(new StringReader(File.ReadAllText(Settings)));
            Assert.Equal(new object[] { Drs, Server, true, "BRAINS", Csv }, new object[] { env.DrsDir, env.ServerDrsDir, env.Oracle, env.OraDns, env.DrstblInfo_SourceCsv });
            form.Close();

            var again = Open();
            Assert.Equal(Csv, Ctl<TextBox>(again, "txtDrstblInfo_SourceCsv").Text);
            again.Close();
        }

        [Fact]
        public void TimerWithoutInterval_SaveAsksForIt_AndStoredZeroStillLoads()
        {
            // Settings kept with the timer on and no interval, as a save once allowed.
            Save(timer: true);
            // Save writes an interval of 1 for timer mode; the replace stores 0 to check that such
            // settings still load.
            File.WriteAllText(Settings, File.ReadAllText(Settings).Replace("<DrstblInfo_TimerInterval>1<", "<DrstblInfo_TimerInterval>0<"));
            var form = Open();
            Assert.Equal("0", Ctl<TextBox>(form, "txtDrstblInfo_TimerInterval").Text);
            Ctl<TextBox>(form, "txtDrstblInfo_TimerInterval").Text = "";
            Directory.CreateDirectory(Path.Combine(KhDir, "KH退避"));
            Click(form, "btnSaveSetting");
            Assert.Equal("タイマー間隔を設定してください。", said.Last());
            form.Dispose();
        }

        [Fact]
        public void ConnectionTest_SaysWhetherTheOracleSchemaOpens()
        {
            Save();
            var form = Open();
            Click(form, "btnBrainsDBinfoOracleConTest");
            Assert.Equal("接続できました。", said.Last());
            Ctl<TextBox>(form, "txtBrainsDBinfoOracleDns").Text = "NOWHERE";
            Click(form, "btnBrainsDBinfoOracleConTest");
            // A failed test shows two boxes: the ORA-12154 text first, then the connection
            // message.
            Assert.StartsWith("ORA-12154", said[said.Count - 2]);
            Assert.Equal("接続できません。環境を設定してください。", said.Last());
            form.Close();
        }

        [Fact]
        public void DrstblInfoRestore_ReplacesTheTableWithTheCsvInOneTransaction_AndRollsBackABadCsv()
        {
            Save();
            var form = Open();
            Click(form, "btnExecDrstbl_info");
            // After the restore the table matches the CSV: RECNO 1 now holds D202404 and RECNO 2
            // is added.
            Assert.Equal(new[] { "1:D202404", "2:I202404" }, Rows());
            Assert.Contains("DRSTBL_INFO復旧を実行しました。", said);

            // A line with too many values fails the insert: the delete is rolled back with it.
            File.AppendAllText(Csv, "3,'R','rdeal','R202404','','','','extra'\r\n", Sjis);
            // Row 2 is removed first, so the check below shows the rollback left the table as it
            // stood before the click instead of reloading it.
            Sql("delete from drstbl_info where RECNO = 2");
            Click(form, "btnExecDrstbl_info");
            Assert.Contains("ロールバックしました。", said);
            Assert.Equal(new[] { "1:D202404" }, Rows());
            form.Close();
        }

        [Fact]
        public void TimerWatch_RestoresOnlyWhenTheTableDiffersFromTheCsv()
        {
            Save(timer: true);
            var form = Open();
            // The tick handler is private, so it is invoked through reflection with a null sender.
            var tick = typeof(MainForm).GetMethod("timerDrstbl_info_Tick", BindingFlags.NonPublic | BindingFlags.Instance);
            Sql("update drstbl_info set NDXNAME0C15 = 'D202404'");
            // With row 1 already matching the CSV, the tick leaves the table alone, even though
            // the CSV has a second line.
            tick.Invoke(form, new object[] { null, EventArgs.Empty });
            Assert.Equal(new[] { "1:D202404" }, Rows());

            Sql("update drstbl_info set NDXNAME0C15 = 'D202304'");
            // Once row 1 differs, the tick loads the whole CSV, and no completion box is expected
            // in this path.
            tick.Invoke(form, new object[] { null, EventArgs.Empty });
            Assert.Equal(new[] { "1:D202404", "2:I202404" }, Rows());
            Assert.DoesNotContain("DRSTBL_INFO復旧を実行しました。", said);
            form.Dispose();
        }

        [Fact]
        public void KhDeletion_MovesKhAndRdtyouFilesIntoADatedFolder_ThenCopiesTheDefaults()
        {
            Save();
            var form = Open();
            Click(form, "btnExecKH");
            // Moved files go into a folder named for today as yyyyMMdd under KH退避.
            string dated = Path.Combine(KhDir, "KH退避", DateTime.Now.ToString("yyyyMMdd"));
            Assert.Equal(new[] { "kh01.dbf", "kh01.ndx", "rdtyou40.dbf" }, Directory.GetFiles(dated).Select(Path.GetFileName).OrderBy(x => x));
            // person.dbf stays, and default_kh's kh01.dbf is copied in where the original was.
            Assert.Equal(new[] { "kh01.dbf", "person.dbf" }, Directory.GetFiles(KhDir).Select(Path.GetFileName).OrderBy(x => x));
            Assert.Equal("empty", File.ReadAllText(Path.Combine(KhDir, "kh01.dbf")));
            Assert.Contains("KH削除を実行しました。", said);

            // A second run the same day takes the next numbered folder.
            Click(form, "btnExecKH");
            Assert.True(Directory.Exists(dated + "_01"));
            form.Close();
        }

        [Fact]
        public void KhSourceFolder_ComesFromFileTbl_WhenTheKhTabIsFirstShown()
        {
            Save();
            var env = File.ReadAllText(Settings);
            // Blank KH folders in the settings make the form derive them from file.tbl when the KH
            // tab is shown.
            File.WriteAllText(Settings, env.Replace("<KHSourceDir>" + KhDir + "</KHSourceDir>", "<KHSourceDir />").Replace("<KHDestDir>" + Path.Combine(KhDir, "KH退避") + "</KHDestDir>", "<KHDestDir />"));
            var form = Open();
            var tabs = Ctl<TabControl>(form, "tabControl1");
            tabs.SelectedTab = tabs.TabPages.Cast<TabPage>().First(p => p.Name == "tabEnv");
            // Going through another tab first makes the switch to tabKH a change of selection.
            tabs.SelectedTab = tabs.TabPages.Cast<TabPage>().First(p => p.Name == "tabKH");
            Pump();
            // The \drs\khdata line of file.tbl becomes DrsDir plus \khdata, and KH退避 below it.
            Assert.Equal(Drs + @"\khdata", Ctl<TextBox>(form, "txtKHSourceDir").Text);
            Assert.Equal(Drs + @"\khdata\KH退避", Ctl<TextBox>(form, "txtKHDestDir").Text);
            form.Close();
        }

        [Fact]
        public void KhSourceFolder_OnTheServer_WhoseFileTblNamesItselfByNetName()
        {
            // This PC is the server: its file.tbl names the KH folder through the server's NetName.
            File.WriteAllText(Path.Combine(Drs, "win3", "file.tbl"), "#define \\\\\\SRV\\drs\\khdata\\kh*.dbf\r\n", Sjis);
            // The server's drs.ini, in the case the program names it.
            File.WriteAllText(Path.Combine(Drs, "win3", "drs.ini"), "[dbman]\r\nNetName=SRV\r\n", Sjis);
            Save();
            // ServerDrsDir is set to Drs itself, so this PC counts as the server, and KHSourceDir
            // is cleared so it gets derived.
            File.WriteAllText(Settings, File.ReadAllText(Settings).Replace("<ServerDrsDir>" + Server + "<", "<ServerDrsDir>" + Drs + "<").Replace("<KHSourceDir>" + KhDir + "</KHSourceDir>", "<KHSourceDir />"));
            var form = Open();
            var tabs = Ctl<TabControl>(form, "tabControl1");
            tabs.SelectedTab = tabs.TabPages.Cast<TabPage>().First(p => p.Name == "tabKH");
            Pump();
            Assert.Equal(@"\\\srv\drs\khdata", Ctl<TextBox>(form, "txtKHSourceDir").Text);
            // No message box is expected when the folder is derived this way.
            Assert.Empty(said);
            form.Close();
        }

        [Fact]
        public void CommandLineExecKh_RunsTheKhDeletionAndCloses()
        {
            string app = Path.Combine(tmp, "app");
            Directory.CreateDirectory(app);
            // Copies the exe, its dlls and native .so files, so the separate process can load them
            // from app.
            foreach (var f in Directory.GetFiles(Bin).Where(f => f.EndsWith(".dll") || f.EndsWith(".so") || f.Contains("gardalio.exe"))) File.Copy(f, Path.Combine(app, Path.GetFileName(f)));
            Save();
            // The process reads its settings and default_kh beside its own exe in app, not from
            // the test's bin folder.
            File.Copy(Settings, Path.Combine(app, "gardalioSetting.xml"));
            Directory.CreateDirectory(Path.Combine(app, "default_kh"));
            File.WriteAllText(Path.Combine(app, "default_kh", "kh02.dbf"), "empty");
            var si = new ProcessStartInfo("mono", "\"" + Path.Combine(app, "gardalio.exe") + "\" /exec /kh") { UseShellExecute = false };
            using (var p = Process.Start(si)) Assert.True(p.WaitForExit(60000));
            // Three files are moved (kh01.dbf, kh01.ndx and rdtyou40.dbf), and kh02.dbf from app's
            // default_kh is copied in.
            Assert.Equal(3, Directory.GetFiles(Path.Combine(KhDir, "KH退避", DateTime.Now.ToString("yyyyMMdd"))).Length);
            Assert.True(File.Exists(Path.Combine(KhDir, "kh02.dbf")));
            // The only log in tmp/log, the LogDir saved above.
            string log = File.ReadAllText(Directory.GetFiles(Path.Combine(tmp, "log")).Single(), Sjis);
            Assert.Contains("コマンドラインから実行のため、アプリを終了します。", log);
        }

        [Fact]
        public void FolderPickers_FillTheirBoxes_AndTheOpenButtonsHandTheFolderToTheFileBrowser()
        {
            Save();
            var form = Open();
            // The next folder dialog answers with Server.
            folderChoice = Server;
            Click(form, "btnOpenDialogKHDestDir");
            Assert.Equal(Server, Ctl<TextBox>(form, "txtKHDestDir").Text);

            string repo = Bin;
            while (!File.Exists(Path.Combine(repo, "Enterprise.sln"))) repo = Path.GetDirectoryName(repo);
            string log = Path.Combine(tmp, "xdg-open.log");
            // The stubs/xdg-open folder goes first on PATH, so the xdg-open found is the one
            // there; the test expects the folder it was given in the file named by XDG_OPEN_LOG.
            Environment.SetEnvironmentVariable("PATH", Path.Combine(repo, "stubs", "xdg-open") + ":" + Environment.GetEnvironmentVariable("PATH"));
            Environment.SetEnvironmentVariable("XDG_OPEN_LOG", log);
            Click(form, "btnOpenKHDestDir");
            // Waits up to 2.5 s, 50 rounds of 50 ms, for the log to appear.
            for (int i = 0; i < 50 && !File.Exists(log); i++) Thread.Sleep(50);
            // The open button hands over the parent of the folder in the box: for Server that is
            // tmp/srv.
            Assert.Equal(Path.GetDirectoryName(Server), File.ReadAllText(log).Trim());
            form.Close();
        }

        [Fact]
        public void TimerMode_EscapeKeepsTheWindow_TheTrayMenuShowsAndExits()
        {
            Save(timer: true);
            var form = Open();
            // In timer mode Escape minimizes (to the tray) instead of closing.
            typeof(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(form, new object[] { new KeyEventArgs(Keys.Escape) });
            Pump();
            Assert.False(form.IsDisposed);
            var menu = (ContextMenuStrip)form.GetType().GetField("ContextMenuStrip1", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(form);
            // ShowInTaskbar is cleared first so the show item can be seen setting it back.
            form.ShowInTaskbar = false;
            menu.Items.Cast<ToolStripItem>().First(i => i.Name == "画面を表示ToolStripMenuItem").PerformClick();
            Assert.True(form.ShowInTaskbar);
            // The exit item is expected to dispose the form, not just hide it.
            menu.Items.Cast<ToolStripItem>().First(i => i.Name == "終了ToolStripMenuItem").PerformClick();
            Assert.True(form.IsDisposed);
        }
    }
}
