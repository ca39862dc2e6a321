/*
 * Drives the lormeLia.Form1 comment tool in-process on the test's own message loop, and runs
 * dalvoVia.exe as separate mono processes for the single-copy check and the self-update. Each test
 * deletes the three SQLite databases and dalvoVia.xml beside the assembly before and after, builds
 * the tables it needs with Sql, and reads a schema back with Columns. Open shows the form and Pump
 * runs the message loop for about 200 ms so load handlers finish. Ctl finds a control by name
 * anywhere in the form, and Items turns a ListBox's entries into strings. The tests cover schema
 * migration, date-bound listing, used-comment records, drug lookup and self-update.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using Mono.Data.Sqlite;
using Xunit;

namespace dalvoVia.Tests
{
    // The comment tool keeps its databases (SQLite files standing in for the .mdb) beside its exe, here
    // the test's bin folder; DBMAN's tables are read from c:\drs\win3 under the working folder. One
    // class, run in turn.
    public class CommentToolTests : IDisposable
    {
        /// <summary>
        /// The folder of the lormeLia assembly; the tool is expected to keep its databases here, so
        /// they are deleted around every test.
        /// </summary>
        static readonly string Bin = Path.GetDirectoryName(typeof(lormeLia.Form1).Assembly.Location);
        static readonly string Master = Path.Combine(Bin, "belsadex_pelsaliaComment.mdb");
        static readonly string Client = Path.Combine(Bin, "dalvoVia.mdb");
        static readonly string Generator = Path.Combine(Bin, "belsadex_pelsaliaComment_Generator.mdb");
        readonly string tmp = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));

        public CommentToolTests()
        {
            Directory.CreateDirectory(tmp);
            // File.Delete does nothing for a missing file, so this clears any leftovers and each
            // test starts with none of the four files.
            foreach (var f in new[] { Master, Client, Generator, Path.Combine(Bin, "dalvoVia.xml") }) File.Delete(f);
        }

        public void Dispose()
        {
            // Disposes forms a failing assert left open, so the next test's Application.OpenForms
            // starts empty.
            foreach (Form f in Application.OpenForms.Cast<Form>().ToList()) f.Dispose();
            foreach (var f in new[] { Master, Client, Generator, Path.Combine(Bin, "dalvoVia.xml") }) File.Delete(f);
            Directory.Delete(tmp, true);
        }

        static void Sql(string db, params string[] statements)
        {
            // Opening a SQLite connection to a missing file creates it, which is how these helpers
            // make the databases.
            using (var c = new SqliteConnection("Data Source=" + db))
            {
                c.Open();
                foreach (var s in statements) using (var cmd = new SqliteCommand(s, c)) cmd.ExecuteNonQuery();
            }
        }

        static List<string> Columns(string db, string table)
        {
            var cols = new List<string>();
            using (var c = new SqliteConnection("Data Source=" + db))
            {
                c.Open();
                using (var r = new SqliteCommand("pragma table_info(" + table + ")", c).ExecuteReader()) while (r.Read()) cols.Add(r["name"].ToString());
            }
            return cols;
        }

        static void MasterWithComments()
        {
            // Two comments for the same act, one open-ended (終了日 0) from 20240401 and one that
            // ended 20240331, plus a D007 comment. The open-ended one still shows on 2024-05-01.
            Sql(Master, "create table コメント (ID integer primary key, 診療区分 text, 診療区分分類名 text, 診療行為 text, コメント text, 開始日 integer, 終了日 integer)",
                "insert into コメント (診療区分, 診療区分分類名, 診療行為, コメント, 開始日, 終了日) values ('B001', '医学管理', '特定疾患療養管理料', '対象疾患：高血圧症', 20240401, 0)",
                "insert into コメント (診療区分, 診療区分分類名, 診療行為, コメント, 開始日, 終了日) values ('B001', '医学管理', '特定疾患療養管理料', '旧コメント', 20220401, 20240331)",
                "insert into コメント (診療区分, 診療区分分類名, 診療行為, コメント, 開始日, 終了日) values ('D007', '検査', '血液化学検査', '実施理由：経過観察', 20240401, 0)");
            // The client's used-comment table already has the category and start and end columns
            // that the form records.
            Sql(Client, "create table 使用したコメント (コメント text, 使用日 datetime, 診療区分 text, 開始日 integer, 終了日 integer)");
        }

        static Form Open()
        {
            var form = new lormeLia.Form1();
            form.Show();
            Pump();
            return form;
        }

        /// <summary>
        /// Twenty rounds of DoEvents with 10 ms sleeps, about 200 ms, give Load handlers and queued
        /// messages time to run on this thread.
        /// </summary>
        static void Pump() { for (int i = 0; i < 20; i++) { Application.DoEvents(); Thread.Sleep(10); } }
        /// <summary>
        /// Find with true searches child containers too; Single fails if the name is missing or
        /// repeated.
        /// </summary>
        static T Ctl<T>(Form f, string name) where T : Control => (T)f.Controls.Find(name, true).Single();
        static string[] Items(ListBox l) => l.Items.Cast<object>().Select(o => o.ToString()).ToArray();

        [Fact]
        public void Start_MigratesTheThreeDatabases_ThenOpensTheWindow_WhichASecondCopyLeavesOpen()
        {
            // Old layouts: the client table lacks 診療区分, the master lacks ID and 終了日, and the
            // generator lacks 開始日. The asserts after Main check that each column was added.
            Sql(Client, "create table 使用したコメント (コメント text, 使用日 datetime, 開始日 integer, 終了日 integer)");
            Sql(Master, "create table コメント (診療区分 text, 診療区分分類名 text, 診療行為 text, コメント text, 開始日 integer)", "insert into コメント values ('B001', '医学管理', '特定疾患療養管理料', 'x', 20240401)");
            Sql(Generator, "create table 使用したコメント (コメント text, 使用日 datetime)");
            // Main runs until its window closes, so this WinForms timer, firing on the same
            // message loop, does the test's work and closes the forms to let Main return.
            var close = new System.Windows.Forms.Timer { Interval = 200 };
            bool opened = false;
            bool? secondExited = null;
            close.Tick += (s, e) =>
            {
                // A second copy, started while the window is open, exits at once.
                if (secondExited == null) using (var p = Process.Start(new ProcessStartInfo("mono", "\"" + Path.Combine(Bin, "dalvoVia.exe") + "\"") { UseShellExecute = false })) if (!(secondExited = p.WaitForExit(30000)).Value) p.Kill();
                // opened records whether a Form1 was up when the timer fired.
                foreach (Form f in Application.OpenForms.Cast<Form>().ToList()) { opened |= f is lormeLia.Form1; f.Close(); }
            };
            close.Start();
            // Program.Main is static and not public, so it is called through reflection with no
            // arguments.
            typeof(lormeLia.Form1).Assembly.GetType("lormeLia.Program").GetMethod("Main", BindingFlags.NonPublic | BindingFlags.Static).Invoke(null, null);
            close.Stop();
            Assert.True(secondExited);
            Assert.True(opened);
            Assert.Contains("診療区分", Columns(Client, "使用したコメント"));
            Assert.Contains("ID", Columns(Master, "コメント"));
            Assert.Contains("終了日", Columns(Master, "コメント"));
            Assert.Contains("開始日", Columns(Generator, "使用したコメント"));
        }

        [Fact]
        public void CommentMaster_IsShownByCategoryAndActForTheDate_AndAChosenCommentIsRecordedAndListed()
        {
            MasterWithComments();
            var form = Open();
            // Setting the date and pumping lets the category list rebuild for 2024-05-01.
            Ctl<DateTimePicker>(form, "dtpYmd").Value = new DateTime(2024, 5, 1);
            Pump();
            var kbn = Ctl<ComboBox>(form, "cmbShinryoKbn");
            // Categories show as the first letter of 診療区分 and its group name: B001 gives "B: 医学管理"
            // and D007 gives "D: 検査".
            Assert.Equal(new[] { "(すべて)", "B: 医学管理", "D: 検査" }, kbn.Items.Cast<object>().Select(o => o.ToString()));
            kbn.SelectedIndex = 1;
            Assert.Equal(new[] { "特定疾患療養管理料" }, Items(Ctl<ListBox>(form, "lstShinryoKoui")));
            Ctl<ListBox>(form, "lstShinryoKoui").SelectedIndex = 0;
            // The comment that ended before the date is left out.
            Assert.Equal(new[] { "対象疾患：高血圧症" }, Items(Ctl<ListBox>(form, "lstComment")));

            Ctl<ListBox>(form, "lstComment").SelectedIndex = 0;
            Ctl<Button>(form, "btnUse").PerformClick();
            Assert.Equal(new[] { "対象疾患：高血圧症" }, Items(Ctl<ListBox>(form, "lstUsed")));
            // Used again: one row, its master fields refreshed.
            Ctl<Button>(form, "btnUse").PerformClick();
            using (var c = new SqliteConnection("Data Source=" + Client))
            {
                c.Open();
                // A count of 1 after two clicks shows the second use updated the row instead of
                // adding one; the category and start date come from the master.
                Assert.Equal("1|B001|20240401", new SqliteCommand("select count(*) || '|' || max(診療区分) || '|' || max(開始日) from 使用したコメント", c).ExecuteScalar());
            }
            // Another category shows none of it.
            kbn.SelectedIndex = 2;
            Assert.Empty(Items(Ctl<ListBox>(form, "lstUsed")));
            // Before the comment's start date the category list is empty but for "all".
            Ctl<DateTimePicker>(form, "dtpYmd").Value = new DateTime(2024, 3, 1);
            Pump();
            Assert.Equal(new[] { "(すべて)", "B: 医学管理" }, kbn.Items.Cast<object>().Select(o => o.ToString()));
            form.Close();
        }

        [Fact]
        public void DrugLookup_FindsTheFirstDrugWhoseNameHoldsTheWord_InDbman()
        {
            MasterWithComments();
            // The sample DRS tree's masters: c:\drs\win3 under the working folder.
            string repo = Bin;
            while (!File.Exists(Path.Combine(repo, "Enterprise.sln"))) repo = Path.GetDirectoryName(repo);
            foreach (var d in new[] { "win3", "dbf" })
            {
                // c: is a plain folder under tmp, so the copies of win3 and dbf land at
                // tmp/c:/drs.
                Directory.CreateDirectory(Path.Combine(tmp, "c:", "drs", d));
                foreach (var f in Directory.GetFiles(Path.Combine(repo, "stubs", "drs", d))) File.Copy(f, Path.Combine(tmp, "c:", "drs", d, Path.GetFileName(f)));
            }
            string start = Environment.CurrentDirectory;
            // kusuri.dbf is given without a folder, so win3 is made the current folder first;
            // finally restores the starting folder.
            Environment.CurrentDirectory = Path.Combine(tmp, "c:", "drs", "win3");
            var t = new PantbLib.PantbEngine();
            t.OpenDB("kusuri.dbf", "");
            // Adds a drug with KU_ID 0x97, which is 151, the ID the label shows for the match
            // below.
            t.Add(); t.SetFields("KU_ID 0x97,KU_NCODE 5,KU_NAME \"サージカルテープ\""); t.StoreToDB(0);
            t.CloseDB();
            Environment.CurrentDirectory = tmp;
            try
            {
                var form = Open();
                // The search word is half-width katakana while the stored name is full-width, so
                // the lookup is expected to match across widths.
                Ctl<TextBox>(form, "txtKusuri").Text = "ﾃｰﾌﾟ";
                Ctl<Button>(form, "btnKusuri").PerformClick();
                Assert.Equal("ID 151  NCODE 5", Ctl<Label>(form, "lblKusuri").Text);
                // Drugs of KU_ID 0x96 are left out.
                Ctl<TextBox>(form, "txtKusuri").Text = "ﾛｷｿﾆﾝ";
                Ctl<Button>(form, "btnKusuri").PerformClick();
                // 該当なし is shown when no drug qualifies.
                Assert.Equal("該当なし", Ctl<Label>(form, "lblKusuri").Text);
                form.Close();
            }
            finally { Environment.CurrentDirectory = start; }
        }

        [Fact]
        public void SelfUpdate_TakesTheNewerExeAndFiles_RestartsWithUp_WhichRemovesTheOldExe()
        {
            string app = Path.Combine(tmp, "app"), source = Path.Combine(tmp, "src");
            Directory.CreateDirectory(app); Directory.CreateDirectory(source);
            // Copies the exe and every dll to both folders, so app and source start the same.
            foreach (var f in Directory.GetFiles(Bin).Where(f => f.EndsWith(".dll") || f.EndsWith("dalvoVia.exe")))
            {
                File.Copy(f, Path.Combine(app, Path.GetFileName(f)));
                File.Copy(f, Path.Combine(source, Path.GetFileName(f)));
            }
            // Only the exe and readme.txt are newer at the source.
            foreach (var f in Directory.GetFiles(source)) File.SetLastWriteTime(f, DateTime.Now.AddDays(-2));
            File.SetLastWriteTime(Path.Combine(app, "dalvoVia.exe"), DateTime.Now.AddDays(-3));
            File.SetLastWriteTime(Path.Combine(source, "dalvoVia.exe"), DateTime.Now.AddDays(-1));
            File.WriteAllText(Path.Combine(source, "readme.txt"), "new");
            // A subfolder with a file, which the update must copy as well.
            Directory.CreateDirectory(Path.Combine(source, "sub"));
            File.WriteAllText(Path.Combine(source, "sub", "notes.txt"), "sub");
            // The settings file beside the app points it at the source folder for updates.
            File.WriteAllText(Path.Combine(app, "dalvoVia.xml"), "<Settings><UpdateSourceDir>" + source + "</UpdateSourceDir></Settings>");
            // Each database gets the columns the migration test checks for.
            foreach (var d in new[] { app, source }) Sql(Path.Combine(d, "dalvoVia.mdb"), "create table 使用したコメント (コメント text, 診療区分 text)");
            Sql(Path.Combine(app, "belsadex_pelsaliaComment.mdb"), "create table コメント (ID integer, 終了日 integer)");
            Sql(Path.Combine(app, "belsadex_pelsaliaComment_Generator.mdb"), "create table 使用したコメント (開始日 integer)");
            try
            {
                // The first run is expected to exit after updating. The restarted copy may keep
                // running, and pkill ends it in finally.
                using (var p = Process.Start(new ProcessStartInfo("mono", "\"" + Path.Combine(app, "dalvoVia.exe") + "\"") { UseShellExecute = false })) Assert.True(p.WaitForExit(60000));
                // The same last-write time as the source exe shows the copy kept the source's
                // date.
                Assert.Equal(File.GetLastWriteTime(Path.Combine(source, "dalvoVia.exe")), File.GetLastWriteTime(Path.Combine(app, "dalvoVia.exe")));
                Assert.Equal("new", File.ReadAllText(Path.Combine(app, "readme.txt")));
                Assert.Equal("sub", File.ReadAllText(Path.Combine(app, "sub", "notes.txt")));
                // Waits up to 10 s, 100 rounds of 100 ms, for the restarted copy to remove
                // dalvoVia.old.
                for (int i = 0; i < 100 && File.Exists(Path.Combine(app, "dalvoVia.old")); i++) Thread.Sleep(100);
                Assert.False(File.Exists(Path.Combine(app, "dalvoVia.old")));
            }
            finally { Process.Start("pkill", "-f \"" + Path.Combine(app, "dalvoVia.exe") + "\"").WaitForExit(); }
        }
    }
}
