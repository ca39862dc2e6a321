using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text;
using System.Threading;
using System.Windows.Forms;
using Microsoft.Win32;
using Mono.Data.Sqlite;

namespace Brains8sc移行ツール.Tests
{
    /// <summary>
    /// A scratch machine in a temp folder: the sample DRS installation (stubs/drs) in drs/, with the
    /// engine programs of its win3 folder (the M16 utility and DBMAN32 stand-ins, 020's
    /// SCSchemaUpdate), the updater's registry key naming it, and optionally its Oracle schema
    /// (drs.ini UseODBC=1, the tables copied from the sample DBF files by the M16 utility).
    /// </summary>
    sealed class Site : IDisposable
    {
        public static readonly Encoding Sjis = Encoding.GetEncoding(932);
        public static readonly string Repo = FindRepo();
        public readonly string Root = Path.Combine(Path.GetTempPath(), "b8" + Guid.NewGuid().ToString("N"));
        readonly string cwd = Environment.CurrentDirectory;
        public string Drs => Path.Combine(Root, "drs");
        public string Win3 => Path.Combine(Drs, "win3");
        public string Dbf => Path.Combine(Drs, "dbf");
        public string Ora => Path.Combine(Root, "ora", "BRAINS.db");
        public string LogDir => Drs + @"\Brains8sc移行ツール\Log";
        public string BackupDir => Drs + @"\Brains8sc移行ツール\Backup";
        public string XdgOpenLog => Path.Combine(Root, "xdg-open.log");

        static string FindRepo()
        {
            string d = AppDomain.CurrentDomain.BaseDirectory;
            while (!File.Exists(Path.Combine(d, "Enterprise.sln"))) d = Path.GetDirectoryName(d.TrimEnd('/'));
            return d;
        }

        public Site(bool oracle = false)
        {
            Copy(Path.Combine(Repo, "stubs", "drs"), Drs);
            foreach (string bin in new[] { "stubs/M16UTI32/bin/Debug/net48", "020_SCSchemaUpdate/src/bin/Debug/net48" })
                foreach (string f in Directory.GetFiles(Path.Combine(Repo, bin)))
                    File.Copy(f, Path.Combine(Win3, Path.GetFileName(f)), true);
            Registry.LocalMachine.DeleteSubKeyTree(@"Software\jaltebex\BRAINSファイル更新", false);
            var k = Registry.LocalMachine.CreateSubKey(@"Software\jaltebex\BRAINSファイル更新");
            k.SetValue("DrsDir", Drs);
            k.SetValue("LogDir", Drs + @"\BRAINSファイル更新\Log");
            k.SetValue("FileDir", Drs + @"\BRAINSファイル更新");
            Environment.SetEnvironmentVariable("XDG_OPEN_LOG", XdgOpenLog);
            string xdg = Path.Combine(Repo, "stubs", "xdg-open");
            string path = Environment.GetEnvironmentVariable("PATH");
            if (!path.Contains(xdg)) Environment.SetEnvironmentVariable("PATH", xdg + ":" + path);
            Environment.SetEnvironmentVariable("DATAACCESS_ORACLE_DIR", Path.GetDirectoryName(Ora));
            // The DRS programs find the libraries of the win3 folder, as a DRS installation's PATH does.
            Environment.SetEnvironmentVariable("MONO_PATH", Win3);
            Environment.SetEnvironmentVariable("LD_LIBRARY_PATH", Win3);
            if (oracle)
            {
                Directory.CreateDirectory(Path.GetDirectoryName(Ora));
                File.WriteAllBytes(Ora, new byte[0]);
                string ini = File.ReadAllText(Path.Combine(Win3, "drs.ini"), Sjis).Replace("UseODBC=0", "UseODBC=1\r\nOdbcDrv=BRAINS\r\nOdbcUID=brains\r\nOdbcPass=brains");
                File.WriteAllText(Path.Combine(Win3, "drs.ini"), ini, Sjis);
                M16("dbcpy ..\\dbf\\mdeal.dbf mdeal.dbf", "dbcpy .\\comeh.dbf comeh.dbf", "dbcpy .\\person.dbf person.dbf");
                // The deal table now lives in Oracle, which file.tbl names as the ODBC folder.
                foreach (string f in Directory.GetFiles(Dbf).Where(f => Path.GetFileName(f).ToLowerInvariant().StartsWith("mdeal"))) File.Delete(f);
                string tbl = File.ReadAllText(Path.Combine(Win3, "file.tbl"), Sjis).Replace("#define .\\*.dbf", "#define \\odbc\\*.dbf").Replace("#define .\\*.ndx", "#define \\odbc\\*.ndx");
                File.WriteAllText(Path.Combine(Win3, "file.tbl"), tbl, Sjis);
            }
        }

        /// <summary>This user's desktop (a folder of the site, named after the user as the
        /// programs that look for every user's desktop expect).</summary>
        public string Desktop()
        {
            string desktop = Path.Combine(Root, "home", Environment.UserName.ToLowerInvariant(), "desktop");
            Directory.CreateDirectory(desktop);
            Environment.SetEnvironmentVariable("XDG_DESKTOP_DIR", desktop);
            return desktop;
        }

        static void Copy(string from, string to)
        {
            Directory.CreateDirectory(to);
            foreach (string f in Directory.GetFiles(from)) File.Copy(f, Path.Combine(to, Path.GetFileName(f)));
            foreach (string d in Directory.GetDirectories(from)) Copy(d, Path.Combine(to, Path.GetFileName(d)));
        }

        /// <summary>Runs M16 utility commands in the win3 folder, as the DRS tools do.</summary>
        public void M16(params string[] commands)
        {
            string file = Path.Combine(Win3, "$test.txt");
            File.WriteAllText(file, string.Join("\r\n", commands) + "\r\n", Sjis);
            var si = new ProcessStartInfo("mono", "M16UTI32.exe /e \"" + file + "\"") { UseShellExecute = false, WorkingDirectory = Win3 };
            using (var p = Process.Start(si)) p.WaitForExit();
            File.Delete(file);
        }

        public string Text(string path) => File.ReadAllText(path, Sjis);

        /// <summary>The lines of a log file of the log folder whose name starts so.</summary>
        public string Log(string prefix) => Text(Directory.GetFiles(LogDir.Replace('\\', '/')).Single(f => Path.GetFileName(f).StartsWith(prefix)));

        /// <summary>Every log of the log folder, for the output of a failed test.</summary>
        public string Logs() => Directory.Exists(LogDir) ? string.Join("\n", Directory.GetFiles(LogDir).Select(f => f + "\n" + Text(f))) : "";

        public List<string> Sql(string query)
        {
            var rows = new List<string>();
            using (var c = new SqliteConnection("Data Source=" + Ora))
            {
                c.Open();
                using (var r = new SqliteCommand(query, c).ExecuteReader())
                    while (r.Read()) rows.Add(string.Join("|", Enumerable.Range(0, r.FieldCount).Select(i => Convert.ToString(r[i]))));
            }
            return rows;
        }

        public void Dispose()
        {
            Environment.CurrentDirectory = cwd;
            try { Directory.Delete(Root, true); } catch (IOException) { }
        }
    }

    /// <summary>
    /// The wizard as Program starts it, on the test's desktop: its message boxes are answered Yes
    /// (or OK) and their texts kept in Said.
    /// </summary>
    sealed class Wizard : IDisposable
    {
        public readonly MainForm Form;
        public readonly List<string> Said = new List<string>();
        readonly System.Windows.Forms.Timer answering = new System.Windows.Forms.Timer { Interval = 50 };

        /// <summary>The folder a folder dialog is answered with (OK), when set.</summary>
        public string FolderChoice;

        public Wizard()
        {
            const BindingFlags any = BindingFlags.NonPublic | BindingFlags.Instance;
            answering.Tick += (s, e) =>
            {
                foreach (Form f in Application.OpenForms.Cast<Form>().ToList())
                {
                    if (f.GetType().Name == "MessageBoxForm")
                    {
                        Said.Add((string)f.GetType().GetField("msgbox_text", any).GetValue(f));
                        f.DialogResult = DialogResult.Yes;
                    }
                    else if (f.GetType().Name == "DialogForm" && FolderChoice != null)
                    {
                        var dialog = (FolderBrowserDialog)f.GetType().GetField("owner", any).GetValue(f);
                        Said.Add(dialog.Description);
                        typeof(FolderBrowserDialog).GetField("selectedPath", any).SetValue(dialog, FolderChoice);
                        f.DialogResult = DialogResult.OK;
                    }
                }
            };
            answering.Start();
            Form = new MainForm();
            Form.Show();
            Pump();
            // As the window manager does on the first showing (a second activation changes nothing).
            typeof(Form).GetMethod("OnActivated", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(Form, new object[] { EventArgs.Empty });
            Pump();
        }

        public static void Pump(int ms = 300)
        {
            for (int i = 0; i < ms / 10; i++) { Application.DoEvents(); Thread.Sleep(10); }
        }

        public T Ctl<T>(string name) where T : Control => (T)Form.Controls.Find(name, true).Single();

        public string Page => Ctl<TabControl>("TabControl1").SelectedTab.Name;

        public void Check(string name, bool value = true)
        {
            var c = Ctl<Control>(name);
            if (c is RadioButton) ((RadioButton)c).Checked = value; else ((CheckBox)c).Checked = value;
            Pump(50);
        }

        /// <summary>Clicks a button of the page shown, as a user would.</summary>
        public void Click(string button)
        {
            var b = Ctl<Button>(button);
            Assert(b.Visible, button + " is not on the page shown");
            b.PerformClick();
            Pump();
        }

        static void Assert(bool ok, string message)
        {
            if (!ok) throw new InvalidOperationException(message);
        }

        public void Dispose()
        {
            answering.Stop();
            foreach (Form f in Application.OpenForms.Cast<Form>().ToList()) f.Dispose();
        }
    }
}
