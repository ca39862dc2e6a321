// Stand-in for the chart program's COM objects, a host that can't be had here: SEHlp.SEHlp (the
// current visit of a record) and CSEMNK.CSEMnkDoc (a record opened read-only, whose menus can be
// selected). The chart's records are plain files in the folder named by SE_RECORDS (default: the
// current folder): <record>.txt holds its current visit's CCVISIT on its first line, the packed date
// the chart keeps (months since 1985/01 × 256 + day × 8). A selected menu is appended to
// SelectMenu.log there.
using System;
using System.IO;

namespace SEHlp
{
    public class SEHlp
    {
        string record;

        internal static string Folder => Environment.GetEnvironmentVariable("SE_RECORDS") ?? Directory.GetCurrentDirectory();

        public object InitSEHlp(string path, ref string monica)
        {
            record = monica;
            return File.Exists(Path.Combine(Folder, record + ".txt"));
        }

        public Raiins GetRaiinCollection() => new Raiins(record);

        public class Raiins
        {
            readonly string record;
            internal Raiins(string record) { this.record = record; }
            public Raiin GetCurrentRaiin() => new Raiin(record);
        }

        public class Raiin
        {
            readonly string record;
            internal Raiin(string record) { this.record = record; }
            public Comeh GetComeh() => new Comeh(record);
        }

        /// <summary>The visit record: GetInfo reads it, CCvisit is its packed visit date.</summary>
        public class Comeh
        {
            readonly string record;
            internal Comeh(string record) { this.record = record; }

            public bool GetInfo()
            {
                CCvisit = long.Parse(File.ReadAllLines(Path.Combine(Folder, record + ".txt"))[0].Trim());
                return true;
            }

            public long CCvisit { get; private set; }
        }
    }
}

namespace CSEMNK
{
    public class CSEMnkDoc
    {
        /// <summary>The record opened read-only, or null when the chart has no such record.</summary>
        public ReadOnlyCSE GetReadOnlyCSE(ref string monica)
        {
            return File.Exists(Path.Combine(SEHlp.SEHlp.Folder, monica + ".txt")) ? new ReadOnlyCSE(monica) : null;
        }

        public class ReadOnlyCSE
        {
            readonly string record;
            internal ReadOnlyCSE(string record) { this.record = record; }

            public void SelectMenu(ref int menu, ref int id)
            {
                File.AppendAllText(Path.Combine(SEHlp.SEHlp.Folder, "SelectMenu.log"), record + " " + menu + " " + id + Environment.NewLine);
            }
        }
    }
}
