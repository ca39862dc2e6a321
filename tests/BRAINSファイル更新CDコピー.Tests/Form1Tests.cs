/*
 * Runs the CD copy tool end to end in two ways. One test launches it as a separate process with
 * the exec argument, giving it its own registry path and system drive. The other three show Form1
 * inside the test process against the shared registry root, with the sample updater folder copied
 * beside the test binaries, where the form takes its source folder from. Timers answer the home
 * dialog and message boxes while the form works. Results are read from the copied files, the logs
 * and the shortcut, and Dispose removes the temporary folder and the copied updater folder.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using Microsoft.Win32;
using BRAINSファイル更新CDコピー;
using Xunit;

namespace BRAINSファイル更新CDコピー.Tests
{
    public class Form1Tests : IDisposable
    {
        const string Root = @"Software\jaltebex\BRAINSファイル更新";
        readonly string tmp = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
        static readonly string Bin = AppDomain.CurrentDomain.BaseDirectory;
        static readonly string Repo = FindRepo();

        /// <summary>
        /// Walks up from the output folder until a folder holds Enterprise.sln. If no folder does,
        /// GetDirectoryName eventually returns null and Path.Combine throws.
        /// </summary>
        static string FindRepo()
        {
            string dir = Bin;
            while (!File.Exists(Path.Combine(dir, "Enterprise.sln"))) dir = Path.GetDirectoryName(dir);
            return dir;
        }

        static void CopyTree(string from, string to)
        {
            // Target paths come from a string Replace of the source prefix, so that prefix must
            // not appear again deeper inside a path. Folders are created before files so each
            // File.Copy has its parent folder, and overwrite true allows copying over an existing
            // tree.
            foreach (var d in Directory.GetDirectories(from, "*", SearchOption.AllDirectories)) Directory.CreateDirectory(d.Replace(from, to));
            // Creates the target itself, which matters when the source has no subfolders.
            Directory.CreateDirectory(to);
            foreach (var f in Directory.GetFiles(from, "*", SearchOption.AllDirectories)) File.Copy(f, f.Replace(from, to), true);
        }

        static string SampleCd => Path.Combine(Repo, "stubs", "brainscd", "BRAINSファイル更新");

        public Form1Tests() { Directory.CreateDirectory(tmp); }

        public void Dispose()
        {
            Directory.Delete(tmp, true);
            // The in-process tests copy the sample folder next to the binaries. Deleting it here
            // keeps the next test from starting with a leftover copy.
            if (Directory.Exists(Path.Combine(Bin, "BRAINSファイル更新"))) Directory.Delete(Path.Combine(Bin, "BRAINSファイル更新"), true);
        }

        [Fact]
        public void FirstRunWithoutSettings_SetsUpTheDrsFolder_ThenExecCopiesToTheServerAndStartsTheUpdater()
        {
            // The CD: the program with the updater folder beside it. The machine: C:\DRS (under the
            // working folder here), its File.tbl naming the server folder, and a Start menu.
            string cd = Path.Combine(tmp, "cd");
            Directory.CreateDirectory(cd);
            foreach (var f in Directory.GetFiles(Bin).Where(f => f.EndsWith(".dll") || f.EndsWith("CDコピー.exe"))) File.Copy(f, Path.Combine(cd, Path.GetFileName(f)));
            CopyTree(SampleCd, Path.Combine(cd, "BRAINSファイル更新"));
            // Combining with "C:" makes a folder literally named C: under the temporary folder.
            // SystemDrive points at that folder below.
            string drs = Path.Combine(tmp, "C:", "DRS");
            Directory.CreateDirectory(Path.Combine(drs, "win3"));
            string server = Path.Combine(tmp, "srv", "drs");
            Directory.CreateDirectory(server);
            // The server is written as a backslash path: the leading slash of the temporary path
            // is trimmed and the other slashes are turned round. For example, /tmp/x/srv/drs
            // becomes \\tmp\x\srv\drs\win3\kusuri. The file is written in code page 932.
            File.WriteAllText(Path.Combine(drs, "win3", "File.tbl"), "KUSURI    \\\\" + server.TrimStart('/').Replace('/', '\\') + "\\win3\\kusuri\r\n", System.Text.Encoding.GetEncoding(932));
            string menu = Path.Combine(tmp, "C:", "Documents and Settings", "All Users", "スタート メニュー", "プログラム");
            Directory.CreateDirectory(menu);

            // A child process lets MONO_REGISTRY_PATH and SystemDrive apply only to this run. The
            // tool is started from the CD copy so the updater folder sits beside it.
            var si = new ProcessStartInfo("mono", "\"" + Path.Combine(cd, "BRAINSファイル更新CDコピー.exe") + "\" exec") { UseShellExecute = false, WorkingDirectory = tmp };
            si.EnvironmentVariables["MONO_REGISTRY_PATH"] = Path.Combine(tmp, "reg");
            si.EnvironmentVariables["SystemDrive"] = Path.Combine(tmp, "C:");
            // Fails the test if the process has not exited within 60 seconds.
            using (var p = Process.Start(si)) Assert.True(p.WaitForExit(60000));

            Assert.True(File.Exists(Path.Combine(drs, "BRAINSファイル更新", "BrainsUpdate202604.xml")));
            var lnk = (IWshRuntimeLibrary.IWshShortcut)new IWshRuntimeLibrary.WshShellClass().CreateShortcut(Path.Combine(menu, "BRAINS201604", "BRAINSファイル更新.lnk"));
            // The target is compared as a backslash path built on the SystemDrive value, with the
            // folder and program names in lower case.
            Assert.Equal(Path.Combine(tmp, "C:") + @"\DRS\brainsファイル更新\brainsファイル更新.exe", lnk.TargetPath);
            Assert.True(File.Exists(Path.Combine(server, "BRAINSファイル更新", "BRAINSファイル更新ダウンローダ", "BRAINSファイル更新ダウンローダ.exe")));
            Assert.Equal("BRAINSファイル更新.exe", File.ReadAllText(Path.Combine(drs, "BRAINSファイル更新", "started.log")).Trim());
            // Single requires exactly one log file in the month folder under the server's Log
            // folder.
            string log = Directory.GetFiles(Path.Combine(server, "BRAINSファイル更新", "Log", "202604")).Single();
            Assert.Contains("[copy]", File.ReadAllText(log, System.Text.Encoding.GetEncoding(932)));
        }

        [Fact]
        public void WithSeveralHomes_TheChosenHomesFolderGetsTheCopyAndItsLog()
        {
            Registry.LocalMachine.DeleteSubKeyTree(Root, false);
            string drs = Path.Combine(tmp, "drs");
            var root = Registry.LocalMachine.CreateSubKey(Root);
            root.SetValue("DrsDir", drs); root.SetValue("LogDir", Path.Combine(drs, "log")); root.SetValue("FileDir", Path.Combine(tmp, "srv"));
            foreach (var home in new[] { "医院一", "医院二" })
            {
                var k = root.CreateSubKey(home);
                // Each home gets its own log folder, and its FileDir is the updater folder inside
                // the DRS folder, which the later asserts depend on.
                k.SetValue("DrsDir", drs); k.SetValue("LogDir", Path.Combine(drs, "log" + home)); k.SetValue("FileDir", Path.Combine(drs, "BRAINSファイル更新"));
            }
            Directory.CreateDirectory(Path.Combine(drs, "BRAINSファイル更新"));
            CopyTree(SampleCd, Path.Combine(Bin, "BRAINSファイル更新"));
            // subkey is static and outlives each test. The wait loop below treats an empty value
            // as no home chosen yet, so it has to be reset here.
            Form1.subkey = "";

            // The home dialog is answered with the second home, message boxes with OK.
            var answer = new System.Windows.Forms.Timer { Interval = 50 };
            answer.Tick += (s, e) =>
            {
                foreach (Form f in Application.OpenForms.Cast<Form>().ToList())
                {
                    if (f is selectHome)
                    {
                        var grid = (DataGridView)f.Controls.Find("dgvSubkey", true)[0];
                        var row = grid.Rows.Cast<DataGridViewRow>().FirstOrDefault(r => (string)r.Cells[0].Value == "医院二");
                        // The dialog's grid may still be empty on this tick. Skipping it lets a
                        // later tick select the row once it is filled.
                        if (row == null) continue;
                        row.Selected = true;
                        ((Button)f.Controls.Find("btnSelect", true)[0]).PerformClick();
                    }
                    else if (f.GetType().Name == "MessageBoxForm") f.DialogResult = DialogResult.OK;
                }
            };
            answer.Start();
            var form = new Form1();
            form.Show();
            // Pumps messages for at most 100 rounds of 20 ms (about 2 s) so the timer can answer
            // the home dialog, stopping as soon as a home name is stored in subkey.
            for (int i = 0; i < 100 && Form1.subkey == ""; i++) { Application.DoEvents(); Thread.Sleep(20); }
            Application.DoEvents();
            answer.Stop();

            Assert.StartsWith("[医院二]", form.Text);
            Assert.Equal(Path.Combine(drs, "BRAINSファイル更新"), form.Controls.Find("txtDestDir", true)[0].Text);

            // Started again around the click because PerformClick runs the copy and its message
            // boxes synchronously, and their modal loops let the timer tick.
            answer.Start();
            ((Button)form.Controls.Find("btnExecute", true)[0]).PerformClick();
            answer.Stop();

            // After a successful copy the form closes itself.
            Assert.True(form.IsDisposed);
            Assert.True(File.Exists(Path.Combine(drs, "BRAINSファイル更新", "BrainsUpdate202604.xml")));
            // The copy went into the DRS folder, so the downloader was started again after it.
            string started = Path.Combine(drs, "BRAINSファイル更新", "BRAINSファイル更新ダウンローダ", "started.log");
            // The downloader starts on its own, so the test polls for up to 50 rounds of 50 ms for
            // its started.log.
            for (int i = 0; i < 50 && !File.Exists(started); i++) Thread.Sleep(50);
            Assert.True(File.Exists(started));
            // No started.log one level up means the updater itself was not started after this
            // copy.
            Assert.False(File.Exists(Path.Combine(drs, "BRAINSファイル更新", "started.log")));
            // The single log file in the month folder of the chosen home's log folder carries that
            // home's name at the end.
            Assert.EndsWith("_医院二.log", Directory.GetFiles(Path.Combine(drs, "log医院二", "202604")).Single());
        }

        [Fact]
        public void Execute_WhenTheCopyFails_SaysNoSuccessAndKeepsTheWindow()
        {
            Registry.LocalMachine.DeleteSubKeyTree(Root, false);
            var root = Registry.LocalMachine.CreateSubKey(Root);
            root.SetValue("DrsDir", Path.Combine(tmp, "drs")); root.SetValue("LogDir", Path.Combine(tmp, "log")); root.SetValue("FileDir", tmp);
            CopyTree(SampleCd, Path.Combine(Bin, "BRAINSファイル更新"));
            // A file where the CD has the downloader's folder: the copy throws.
            File.WriteAllText(Path.Combine(tmp, "BRAINSファイル更新ダウンローダ"), "");
            Form1.subkey = "";
            var said = new System.Collections.Generic.List<string>();
            var answer = new System.Windows.Forms.Timer { Interval = 50 };
            answer.Tick += (s, e) =>
            {
                foreach (Form f in Application.OpenForms.Cast<Form>().Where(f => f.GetType().Name == "MessageBoxForm").ToList())
                {
                    // Each open box's text is read from the private field msgbox_text by
                    // reflection before the box is answered.
                    said.Add((string)f.GetType().GetField("msgbox_text", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).GetValue(f));
                    f.DialogResult = DialogResult.OK;
                }
            };
            var form = new Form1();
            form.Show();
            Application.DoEvents();
            answer.Start();
            ((Button)form.Controls.Find("btnExecute", true)[0]).PerformClick();
            answer.Stop();
            Assert.NotEmpty(said);
            // At least one box was shown, but not the success message.
            Assert.DoesNotContain("コピーしました。", said);
            // A failed copy leaves the form open, so the test closes it.
            Assert.False(form.IsDisposed);
            form.Close();
        }

        [Fact]
        public void OpenFolderButtons_HandTheFoldersToTheFileBrowser()
        {
            Registry.LocalMachine.DeleteSubKeyTree(Root, false);
            var root = Registry.LocalMachine.CreateSubKey(Root);
            root.SetValue("DrsDir", tmp); root.SetValue("LogDir", Path.Combine(tmp, "log")); root.SetValue("FileDir", tmp);
            CopyTree(SampleCd, Path.Combine(Bin, "BRAINSファイル更新"));
            Form1.subkey = "";
            string log = Path.Combine(tmp, "xdg-open.log");
            // Prepending this folder to PATH makes its xdg-open run before any other. The folders
            // it is handed are then read back from the file named by XDG_OPEN_LOG.
            Environment.SetEnvironmentVariable("PATH", Path.Combine(Repo, "stubs", "xdg-open") + ":" + Environment.GetEnvironmentVariable("PATH"));
            Environment.SetEnvironmentVariable("XDG_OPEN_LOG", log);
            var form = new Form1();
            form.Show();
            Application.DoEvents();
            ((Button)form.Controls.Find("btnOpenSourceDir", true)[0]).PerformClick();
            ((Button)form.Controls.Find("btnOpenDestDir", true)[0]).PerformClick();
            // Each button click may finish separately, so the test polls until the log holds two
            // lines.
            for (int i = 0; i < 50 && (!File.Exists(log) || File.ReadAllLines(log).Length < 2); i++) Thread.Sleep(50);
            // OrderBy on x == tmp puts false before true, so the source path comes first whichever
            // folder was opened first. The expected source is the assembly folder plus a backslash
            // and the updater folder name.
            Assert.Equal(new[] { Path.GetDirectoryName(typeof(Form1).Assembly.Location) + @"\BRAINSファイル更新", tmp }, File.ReadAllLines(log).OrderBy(x => x == tmp).ToArray());
            form.Close();
        }
    }
}
