using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using PantbLib;
using Xunit;

namespace SCSchemaUpdate.Tests
{
    /// <summary>
    /// A DRS win3 folder of the test's own: the sample tables of stubs/drs/win3, drs.ini, file.tbl
    /// and home.dat. It is the current folder while it lives, as win3 is for the program.
    /// </summary>
    sealed class Drs : IDisposable
    {
        static readonly string Here = Path.GetDirectoryName(typeof(Drs).Assembly.Location);
        public static readonly string Today = DateTime.Now.ToString("yyyyMMdd");
        public const int Midnum = 1001, Mvisit = 120696;   // 2024/4/15, the first visit
        public readonly string Win3 = Path.Combine(Path.GetTempPath(), "scsu-" + Guid.NewGuid().ToString("N"));
        readonly string before = Environment.CurrentDirectory;

        public Drs(string drsIni = "[dbman]\r\nUseODBC=0\r\n", string tables = @".\")
        {
            Directory.CreateDirectory(Win3);
            foreach (string f in Directory.GetFiles(Path.Combine(Here, "drs")))
                File.Copy(f, P(Path.GetFileName(f)));
            File.WriteAllText(P("drs.ini"), drsIni);
            File.WriteAllText(P("file.tbl"), "#define " + tables + "*.dbf\r\n#define " + tables + "*.ndx\r\n#define .\\*.dat\r\n");
            File.WriteAllText(P("home.dat"), "DRS_DBHNDL=1\r\n");
            Environment.CurrentDirectory = Win3;
        }

        public string P(string name) { return Path.Combine(Win3, name); }

        public string Log { get { return File.ReadAllText(P("SCSchemaUpdate.log")); } }

        public void Dispose()
        {
            Environment.CurrentDirectory = before;
            Directory.Delete(Win3, true);
        }

        /// <summary>Runs the program as 004 starts it: SCSchemaUpdate.exe /auto in win3.</summary>
        public void RunAuto(string odbcIni = null)
        {
            var start = new ProcessStartInfo("mono", "\"" + Path.Combine(Here, "SCSchemaUpdate.exe") + "\" /auto") { WorkingDirectory = Win3, UseShellExecute = false };
            if (odbcIni != null) start.EnvironmentVariables["ODBCINI"] = odbcIni;   // unixODBC's data sources
            var p = Process.Start(start);
            Assert.True(p.WaitForExit(120000));
        }

        public static string FieldInfo(string table)
        {
            var e = new PantbAtlCtrlClass();
            Assert.Equal(0, e.OpenDB(table, ""));
            string s = e.GetFieldInfo();
            e.CloseDB();
            return s;
        }

        /// <summary>The live records of a table in the order of the index named ("" for the table's order).</summary>
        public static List<Dictionary<string, string>> Records(string table, string index)
        {
            var e = new PantbAtlCtrlClass();
            Assert.Equal(0, e.OpenDB(table, index));
            var names = e.GetFieldInfo().Split(',').Select(f => f.Split(' ')[0]).ToList();
            var list = new List<Dictionary<string, string>>();
            for (int n = e.Select(1); n > 0; n = e.Select(2))
            {
                e.MoveTop();
                for (int i = 0; i < n; i++, e.MoveNext())
                    list.Add(names.ToDictionary(f => f, f => e.GetFieldValue(f)));
            }
            e.CloseDB();
            return list;
        }

        public static byte[] Bytes(string hex)
        {
            return Enumerable.Range(0, (hex.Length - 2) / 2).Select(i => Convert.ToByte(hex.Substring(2 + 2 * i, 2), 16)).ToArray();
        }

        /// <summary>
        /// The objects held in the MDCONT fields of a table, by "MIDNUM/MVISIT": each object starts
        /// in a field with OBJ_SEQ 0 and goes on through the fields after it (0xFD, OBJ_SEQ, data),
        /// with the zeros at its end left off. Also gives the OBJ_SEQ values in their order.
        /// </summary>
        public static Dictionary<string, List<string>> Objects(string table, string index, out List<int> objSeqs)
        {
            var objects = new Dictionary<string, List<string>>();
            objSeqs = new List<int>();
            var cur = new List<byte>();
            foreach (var r in Records(table, index))
            {
                string key = Number(r["MIDNUM"]) + "/" + Number(r["MVISIT"]);
                if (!objects.ContainsKey(key)) objects[key] = new List<string>();
                foreach (string f in r.Keys.Where(k => k.StartsWith("MDCONT")))
                {
                    byte[] slot = Bytes(r[f]);
                    if (slot[0] != 0xFD) break;
                    int seq = slot[1] | slot[2] << 8;
                    objSeqs.Add(seq);
                    if (seq == 0) objects[key].Add("");
                    var list = objects[key];
                    list[list.Count - 1] = (list[list.Count - 1] + System.Text.Encoding.ASCII.GetString(slot, 3, slot.Length - 3)).TrimEnd('\0');
                }
            }
            return objects;
        }

        public static int Number(string hexLittleEndian)
        {
            byte[] b = Bytes(hexLittleEndian);
            int n = 0;
            for (int i = b.Length - 1; i >= 0; i--) n = n << 8 | b[i];
            return n;
        }
    }

    /// <summary>The forms as a person uses them: shown, buttons clicked, every message box answered.</summary>
    static class Ui
    {
        static Timer answer;

        /// <summary>Answers each message box with the result given (Yes for a question, which also closes an OK box).</summary>
        public static void AnswerMessageBoxes(DialogResult result)
        {
            if (answer == null)
            {
                answer = new Timer { Interval = 50 };
                answer.Tick += (s, e) =>
                {
                    foreach (Form f in Application.OpenForms.Cast<Form>().ToList())
                        if (f.GetType().Name == "MessageBoxForm") f.DialogResult = (DialogResult)answer.Tag;
                };
                answer.Start();
            }
            answer.Tag = result;
        }

        public static void Pump()
        {
            for (int i = 0; i < 10; i++) { Application.DoEvents(); System.Threading.Thread.Sleep(10); }
        }

        public static T Ctl<T>(this Form f, string name) where T : Control
        {
            return (T)f.Controls.Find(name, true).Single();
        }

        public static void Press(this Form f, string button)
        {
            f.Ctl<Button>(button).PerformClick();
            Pump();
        }
    }
}
