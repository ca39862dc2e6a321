/*
 * Drives the RegEdit dialog through its own controls against a registry root that is rebuilt
 * before each test, then checks both the registry and the grids the dialog shows. The constructor
 * seeds the root with folder settings and two history values, plus one subkey holding its own copy
 * of those settings and one history value. It then opens the dialog on that subkey and starts a
 * timer that answers every message box with Yes. Tests act through Click and Key, each followed by
 * Pump so queued messages run before the asserts. Dispose closes the dialog and removes the
 * temporary folder.
 */
using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Microsoft.Win32;
using BRAINSファイル更新;
using Xunit;

namespace BRAINSファイル更新.Tests
{
    // The dialog works on HKLM Software\jaltebex\BRAINSファイル更新 (a registry of the test run's own,
    // see test.sh). One class: the tests share that key. Subkey names hold no ASCII letters, as
    // Mono's registry folds their case.
    public class RegEditTests : IDisposable
    {
        const string Root = @"Software\jaltebex\BRAINSファイル更新";
        /// <summary>
        /// A fresh folder for each test instance. Every folder setting points into it, so installer
        /// logs and the dialog's log land where a test can find them and Dispose can delete them.
        /// </summary>
        readonly string drs = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
        readonly RegEdit form;

        public RegEditTests()
        {
            // Removing the whole tree first gives each test the same starting values, whatever an
            // earlier test added or deleted. Passing false stops this from throwing when the key
            // does not exist yet.
            Registry.LocalMachine.DeleteSubKeyTree(Root, false);
            Directory.CreateDirectory(drs);
            var k = Registry.LocalMachine.CreateSubKey(Root);
            k.SetValue("DrsDir", drs);
            k.SetValue("LogDir", Path.Combine(drs, "log"));
            k.SetValue("FileDir", drs);
            k.SetValue("LastCompleteOption", "/full");
            k.SetValue("2024.1", "true");
            k.SetValue("2024.2", "true");
            var home = k.CreateSubKey("医院一");
            // The subkey copies the root's three folder values, so only its history value 2023.9
            // differs. The first test relies on the folder values being left out of the history
            // grid.
            foreach (var n in new[] { "DrsDir", "LogDir", "FileDir" }) home.SetValue(n, k.GetValue(n));
            home.SetValue("2023.9", "true");
            // subkey is set before Show, so the dialog loads this subkey. The second test shows
            // that a name with no key falls back to the root.
            form = new RegEdit { subkey = "医院一" };
            // Every question the dialog asks is answered Yes.
            var answer = new Timer { Interval = 50 };
            // The form is matched by its type name as a string. The timer ticks on the UI thread,
            // so it only answers while Pump or a modal message loop is processing messages.
            answer.Tick += (s, e) =>
            {
                // OpenForms is copied with ToList first, because setting DialogResult can close a
                // form and change the collection while it is being walked.
                foreach (Form f in Application.OpenForms.Cast<Form>().ToList())
                    if (f.GetType().Name == "MessageBoxForm") f.DialogResult = DialogResult.Yes;
            };
            answer.Start();
            Open(form);
        }

        static void Open(Form f)
        {
            f.Show();
            Pump();
        }

        public void Dispose()
        {
            if (!form.IsDisposed) form.Close();
            Directory.Delete(drs, true);
        }

        /// <summary>
        /// Twenty rounds of DoEvents with a 10 ms sleep give about 200 ms for layout, timer ticks
        /// and message boxes to be handled before an assert runs.
        /// </summary>
        static void Pump() { for (int i = 0; i < 20; i++) { Application.DoEvents(); System.Threading.Thread.Sleep(10); } }
        T Ctl<T>(string name) where T : Control => (T)form.Controls.Find(name, true).Single();
        /// <summary>
        /// Values are sorted so the grid's row order does not matter. A row whose first cell is
        /// null would throw here.
        /// </summary>
        static string[] Column0(DataGridView g) => g.Rows.Cast<DataGridViewRow>().Select(r => r.Cells[0].Value.ToString()).OrderBy(x => x).ToArray();
        void Click(string button) { Ctl<Button>(button).PerformClick(); Pump(); }
        /// <summary>
        /// OnKeyDown is protected, so it is invoked through reflection on the form itself. This
        /// reaches the form's key handling no matter which control holds focus.
        /// </summary>
        void Key(Keys key) { typeof(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(form, new object[] { new KeyEventArgs(key) }); Pump(); }

        [Fact]
        public void ShowsTheSubkeysHistoryWithoutTheFolderSettings_AndTheSubkeyList()
        {
            Assert.Equal(new[] { "2023.9" }, Column0(Ctl<DataGridView>("dgvHistory")));
            Assert.Equal(new[] { "医院一" }, Column0(Ctl<DataGridView>("dgvSubkey")));
            Assert.EndsWith("[医院一]", form.Text);
        }

        [Fact]
        public void AMissingSubkeyShowsTheRootHistory()
        {
            form.Close();
            var f = new RegEdit { subkey = "医院九" };
            Open(f);
            Assert.Equal(new[] { "2024.1", "2024.2" }, Column0((DataGridView)f.Controls.Find("dgvHistory", true)[0]));
            f.Close();
        }

        [Fact]
        public void DeleteHistory_RemovesTheValueAndItsInstallerLog()
        {
            string log = Path.Combine(drs, "installer2023.9.log");
            File.WriteAllText(log, "x");
            Click("btnDelete");
            Assert.Null(Registry.LocalMachine.OpenSubKey(Root + @"\医院一").GetValue("2023.9"));
            Assert.False(File.Exists(log));
            // After the delete, the log folder must hold exactly one file. It is read in code page
            // 932 (Shift-JIS).
            Assert.Contains("[レジストリキー削除]", File.ReadAllText(Directory.GetFiles(Path.Combine(drs, "log")).Single(), System.Text.Encoding.GetEncoding(932)));
        }

        [Fact]
        public void AddHistory_WritesTrueUnderTheSubkey()
        {
            Ctl<RadioButton>("optAdd").Checked = true;
            // The surrounding spaces are expected to be trimmed, since the value name asserted
            // below has none.
            Ctl<TextBox>("txtAdd").Text = " 2025.1 ";
            Click("btnAdd");
            Assert.Equal("true", Registry.LocalMachine.OpenSubKey(Root + @"\医院一").GetValue("2025.1"));
            // The grid is reloaded after the add and now lists the seeded 2023.9 next to 2025.1.
            Assert.Equal(new[] { "2023.9", "2025.1" }, Column0(Ctl<DataGridView>("dgvHistory")));
        }

        [Fact]
        public void DeleteSubkey_RemovesTheWholeTree()
        {
            Ctl<RadioButton>("optDeleteSubkey").Checked = true;
            Click("btnDeleteSubkey");
            Assert.Null(Registry.LocalMachine.OpenSubKey(Root + @"\医院一"));
            // The deleted subkey was the only one, so the subkey grid ends up with no rows.
            Assert.Empty(Ctl<DataGridView>("dgvSubkey").Rows);
        }

        [Fact]
        public void AddSubkey_IsSeededWithTheRootsFolderSettings()
        {
            Ctl<RadioButton>("optAddSubkey").Checked = true;
            Ctl<TextBox>("txtAddSubkey").Text = "医院二";
            Click("btnAddSubkey");
            var k = Registry.LocalMachine.OpenSubKey(Root + @"\医院二");
            // The new subkey takes the root's three folders and LastCompleteOption but none of its
            // history values, which the 2024.1 check below confirms.
            Assert.Equal(new object[] { drs, Path.Combine(drs, "log"), drs, "/full" },
                new[] { "DrsDir", "LogDir", "FileDir", "LastCompleteOption" }.Select(n => k.GetValue(n)).ToArray());
            Assert.Null(k.GetValue("2024.1"));
            Assert.Equal(new[] { "医院一", "医院二" }, Column0(Ctl<DataGridView>("dgvSubkey")));
            Assert.False(Ctl<RadioButton>("optAddSubkey").Checked);
        }

        [Fact]
        public void ModeRadiosEnableOnlyTheirPanel_EnterGoesToAdd_EscapeCloses()
        {
            Ctl<RadioButton>("optAdd").Checked = true;
            Assert.Equal(new[] { false, true, false, false },
                new[] { "pnlDelete", "pnlAdd", "pnlDeleteSubkey", "pnlAddSubkey" }.Select(p => Ctl<Panel>(p).Enabled).ToArray());
            Ctl<TextBox>("txtAdd").Focus(); Pump();
            Key(Keys.Return);
            // Return moves focus to btnAdd without pressing it. Escape then closes and disposes
            // the form, and Dispose's IsDisposed check allows for that.
            Assert.Same(Ctl<Button>("btnAdd"), form.ActiveControl);
            Key(Keys.Escape);
            Assert.True(form.IsDisposed);
        }
    }
}
