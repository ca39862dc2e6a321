using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using RecednChecker;
using RecednChecker.Checkable;

namespace AutoFCTest
{
    /// <summary>
    /// The receipt program's part, run in the DRS AppDomain. CheckUKE sends the results of a caller
    /// in this namespace to UkeCheckResult.txt; message boxes and dialogs the library opens are
    /// answered by Answer.
    /// </summary>
    public class Host : MarshalByRefObject
    {
        public int Check(string file) { return new CheckUKE().Check(file); }

        public int Check(string file, string yymm) { return new CheckUKE().Check(file, yymm); }

        public string[] MasterInfo(int nyymm, string[][] lookups)
        {
            CheckUKE c = new CheckUKE();
            c.Init(nyymm);
            return lookups.Select(l => c.GetRecednMasterInfo(l[0], l[1], int.Parse(l[2]))).ToArray();
        }

        public string[] GovernmentMasterInfo(int cvisit, string[][] lookups)
        {
            CheckUKE c = new CheckUKE();
            c.InitByComeh(cvisit);
            return lookups.Select(l => c.GetRecednMasterInfo(l[0], l[1], int.Parse(l[2]))).ToArray();
        }

        public string[] ViewerFile(string uke, string[] masters)
        {
            MakeViewerFile v = new MakeViewerFile();
            v.setUkeFileName(uke);
            v.SetMaster(masters[0], masters[1], masters[2], masters[3], masters[4], masters[5], masters[6], masters[7], masters[8]);
            short made = 0;
            List<string> shown = Answer(f => f.Close(), () => made = v.Make());
            return new[] { made.ToString(), v.getUkeFileName() }.Concat(shown).ToArray();
        }

        /// <summary>Opens the master settings, puts value in the cell (row, column) and presses OK.</summary>
        public string[] SetMasterWindow(int row, string column, string value)
        {
            List<string> cells = new List<string>();
            Answer(f =>
            {
                DataGridView grid = f.Controls.OfType<DataGridView>().Single();
                foreach (DataGridViewRow r in grid.Rows)
                    foreach (DataGridViewCell c in r.Cells)
                        cells.Add(grid.Columns[c.ColumnIndex].Name + "=" + c.Value);
                grid.Rows[row].Cells[column].Value = value;
                f.Controls.OfType<Button>().Single(b => b.Text == "OK").PerformClick();
            }, () => new SetMaster2().DispWindow2());
            return cells.ToArray();
        }

        public string[] ProfileString(string file, string section, string key, string def, bool asInt)
        {
            StringBuilder sb = new StringBuilder(256);
            CheckUKE.DRSGetProfileString(file, section, key, def, sb, (uint)sb.Capacity);
            string typed = null;
            List<string> shown = Answer(f => f.Close(), () => typed = new CheckUKE().DRSGetProfileString(file, section, key, def, asInt ? typeof(int) : typeof(string)));
            return new[] { sb.ToString(), typed }.Concat(shown).ToArray();
        }

        /// <summary>
        /// Runs run and answers each modal window it opens with act, as its user would; the list
        /// gets the title of each.
        /// </summary>
        static List<string> Answer(Action<Form> act, Action run)
        {
            List<string> shown = new List<string>();
            using (Timer t = new Timer { Interval = 200 })
            {
                t.Tick += delegate
                {
                    foreach (Form f in Application.OpenForms.Cast<Form>().Where(f => f.Modal).ToList())
                    {
                        shown.Add(f.Text);
                        act(f);
                    }
                };
                t.Start();
                run();
            }
            return shown;
        }
    }
}

namespace RecednChecker.Tests
{
    /// <summary>The receipt program's part as it runs at a clinic: the results go to the window.</summary>
    public class WindowHost : MarshalByRefObject
    {
        public string[] Check(string file)
        {
            new CheckUKE().Check(file);
            FormErrorWriter f = Application.OpenForms.OfType<FormErrorWriter>().Single();
            DataGridView grid = f.Controls.OfType<DataGridView>().Single();
            List<string> shown = new List<string> { f.Text };
            foreach (DataGridViewRow r in grid.Rows)
                shown.Add(string.Join(",", r.Cells.Cast<DataGridViewCell>().Select(c => c.Value)));
            f.Close();
            return shown.ToArray();
        }
    }
}
