// Stand-in for the DRS's table utility M16UTI32.exe, which runs a script of table commands:
// "M16UTI32.exe /e <script>". Written from the scripts 003 (the update installer) writes and hands it;
// one command a line, run in order on the dBase tables through the DBF engine stand-in (stubs/Pantb).
// The utility works in its own folder (win3): a table named without a folder is found through file.tbl
// there, an index beside its table, and other relative names are files of that folder.
//   setlog <file>                          each command and its result are written to <file>
//   sp_list <table> <scm> <out>            the fields to <scm> ("NAME T LEN", one a line), the records to
//                                          <out> ("NAME T LEN VALUE,...", one a line); with -s for <out>
//                                          only the fields
//   dbcpy <table> <dest>                   a copy of the table's file
//   dbupdate -A <table> <ndx> <src> <A+B>  adds the records of <src> whose key (fields A, B, ...) the table
//                                          does not hold yet; the index is kept up to date
//   yndxmak <table> <ndx> <field> ...      builds the index on the fields
//   exit                                   ends the script
// Exit code 0 when every command ran, 1 otherwise. Started by a path with backslashes (as Windows
// programs name it), Mono takes the folder wrongly: the utility finds its folder and the engine itself.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using PantbLib;

static class M16Uti32
{
    static readonly Encoding Sjis = Encoding.GetEncoding(932);
    static string logFile;

    static int Main(string[] args)
    {
        string folder = Path.GetDirectoryName(typeof(M16Uti32).Assembly.Location.Replace('\\', '/'));
        AppDomain.CurrentDomain.AssemblyResolve += (s, e) =>
        {
            string dll = Path.Combine(folder, new System.Reflection.AssemblyName(e.Name).Name + ".dll");
            return File.Exists(dll) ? System.Reflection.Assembly.LoadFrom(dll) : null;
        };
        Environment.CurrentDirectory = folder;
        return RunScript(args);
    }

    static int RunScript(string[] args)
    {
        int e = Array.FindIndex(args, a => a.Equals("/e", StringComparison.OrdinalIgnoreCase));
        if (e < 0 || e + 1 >= args.Length) return 1;
        bool ok = true;
        foreach (string raw in File.ReadAllLines(Local(args[e + 1]), Sjis))
        {
            string[] w = raw.Split(new[] { ' ', '\t' }, StringSplitOptions.RemoveEmptyEntries);
            if (w.Length == 0) continue;
            string cmd = w[0].ToLowerInvariant();
            if (cmd == "exit") break;
            string result;
            try { result = Run(cmd, w); }
            catch (Exception ex) { result = "error: " + ex.Message; ok = false; }
            if (logFile != null) File.AppendAllText(logFile, raw.Trim() + " : " + result + "\r\n", Sjis);
        }
        return ok ? 0 : 1;
    }

    static string Run(string cmd, string[] w)
    {
        switch (cmd)
        {
            case "setlog":
                logFile = Local(w[1]);
                File.WriteAllText(logFile, "", Sjis);
                return "ok";
            case "sp_list":
                return List(Table(w[1]), Local(w[2]), w.Length > 3 && w[3] != "-s" ? Local(w[3]) : null);
            case "dbcpy":
                File.Copy(Table(w[1]), Local(w[2]), true);
                return "ok";
            case "dbupdate":
                return Update(Table(w[2]), w[3], Table(w[4]), w[5].Split('+'));
            case "yndxmak":
                return MakeIndex(Table(w[1]), w[2], w.Skip(3).ToArray());
            default:
                throw new NotSupportedException("unknown command " + cmd);
        }
    }

    /// <summary>A table: a bare name through file.tbl, a path as it is.</summary>
    static string Table(string name)
    {
        return new PantbEngine().GetFullPathFilename(name);
    }

    static string Local(string name)
    {
        return Path.GetFullPath(name.Replace('\\', '/'));
    }

    static string Beside(string table, string ndx)
    {
        return ndx.IndexOfAny(new[] { '\\', '/' }) < 0 ? Path.Combine(Path.GetDirectoryName(table), ndx) : Local(ndx);
    }

    static string List(string table, string scm, string output)
    {
        DbfTable t = DbfTable.Open(table);
        try
        {
            Write(scm, t.Fields.Select(f => f.Name + " " + f.Type + " " + f.Length));
            if (output == null) return t.Fields.Count + " fields";
            Write(output, Enumerable.Range(1, t.RecordCount).Select(r => t.FormatRecord(t.Read(r))));
            return t.RecordCount + " records";
        }
        finally { t.Release(); }
    }

    /// <summary>Text lines as the Windows utility writes them: Shift_JIS, each ended by CR LF.</summary>
    static void Write(string file, IEnumerable<string> lines)
    {
        File.WriteAllText(file, string.Concat(lines.Select(l => l + "\r\n")), Sjis);
    }

    static string Update(string table, string ndx, string source, string[] key)
    {
        DbfTable t = DbfTable.Open(table), s = DbfTable.Open(source);
        try
        {
            t.Index(Beside(table, ndx));
            Func<DbfTable, byte[], string> keyOf = (x, rec) => string.Join("\t", key.Select(k => x.Value(x.Field(k), rec).Trim()));
            var held = new HashSet<string>(Enumerable.Range(1, t.RecordCount).Select(r => keyOf(t, t.Read(r))));
            int added = 0;
            for (int r = 1; r <= s.RecordCount; r++)
            {
                byte[] from = s.Read(r);
                if (from[0] == '*' || !held.Add(keyOf(s, from))) continue;
                byte[] rec = t.Blank();
                foreach (DbfField f in t.Fields)
                {
                    DbfField g = s.Field(f.Name);
                    if (g != null) t.Put(f, rec, s.Value(g, from).Trim(), false);
                }
                t.Write(0, rec);
                added++;
            }
            return added + " records added";
        }
        finally { s.Release(); t.Release(); }
    }

    static string MakeIndex(string table, string ndx, string[] fields)
    {
        DbfTable t = DbfTable.Open(table);
        try
        {
            if (t.BuildIndex(Beside(table, ndx), fields) == null) throw new InvalidDataException("no index on " + string.Join(" ", fields));
            return "ok";
        }
        finally { t.Release(); }
    }
}
