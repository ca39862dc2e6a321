/*
 * Drives the master-maintenance window Form1 end to end. The constructor copies the two databases
 * and the sample workbook into a new temporary folder and points the static fields of
 * Utility.Const at it through reflection. It then opens the form and activates it. A Windows Forms
 * timer answers every message box with Yes and counts the answers, so tests can assert how many
 * questions or notices appeared. Tests find controls by name, click buttons and pump the message
 * loop after each step. Results are checked both on screen and by reading the database files
 * directly. xUnit builds a new instance for each test, so each test gets its own folder and form,
 * and Dispose removes both.
 */
using System;
using System.Data;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using C1.Win.C1FlexGrid;
using Mono.Data.Sqlite;
using Utility;
using Xunit;

namespace sollaVan_MasterMente.Tests
{
    // The window on copies of the shipped databases (sollaVan.mdb, dalvoVia.mdb) and the sample
    // workbook in a temporary folder, which stands for the program's folder (Const.AppPath).
    public class Form1Tests : IDisposable
    {
        /// <summary>
        /// Each instance gets a new name, so tests never share database copies.
        /// </summary>
        readonly string dir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
        readonly Form1 form;
        /// <summary>
        /// A Windows Forms timer: its Tick runs on the UI thread, including inside the modal loop
        /// of an open message box, so that box can be answered.
        /// </summary>
        readonly Timer answer = new Timer { Interval = 50 };
        /// <summary>
        /// The number of message boxes the timer has closed; tests compare it with the questions
        /// and notices they expect.
        /// </summary>
        int answered;

        public Form1Tests()
        {
            Directory.CreateDirectory(dir);
            string bin = AppDomain.CurrentDomain.BaseDirectory;
            // File.Copy is called without overwrite; the folder was just created, so no target
            // file exists yet.
            foreach (string f in new[] { "sollaVan.mdb", "dalvoVia.mdb", "コメントマスタ.xlsx" }) File.Copy(Path.Combine(bin, f), Path.Combine(dir, f));
            // What Const works out from the program's folder, and the logger Program sets.
            Type c = typeof(Form1).Assembly.GetType("Utility.Const");
            // Each Const field is looked up by name in the form's assembly and set as a static
            // field. All of them are set before the form is created.
            Action<string, object> set = (n, v) => c.GetField(n).SetValue(null, v);
            set("AppPath", dir);
            set("mdbMaster", dir + @"\sollaVan.mdb");
            set("connMaster", @"provider=microsoft.jet.oledb.4.0;data source=""" + dir + @"\sollaVan.mdb"";");
            set("mdbClient", dir + @"\dalvoVia.mdb");
            set("connClient", @"provider=microsoft.jet.oledb.4.0;data source=""" + dir + @"\dalvoVia.mdb"";");
            set("Logger", new Log(dir, "sollaVan_MasterMente"));

            // Every question is answered Yes, and counted.
            answer.Tick += (s, e) =>
            {
                // The list is copied with ToList because setting DialogResult closes a modal box,
                // which changes OpenForms during the loop. Boxes are recognised by their type name
                // alone.
                foreach (Form f in Application.OpenForms.Cast<Form>().ToList())
                    if (f.GetType().Name == "MessageBoxForm")
                    {
                        answered++;
                        f.DialogResult = DialogResult.Yes;
                    }
            };
            // The timer is started before the form exists, so questions raised while it loads are
            // answered too.
            answer.Start();
            form = new Form1();
            form.Show();
            Pump();
            // As the window manager does when the window comes up (a second call does nothing).
            typeof(Form).GetMethod("OnActivated", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(form, new object[] { EventArgs.Empty });
            // Lets the activation's work finish before any test looks at the controls.
            Pump();
        }

        public void Dispose()
        {
            // The timer is stopped first so no tick runs against the closing form. The folder is
            // deleted last, together with its contents, including any dated backup an import
            // wrote.
            answer.Stop();
            form.Close();
            Directory.Delete(dir, true);
        }

        /// <summary>
        /// Twenty rounds of DoEvents 10 ms apart, about 200 ms in all, so posted messages, timer
        /// ticks and grid refreshes finish before the next assertion.
        /// </summary>
        static void Pump() { for (int i = 0; i < 20; i++) { Application.DoEvents(); System.Threading.Thread.Sleep(10); } }
        /// <summary>
        /// Searches nested controls as well; Single throws when the name matches none or several.
        /// </summary>
        T Ctl<T>(string name) where T : Control { return (T)form.Controls.Find(name, true).Single(); }
        /// <summary>
        /// PerformClick raises Click at once; the pump then lets message boxes and any follow-on
        /// events finish.
        /// </summary>
        void Click(string button) { Ctl<Button>(button).PerformClick(); Pump(); }
        void Tab(string page) { Ctl<TabControl>("tabControl1").SelectedTab = Ctl<TabPage>(page); Pump(); }

        /// <summary>
        /// Reads a database file in the test folder directly. Fill opens the closed connection and
        /// closes it again, and the using blocks dispose both objects.
        /// </summary>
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

        static string[] Column(C1FlexGrid g, int col)
        {
            // Starts at row 1 to skip the heading row, so the result has Rows.Count - 1 entries;
            // Convert.ToString turns null cells into empty strings.
            return Enumerable.Range(1, g.Rows.Count - 1).Select(r => Convert.ToString(g[r, col])).ToArray();
        }

        [Fact]
        public void ImportExcel_BacksUpTheMasterAndReplacesTheCommentsWithTheMappedColumns()
        {
            Tab("tabCommentImport");
            Ctl<TextBox>("txtCommentImportExcel").Text = Path.Combine(dir, "コメントマスタ.xlsx");
            // Ticking this takes the workbook's first row as headings, which become the choices in
            // the field-mapping combo boxes.
            Ctl<CheckBox>("chkCommentImportExcelOpttion1stFlds").Checked = true;
            Pump();
            // Each field is mapped to the heading of its name.
            Assert.Equal("診療区分", Ctl<ComboBox>("cboCommentImportExcelFdShinryokbn").Text);
            Assert.Equal("開始日", Ctl<ComboBox>("cboCommentImportExcelFdStartYmd").Text);
            Click("btnCommentImportExcelExecute");

            // The import first copies sollaVan.mdb to a file named with today's date, for example
            // sollaVan20240601.mdb; the test builds the same name.
            string backup = "sollaVan" + DateTime.Now.ToString("yyyyMMdd") + ".mdb";
            // The backup keeps the three old rows, including ID 3, whose text the import replaces.
            Assert.Equal(3, Query(backup, "select * from コメント").Rows.Count);
            Assert.Equal("{351}検査実施：", Query(backup, "select コメント from コメント where ID = 3").Rows[0][0]);

            var t = Query("sollaVan.mdb", "select コメント, 分類, KU_DENCD, 診療区分, 診療コード, 診療行為, 診療区分分類名, 開始日, 終了日, レコード識別 from コメント order by ID");
            Assert.Equal(3, t.Rows.Count);
            // Numbers come back as long. An empty end date is stored as 0, and 開始日 as the yyyyMMdd
            // number 20240601.
            Assert.Equal(new object[] { "{351}撮影部位：", "830", "830100001", "E", "170000410", "単純撮影（イ）の写真診断", "E:画像診断", 20240601L, 0L, 3L }, t.Rows[0].ItemArray);
            // Positions 5 and 6, 診療行為 and 診療区分分類名, are left out of the third row's comparison.
            Assert.Equal(new object[] { "{351}実施回数：", "851", "851100001", "J", "140000710", 20240601L, 20260331L, 4L },
                t.Rows[2].ItemArray.Where((v, i) => i != 5 && i != 6).ToArray());
            // The comment list shows the new table.
            Assert.Equal(new[] { "{351}撮影部位：", "{351}算定日：", "{351}実施回数：" }, Column((C1FlexGrid)Ctl<DataGridView>("fgComment"), 1));
            // The question and the news of the end.
            Assert.Equal(2, answered);
        }

        [Fact]
        public void ImportExcel_WithoutHeadingRow_RefusesUntilEveryFieldIsMapped()
        {
            Tab("tabCommentImport");
            Ctl<TextBox>("txtCommentImportExcel").Text = Path.Combine(dir, "コメントマスタ.xlsx");
            Pump();
            // The choices are the generated column names, which match no field.
            Assert.Equal("列1", Ctl<ComboBox>("cboCommentImportExcelFdComment").Items[0]);
            Click("btnCommentImportExcelExecute");
            // Only the request to map the fields, no question.
            Assert.Equal(1, answered);
            // Still three rows and no dated backup, so the import stops before the backup step as
            // well as before the replace.
            Assert.Equal(3, Query("sollaVan.mdb", "select * from コメント").Rows.Count);
            Assert.False(File.Exists(Path.Combine(dir, "sollaVan" + DateTime.Now.ToString("yyyyMMdd") + ".mdb")));
        }

        [Fact]
        public void UsedComments_AreListedAndTheSelectedOnesDeleted()
        {
            // In this list, column 0 holds the comment text; in fgComment, column 0 is the ID.
            var g = (C1FlexGrid)Ctl<DataGridView>("fgUseComment");
            Assert.Equal(new[] { "{351}撮影部位：", "{351}算定日：", "{351}検査実施：" }, Column(g, 0));
            ((DataGridView)g).ClearSelection();
            ((DataGridView)g).Rows[0].Selected = true;
            ((DataGridView)g).Rows[2].Selected = true;
            // Only the first and third comments are selected, so only the middle one is left, both
            // in dalvoVia.mdb and in the list.
            Click("btnDeleteUseComment");
            Assert.Equal(new object[] { "{351}算定日：" }, Query("dalvoVia.mdb", "select コメント from 使用したコメント").Rows.Cast<DataRow>().Select(r => r[0]).ToArray());
            Assert.Equal(new[] { "{351}算定日：" }, Column(g, 0));
        }

        [Fact]
        public void CommentTable_IsListedAndSearchedByTheChosenKey()
        {
            Tab("tabComment");
            var g = (C1FlexGrid)Ctl<DataGridView>("fgComment");
            // The IDs 1 to 3 in order, one row per comment.
            Assert.Equal(new[] { "1", "2", "3" }, Column(g, 0));
            // The class-name choices: one entry for each class present, D, E and J.
            Assert.Equal(new[] { "D:検査", "E:画像診断", "J:処置" }, Ctl<ComboBox>("cbo診療区分分類名").Items.Cast<string>().ToArray());
            Ctl<ComboBox>("cboSearchKey").SelectedItem = "診療区分分類名";
            Ctl<TextBox>("txtSearchWord").Text = "処置";
            // 処置 finds "J:処置" even though the two are not equal, so the search does not require a
            // whole-value match.
            Click("btnSearch");
            Assert.Equal(new[] { "{351}算定日：" }, Column(g, 1));
            // A key without a word lists everything.
            Ctl<TextBox>("txtSearchWord").Text = " ";
            Click("btnSearch");
            Assert.Equal(3, g.Rows.Count - 1);
        }

        [Fact]
        public void OneComment_IsShownSavedAddedAndDeleted()
        {
            Tab("tabComment");
            var g = (C1FlexGrid)Ctl<DataGridView>("fgComment");
            // Row 3 is the third data row, ID 3, because row 0 is the heading row.
            g.Row = 3;
            // OnDoubleClick is protected, so reflection is used to raise DoubleClick as a user's
            // double-click would; this loads the row into the edit fields.
            typeof(Control).GetMethod("OnDoubleClick", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(g, new object[] { EventArgs.Empty });
            Pump();
            Assert.Equal("3", Ctl<Label>("lblID").Text);
            Assert.Equal("{351}検査実施：", Ctl<TextBox>("txtコメント").Text);
            // The stored end date 20240331 is shown as a date with its checkbox ticked.
            Assert.Equal(new DateTime(2024, 3, 31), Ctl<DateTimePicker>("dtp終了日").Value.Date);
            Assert.True(Ctl<DateTimePicker>("dtp終了日").Checked);

            // Save: an update of that row.
            Ctl<TextBox>("txtコメント").Text = "{351}検査実施日：";
            // Unticking the end date makes the save below store 0 for it.
            Ctl<DateTimePicker>("dtp終了日").Checked = false;
            Click("btnUpdate");
            Assert.Equal(new object[] { "{351}検査実施日：", 0L }, Query("sollaVan.mdb", "select コメント, 終了日 from コメント where ID = 3").Rows[0].ItemArray);

            // Add: a new row.
            Click("btnAdd");
            Ctl<TextBox>("txtコメント").Text = "{351}手術日：";
            Ctl<TextBox>("txt診療コード").Text = "150000110";
            Ctl<DateTimePicker>("dtp開始日").Value = new DateTime(2024, 6, 1);
            // A record type typed as text is saved as that number.
            Ctl<ComboBox>("cboレコード識別").Text = "3";
            Click("btnUpdate");
            // The new row gets ID 4, the next after 3, and its start date is stored as 20240601.
            Assert.Equal(new object[] { 4L, "150000110", 20240601L, 3L }, Query("sollaVan.mdb", "select ID, 診療コード, 開始日, レコード識別 from コメント where コメント = '{351}手術日：'").Rows[0].ItemArray);
            // The list is reloaded after the save and now shows four data rows.
            Assert.Equal(4, g.Rows.Count - 1);

            // Delete: the new row, shown first.
            g.Row = 4;
            typeof(Control).GetMethod("OnDoubleClick", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(g, new object[] { EventArgs.Empty });
            Pump();
            Assert.Equal("4", Ctl<Label>("lblID").Text);
            Click("btnDelete");
            Assert.Equal(3, Query("sollaVan.mdb", "select * from コメント").Rows.Count);
            // After the delete, the ID label is cleared along with the row.
            Assert.Equal("", Ctl<Label>("lblID").Text);
        }

        [Fact]
        public void ARecordTypePickedFromTheList_IsSavedAsItsNumber()
        {
            Tab("tabComment");
            Click("btnAdd");
            Ctl<TextBox>("txtコメント").Text = "{351}手術日：";
            // Picking the list item 新規 stores the number 3, the same as typing 3.
            Ctl<ComboBox>("cboレコード識別").SelectedItem = "新規";
            Click("btnUpdate");
            Assert.Equal(3L, Query("sollaVan.mdb", "select レコード識別 from コメント where コメント = '{351}手術日：'").Rows[0][0]);

            // The same name picked again on the next record shown (ID 3, loaded with 0).
            var g = (C1FlexGrid)Ctl<DataGridView>("fgComment");
            g.Row = 3;
            typeof(Control).GetMethod("OnDoubleClick", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(g, new object[] { EventArgs.Empty });
            Pump();
            // Loading ID 3 shows its stored 0 as the combo box text.
            Assert.Equal("0", Ctl<ComboBox>("cboレコード識別").Text);
            // The same item as in the first save is picked again, after loading had set the text
            // to 0; the save must still store 3.
            Ctl<ComboBox>("cboレコード識別").SelectedItem = "新規";
            Click("btnUpdate");
            Assert.Equal(3L, Query("sollaVan.mdb", "select レコード識別 from コメント where ID = 3").Rows[0][0]);
        }
    }
}
