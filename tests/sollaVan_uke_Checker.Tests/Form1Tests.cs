/*
 * Tests the UKE claim checker Form1: reading a claim file into a work database, showing its
 * comment lines as read and as edited, and rewriting comment codes by master rules. It also covers
 * saving a hand edit, undoing it by running the rules again, and clearing. AppFolder is a class
 * fixture shared by all tests of the class: one folder per process, with Const.AppPath and the
 * logger set before any form exists, deleted after the last test. Each test's constructor copies
 * the databases and the sample file over the previous test's files, then opens the form. A timer
 * answers every message box with OK and counts them. Helpers read the databases directly and
 * change the comment master.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text;
using System.Windows.Forms;
using C1.Win.C1FlexGrid;
using Mono.Data.Sqlite;
using Utility;
using Xunit;

namespace sollaVan_uke_Checker.Tests
{
    /// <summary>The program's folder for the test run: Utility.Data takes its database paths from
    /// Const.AppPath once, so every test works in this one folder, on fresh copies.</summary>
    public sealed class AppFolder : IDisposable
    {
        /// <summary>
        /// The process id is part of the name, so separate test processes do not share a folder.
        /// </summary>
        public readonly string Dir = Path.Combine(Path.GetTempPath(), "sollaVan_uke_Checker.Tests." + Process.GetCurrentProcess().Id);

        public AppFolder()
        {
            Directory.CreateDirectory(Dir);
            Type c = typeof(Form1).Assembly.GetType("Utility.Const");
            // Set through reflection before the first Form1 is created.
            c.GetField("AppPath").SetValue(null, Dir);
            // What Program sets.
            c.GetField("Logger").SetValue(null, new Log(Dir, "sollaVan_uke_Checker"));
        }

        /// <summary>
        /// Deletes the folder and everything in it once the last test of the class has run.
        /// </summary>
        public void Dispose() { Directory.Delete(Dir, true); }
    }

    // The window on copies of the shipped databases (the comment masters, the work database) and
    // of the sample UKE file.
    public class Form1Tests : IClassFixture<AppFolder>, IDisposable
    {
        readonly string dir;
        readonly Form1 form;
        readonly Timer answer = new Timer { Interval = 50 };
        int answered;

        public Form1Tests(AppFolder app)
        {
            // All tests of the class use this folder. Copying with overwrite set to true replaces
            // the files the previous test changed.
            dir = app.Dir;
            string bin = AppDomain.CurrentDomain.BaseDirectory;
            foreach (string f in new[] { "belsadex_pelsaliaComment.mdb", "sollaVan_uke_Checker.mdb", "RECEIPTC.UKE" })
                File.Copy(Path.Combine(bin, f), Path.Combine(dir, f), true);
            answer.Tick += (s, e) =>
            {
                foreach (Form f in Application.OpenForms.Cast<Form>().ToList())
                    if (f.GetType().Name == "MessageBoxForm") { answered++; f.DialogResult = DialogResult.OK; }
            };
            // The timer is started before the form exists, so message boxes raised while it loads
            // are answered too.
            answer.Start();
            form = new Form1();
            form.Show();
            Pump();
        }

        public void Dispose()
        {
            answer.Stop();
            // The folder is kept here; AppFolder deletes it after the last test.
            form.Close();
        }

        static void Pump() { for (int i = 0; i < 20; i++) { Application.DoEvents(); System.Threading.Thread.Sleep(10); } }
        T Ctl<T>(string name) where T : Control { return (T)form.Controls.Find(name, true).Single(); }
        void Click(string button) { Ctl<Button>(button).PerformClick(); Pump(); }
        C1FlexGrid Grid(string name) { return (C1FlexGrid)Ctl<DataGridView>(name); }

        /// <summary>
        /// By default reads the sample file. The path goes into the text box and the read button
        /// parses it.
        /// </summary>
        void Read(string uke = "RECEIPTC.UKE")
        {
            Ctl<TextBox>("txtUke").Text = Path.Combine(dir, uke);
            Click("btnRead");
        }

        void Choose(string grid, int row)
        {
            var g = Grid(grid);
            g.Row = row;
            // OnClick is protected, so reflection is used to raise Click for the chosen row. That
            // loads the line and its patient into the detail fields.
            typeof(Control).GetMethod("OnClick", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(g, new object[] { EventArgs.Empty });
            Pump();
        }

        DataTable Query(string mdb, string sql)
        {
            using (var cn = new SqliteConnection("Data Source=" + Path.Combine(dir, mdb)))
            using (var da = new SqliteDataAdapter(sql, cn))
            {
                var t = new DataTable();
                da.Fill(t);
                return t;
            }
        }

        /// <summary>
        /// Runs one statement on the copy of the comment master; tests use it to add or move
        /// revisions before a read.
        /// </summary>
        void Master(string sql)
        {
            using (var cn = new SqliteConnection("Data Source=" + Path.Combine(dir, "belsadex_pelsaliaComment.mdb")))
            {
                cn.Open();
                new SqliteCommand(sql, cn).ExecuteNonQuery();
            }
        }

        /// <summary>The rows of a query on the work database, each as its values joined by "|".</summary>
        string[] Lines(string sql) { return Query("sollaVan_uke_Checker.mdb", sql).Rows.Cast<DataRow>().Select(r => string.Join("|", r.ItemArray)).ToArray(); }

        /// <summary>行番号, 状態, コメントコード1, コメント文字データ1 of each edited line.</summary>
        string[] Edited()
        {
            return Lines("select 行番号, 状態, コメントコード1, コメント文字データ1 from uke_edit order by 行番号");
        }

        static string[] Column(C1FlexGrid g, string heading)
        {
            // Finds the column whose heading cell in row 0 equals the text; Single throws if none
            // or several match.
            int c = Enumerable.Range(0, g.Cols.Count).Single(i => Convert.ToString(g[0, i]) == heading);
            return Enumerable.Range(1, g.Rows.Count - 1).Select(r => Convert.ToString(g[r, c])).ToArray();
        }

        [Fact]
        public void Clear_EmptiesTheWorkDatabase_AndAReadStartsAfresh()
        {
            Read();
            // A second read leaves the same counts as one, so a read replaces the earlier data
            // instead of adding to it.
            Read();
            Assert.Equal(4, Query("sollaVan_uke_Checker.mdb", "select * from uke").Rows.Count);
            Assert.Equal(1, Query("sollaVan_uke_Checker.mdb", "select * from PatientInfo").Rows.Count);
            Click("btnClear");
            foreach (string t in new[] { "PatientInfo", "uke", "uke_edit" })
                Assert.Equal(0, Query("sollaVan_uke_Checker.mdb", "select * from " + t).Rows.Count);
            // Only the heading row is left in each grid.
            Assert.Equal(1, Grid("fg").Rows.Count);
            Assert.Equal(1, Grid("fgEdit").Rows.Count);
        }

        [Fact]
        public void Read_StoresThePatientAndTheCommentLines_WithProgressOnTheLabel()
        {
            var shown = new List<string>();
            // Records every text the label takes, in order, so the test can see the progress shown
            // while parsing runs.
            Ctl<Label>("lblMsg").TextChanged += (s, e) => shown.Add(((Label)s).Text);
            Read();
            // The count runs from 1 to the sample file's 10 lines, and the last text is empty, so
            // the label is cleared once the read is done.
            Assert.Equal("UKEを解析中...  1/10行", shown.First());
            Assert.Contains("UKEを解析中...  10/10行", shown);
            Assert.Equal("", shown.Last());
            Assert.Equal(new object[] { 1L, 1001L, "テスト　太郎", "男", "昭和55年01月01日", "ﾃｽﾄ ﾀﾛｳ" },
                Query("sollaVan_uke_Checker.mdb", "select * from PatientInfo").Rows[0].ItemArray);
            // As read: the lines with comments, and the 処置 line the master knows; the drug line
            // without a comment, the 検査 line the master doesn't know and the 画像 line whose
            // comment follows as a CO line are left out; the CO line takes that line's code.
            Assert.Equal(new[] { "4|*|SI|40|140000610|810000001|算定日：２０２４年４月５日", "5|*|SI|40|140000710||", "6|*|SI|40|140000810|810000001|処置実施", "9|*|CO|70|170000410|810000001|右膝関節Ｘ－Ｐ（単純撮影）" },
                Lines("select 行番号, 状態, 識別, 診療識別, コード, コメントコード1, コメント文字データ1 from uke order by 行番号"));
        }

        [Fact]
        public void Show_TheClaimAsReadAndAsEdited_WithThePatientOfTheChosenLine()
        {
            Read();
            // Only the four stored lines appear, each with its line number in the file.
            Assert.Equal(new[] { "4", "5", "6", "9" }, Column(Grid("fg"), "行番号"));
            Assert.Equal(new[] { "810000001", "", "810000001", "810000001" }, Column(Grid("fg"), "コメントコード1"));
            // The edited grid shows the codes the rules chose, not the 810000001 codes that were
            // read.
            Assert.Equal(new[] { "850100001", "851100001", "820100001", "830100105" }, Column(Grid("fgEdit"), "コメントコード1"));
            Choose("fg", 4);
            Assert.Equal("(1001) テスト　太郎 [男] 昭和55年01月01日生 ", Ctl<Label>("lblPatient").Text);
            Assert.Equal("830100105", Ctl<TextBox>("txtCommentCode").Text);
            Assert.Equal("右", Ctl<TextBox>("txtCommentString").Text);
        }

        [Fact]
        public void MasterLookups_NameThePatternCodeAndAct_FromTheRevisionInForceForTheClaimMonth()
        {
            // A revision after the claim month changes nothing.
            Master("insert into コメント (コメント, 分類, KU_DENCD, 診療コード, 開始日) values ('{351}部位:', '830', '830999999', '140000710', 20240601)");
            // This revision starts in 2024/06, after the claim month, so the read gives the same
            // result as without it.
            Read();
            Assert.Equal(new[] { "4|850|850100001|創傷処置（１００ｃｍ２未満）", "5|851|851100001|創傷処置（１００ｃｍ２以上５００ｃｍ２未満）", "6|820|820100001|熱傷処置（１００ｃｍ２未満）", "9|830|830100105|単純撮影（イ）の写真診断" },
                Lines("select 行番号, パターン, KU_DENCD, 名称 from uke_edit order by 行番号"));

            // A revision of the claim month replaces the older one: what it and later revisions
            // hold is known, the rest not (the 熱傷処置 line is left out; CO lines stay).
            Master("update コメント set 開始日 = 20240401 where 診療コード = '140000610'");
            Read();
            Assert.Equal(new[] { "4|850|850100001", "5|830|830999999", "9|830|830100105" },
                Lines("select 行番号, パターン, KU_DENCD from uke_edit order by 行番号"));
        }

        [Fact]
        public void Comments_AreRewrittenByRule_SavedByHand_AndRewrittenAgain()
        {
            Read();
            Assert.Equal(new[] {
                "4|(850)電算コードに置換＋年月日|850100001|５０６０４０５",
                "5|(851)電算コードに置換＋一部の数字情報等を記録する|851100001|※ここに【実施回数】を入力してください",
                "6|(820)電算コードに置換＋文字列は記録しない|820100001|",
                "9|(830)電算コードに置換＋一部の文字列情報を記録する|830100105|右" }, Edited());

            Choose("fgEdit", 2);
            Assert.Equal("※ここに【実施回数】を入力してください", Ctl<TextBox>("txtCommentString").Text);
            Ctl<TextBox>("txtCommentString").Text = "３";
            // Save writes the text box to uke_edit and to the grid row.
            Click("btnSave");
            Assert.Equal("5|(851)電算コードに置換＋一部の数字情報等を記録する|851100001|３", Edited()[1]);
            Assert.Equal("３", Column(Grid("fgEdit"), "コメント文字データ1")[1]);

            // Running the rules again overwrites the hand edit with the prompt. No message box
            // appears at any step.
            Click("btnChange");
            Assert.Equal("5|(851)電算コードに置換＋一部の数字情報等を記録する|851100001|※ここに【実施回数】を入力してください", Edited()[1]);
            Assert.Equal(0, answered);
        }

        [Fact]
        public void Rules_ADateWithoutItsLabelAndAnUnknownBodyPart_TakeThePromptAndTheOtherEntry()
        {
            // Written in code page 932 with CRLF line ends. The RE line's birthday field is the
            // era digit 4 followed by 010203.
            File.WriteAllText(Path.Combine(dir, "B.UKE"), string.Join("\r\n", new[] {
                "IR,1,13,1,1234567,,テスト医院,202404,00,",
                "RE,2,1112,202404,テスト　花子,2,4010203,70,,,,,,1002" + new string(',', 22) + "ﾃｽﾄ ﾊﾅｺ,",
                "SI,40,1,140000610,,52,1,810000001,４月５日,,,,",
                "SI,60,1,160000310,,26,1,,,,,,",
                "SI,70,1,170000410,,85,1,,,,,,",
                "CO,,1,810000001,腰椎Ｘ－Ｐ（単純撮影）",
                "" }), Encoding.GetEncoding(932));
            Read("B.UKE");
            // No body part is recognised in the CO text, so 830100199 is chosen and the text is
            // kept without its brackets.
            Assert.Equal(new[] {
                "3|(850)電算コードに置換＋年月日|850100001|※ここに【算定日】を入力してください",
                "6|(830)電算コードに置換＋一部の文字列情報を記録する|830100199|腰椎Ｘ－Ｐ単純撮影" }, Edited());
            // An era birthday (era digit and YYMMDD) is spelled out.
            Assert.Equal("平成1年2月3日", Query("sollaVan_uke_Checker.mdb", "select 生年月日 from PatientInfo").Rows[0][0]);
        }
    }
}
