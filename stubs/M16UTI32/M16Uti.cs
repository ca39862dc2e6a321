// Stand-in for the maker's M16 table utility (M16UTI32.exe) of a DRS installation, run by the DRS
// tools as "M16UTI32.exe /e <command file>" in the DRS win3 folder. The command file (Shift_JIS)
// holds one command a line; each is done in turn and written to the log that "setlog" names:
//   setlog <log>                        the log file (relative to the working folder), begun anew
//   dbcpy <from> <to>                   copies a table (fields and records) to a new one
//   yndxmak <table> <index> <field>...  (re)builds an index of the table on the fields
//   sp_list -d <table> <scm> <csv>      lists the table's fields (scm, "add <field> [global]
//                                       type=<type> len=<n>" a line) and its records (csv: the
//                                       field values in order, binary ones as 0x and hex); with -s
//                                       for <csv> the fields alone
//   dbupdate -A <table> <index> <from> <A+B>  adds the records of <from> whose key (the fields A,
//                                       B, ...) the table lacks (DBF tables), the index kept up to date
//   chgmdcont <table> <index> <to> <n> <m>  copies the table with m MDCONT fields instead of n
//                                       (MDCONT, MDCONT1, ...; the new ones empty, after the last)
//   exmdcont <table> <index> <to> <size>    copies the table with its MDCONT fields <size> bytes long
//   exit                                ends the file
// A table named with a folder is that DBF file. A bare name (mdeal.dbf) is the DRS table: with
// drs.ini [dbman] UseODBC=1 the Oracle table MDEAL_DBF of the schema OdbcDrv (through the OLE DB
// stand-in, stubs/DataAccess), else the DBF file that file.tbl places (through the DBF engine
// stand-in, stubs/Pantb). In Oracle a table holds RECNO and DELFLG ('*' deleted) and one column
// a field, named <field>0<type><length> (CNTNTUPT0B5: CNTNTUPT, binary, 5 bytes), binary values as
// hex text; an index x.ndx is the Oracle index X_NDX. The records of chgmdcont and exmdcont are
// taken in stored order (the index argument names the table's index, which the copy does not need).
// Text files are written as the Windows utility writes them, each line ended by CR LF. The working
// folder is the program's own (started by a path with backslashes, as Windows programs name it,
// Mono takes the program's folder wrongly: the folder and the libraries beside it are found here).
using System;
using System.Collections.Generic;
using System.Data.OleDb;
using System.IO;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using PantbLib;

namespace M16UTI32
{
    static class Program
    {
        static int Main(string[] args)
        {
            string folder = Path.GetDirectoryName(typeof(Program).Assembly.Location.Replace('\\', '/'));
            AppDomain.CurrentDomain.AssemblyResolve += (s, e) =>
            {
                string dll = Path.Combine(folder, new System.Reflection.AssemblyName(e.Name).Name + ".dll");
                return File.Exists(dll) ? System.Reflection.Assembly.LoadFrom(dll) : null;
            };
            Environment.CurrentDirectory = folder;
            int i = Array.FindIndex(args, a => a.Equals("/e", StringComparison.OrdinalIgnoreCase));
            if (i < 0 || i + 1 >= args.Length)
            {
                Console.Error.WriteLine("usage: M16UTI32 /e <command file>");
                return 2;
            }
            return new Utility().Run(args[i + 1]);
        }
    }

    sealed class Field
    {
        public string Name;
        public char Type;
        public int Length;
        public int Decimals;
    }

    sealed class Row
    {
        public bool Deleted;
        public string[] Values;
    }

    sealed class Data
    {
        public List<Field> Fields = new List<Field>();
        public List<Row> Rows = new List<Row>();
    }

    sealed class Utility
    {
        static readonly Encoding Sjis = Encoding.GetEncoding(932);
        static readonly Regex ColumnName = new Regex(@"^(.+)0([A-Z])(\d+)$");
        static readonly Regex MdcontName = new Regex(@"^MDCONT\d*$", RegexOptions.IgnoreCase);
        string log;
        int errors;

        public int Run(string commandFile)
        {
            foreach (string raw in File.ReadAllLines(Local(commandFile), Sjis))
            {
                string line = raw.Trim();
                string[] t = line.Split(new[] { ' ', '\t' }, StringSplitOptions.RemoveEmptyEntries);
                if (t.Length == 0) continue;
                string cmd = t[0].ToLowerInvariant();
                if (cmd == "exit") break;
                if (cmd == "setlog")
                {
                    log = t.Length > 1 ? Local(t[1]) : null;
                    if (log != null) File.WriteAllText(log, "", Sjis);
                    continue;
                }
                try
                {
                    Write(line + " : " + Execute(cmd, t.Skip(1).ToArray()));
                }
                catch (Exception ex)
                {
                    errors++;
                    Write(line + " : ERROR " + ex.Message);
                }
            }
            return errors == 0 ? 0 : 1;
        }

        void Write(string text)
        {
            Console.WriteLine(text);
            if (log != null) File.AppendAllText(log, text + "\r\n", Sjis);
        }

        string Execute(string cmd, string[] a)
        {
            switch (cmd)
            {
                case "dbcpy":
                    {
                        Need(a, 2);
                        var d = Read(a[0]);
                        Save(a[1], d);
                        return "OK " + d.Rows.Count + " records";
                    }
                case "yndxmak":
                    Need(a, 3);
                    MakeIndex(a[0], a[1], a.Skip(2).ToArray());
                    return "OK";
                case "sp_list":
                    {
                        var p = a.Where(x => !x.StartsWith("-")).ToArray();
                        bool fieldsOnly = a.Contains("-s");
                        Need(p, fieldsOnly ? 2 : 3);
                        var d = Read(p[0]);
                        Lines(Local(p[1]), d.Fields.Select(f => "add " + f.Name.ToLowerInvariant() + " [global] type=" + TypeName(f.Type) + " len=" + f.Length));
                        if (fieldsOnly) return "OK " + d.Fields.Count + " fields";
                        Lines(Local(p[2]), d.Rows.Where(r => !r.Deleted).Select(r => string.Join(",", r.Values)));
                        return "OK " + d.Fields.Count + " fields, " + d.Rows.Count(r => !r.Deleted) + " records";
                    }
                case "dbupdate":
                    {
                        var p = a.Where(x => !x.StartsWith("-")).ToArray();
                        Need(p, 4);
                        return "OK " + Add(p[0], p[1], p[2], p[3].Split('+')) + " records added";
                    }
                case "chgmdcont":
                    {
                        Need(a, 5);
                        int from = int.Parse(a[3]), to = int.Parse(a[4]);
                        var d = Read(a[0]);
                        var mdcont = d.Fields.Where(f => MdcontName.IsMatch(f.Name)).ToList();
                        if (mdcont.Count != from) throw new InvalidDataException("MDCONT fields: " + mdcont.Count + ", not " + from);
                        int at = d.Fields.IndexOf(mdcont[mdcont.Count - 1]) + 1;
                        for (int k = from; k < to; k++)
                            d.Fields.Insert(at + k - from, new Field { Name = "MDCONT" + k, Type = mdcont[0].Type, Length = mdcont[0].Length });
                        foreach (var r in d.Rows)
                        {
                            var v = r.Values.ToList();
                            v.InsertRange(at, Enumerable.Repeat("", to - from));
                            r.Values = v.ToArray();
                        }
                        Save(a[2], d);
                        return "OK MDCONT " + from + " -> " + to + ", " + d.Rows.Count + " records";
                    }
                case "exmdcont":
                    {
                        Need(a, 4);
                        int size = int.Parse(a[3]);
                        var d = Read(a[0]);
                        foreach (var f in d.Fields.Where(f => MdcontName.IsMatch(f.Name))) f.Length = size;
                        Save(a[2], d);
                        return "OK MDCONT " + size + " bytes, " + d.Rows.Count + " records";
                    }
                default:
                    throw new NotSupportedException("unknown command");
            }
        }

        static void Lines(string file, IEnumerable<string> lines)
        {
            File.WriteAllText(file, string.Concat(lines.Select(l => l + "\r\n")), Sjis);
        }

        static void Need(string[] a, int n)
        {
            if (a.Length < n) throw new ArgumentException("too few arguments");
        }

        static string TypeName(char t)
        {
            switch (t)
            {
                case 'B': return "bin";
                case 'C': return "char";
                case 'N': return "num";
                case 'I': return "int";
                default: return t.ToString().ToLowerInvariant();
            }
        }

        // ---- where a table is ----

        static string Local(string path)
        {
            return path.Replace('\\', '/');
        }

        static bool IsFile(string name)
        {
            return name.IndexOf('\\') >= 0 || name.IndexOf('/') >= 0;
        }

        static bool InOracle(string name)
        {
            return !IsFile(name) && Ini("dbman", "UseODBC") == "1";
        }

        static string DbfPath(string name)
        {
            return new PantbEngine().GetFullPathFilename(name);
        }

        /// <summary>A value of drs.ini in the working folder ("" when absent).</summary>
        static string Ini(string section, string key)
        {
            if (!File.Exists("drs.ini")) return "";
            bool inSection = false;
            foreach (string raw in File.ReadAllLines("drs.ini", Sjis))
            {
                string line = raw.Trim();
                if (line.StartsWith("[")) { inSection = line.Equals("[" + section + "]", StringComparison.OrdinalIgnoreCase); continue; }
                int eq = line.IndexOf('=');
                if (inSection && eq > 0 && line.Substring(0, eq).Trim().Equals(key, StringComparison.OrdinalIgnoreCase))
                    return line.Substring(eq + 1).Trim();
            }
            return "";
        }

        static string OracleName(string name)
        {
            return Path.GetFileName(Local(name)).Replace('.', '_').ToUpperInvariant();
        }

        static OleDbConnection Oracle()
        {
            var cn = new OleDbConnection(string.Format("Provider=OraOLEDB.Oracle;Data Source={0};User ID={1};PassWord={2}",
                Ini("dbman", "OdbcDrv"), Ini("dbman", "OdbcUID"), Ini("dbman", "OdbcPass")));
            cn.Open();
            return cn;
        }

        static bool Exists(OleDbConnection cn, string view, string column, string name)
        {
            using (var cmd = new OleDbCommand("select count(*) from " + view + " where " + column + " = ?", cn))
            {
                cmd.Parameters.AddWithValue("?", name);
                return Convert.ToInt32(cmd.ExecuteScalar()) != 0;
            }
        }

        static void Sql(OleDbConnection cn, string sql, params object[] args)
        {
            using (var cmd = new OleDbCommand(sql, cn))
            {
                foreach (var v in args) cmd.Parameters.AddWithValue("?", v);
                cmd.ExecuteNonQuery();
            }
        }

        // ---- reading and writing a table ----

        static Data Read(string name)
        {
            return InOracle(name) ? ReadOracle(OracleName(name)) : ReadDbf(DbfPath(name));
        }

        static void Save(string name, Data d)
        {
            if (InOracle(name)) SaveOracle(OracleName(name), d);
            else SaveDbf(DbfPath(name), d);
        }

        static Data ReadDbf(string path)
        {
            if (!File.Exists(path)) throw new FileNotFoundException("no table " + path);
            var t = DbfTable.Open(path);
            try
            {
                var d = new Data();
                foreach (var f in t.Fields) d.Fields.Add(new Field { Name = f.Name, Type = f.Type, Length = f.Length, Decimals = f.Decimals });
                for (int r = 1; r <= t.RecordCount; r++)
                {
                    byte[] rec = t.Read(r);
                    d.Rows.Add(new Row { Deleted = rec[0] == '*', Values = t.Fields.Select(f => f.Type == 'C' ? t.Value(f, rec).TrimEnd() : t.Value(f, rec)).ToArray() });
                }
                return d;
            }
            finally
            {
                t.Release();
            }
        }

        static void SaveDbf(string path, Data d)
        {
            if (File.Exists(path)) File.Delete(path);
            string info = string.Join(",", d.Fields.Select(f => f.Name + " " + f.Type + " " + f.Length + (f.Decimals > 0 ? "." + f.Decimals : "")));
            if (!DbfTable.Create(path, info)) throw new InvalidDataException("cannot make " + path + " (" + info + ")");
            var t = DbfTable.Open(path);
            try
            {
                foreach (var r in d.Rows)
                {
                    byte[] rec = t.Blank();
                    for (int i = 0; i < t.Fields.Count; i++) t.Put(t.Fields[i], rec, r.Values[i] ?? "", false);
                    if (r.Deleted) rec[0] = (byte)'*';
                    t.Write(0, rec);
                }
            }
            finally
            {
                t.Release();
            }
        }

        static Data ReadOracle(string table)
        {
            using (var cn = Oracle())
            using (var cmd = new OleDbCommand("select * from " + table + " order by RECNO", cn))
            using (var rd = cmd.ExecuteReader())
            {
                var d = new Data();
                var columns = new List<int>();
                int delflg = -1;
                for (int c = 0; c < rd.FieldCount; c++)
                {
                    var m = ColumnName.Match(rd.GetName(c).ToUpperInvariant());
                    if (rd.GetName(c).Equals("DELFLG", StringComparison.OrdinalIgnoreCase)) delflg = c;
                    if (!m.Success) continue;
                    d.Fields.Add(new Field { Name = m.Groups[1].Value, Type = m.Groups[2].Value[0], Length = int.Parse(m.Groups[3].Value) });
                    columns.Add(c);
                }
                while (rd.Read())
                {
                    var values = new string[columns.Count];
                    for (int i = 0; i < columns.Count; i++)
                    {
                        string v = rd.IsDBNull(columns[i]) ? "" : Convert.ToString(rd.GetValue(columns[i])).TrimEnd();
                        values[i] = d.Fields[i].Type == 'B' ? "0x" + v : v;
                    }
                    d.Rows.Add(new Row { Deleted = delflg >= 0 && Convert.ToString(rd.GetValue(delflg)) == "*", Values = values });
                }
                return d;
            }
        }

        static string Column(Field f)
        {
            return f.Name + "0" + f.Type + f.Length;
        }

        static void SaveOracle(string table, Data d)
        {
            using (var cn = Oracle())
            {
                if (Exists(cn, "USER_TABLES", "TABLE_NAME", table)) Sql(cn, "drop table " + table);
                Sql(cn, "create table " + table + " (RECNO NUMBER, DELFLG CHAR(1), " +
                    string.Join(", ", d.Fields.Select(f => Column(f) + " VARCHAR2(" + (f.Type == 'B' ? 2 * f.Length : f.Length) + ")")) + ")");
                string insert = "insert into " + table + " values (" + string.Join(", ", Enumerable.Repeat("?", d.Fields.Count + 2)) + ")";
                int recno = 0;
                foreach (var r in d.Rows)
                {
                    var args = new List<object> { ++recno, r.Deleted ? "*" : " " };
                    for (int i = 0; i < d.Fields.Count; i++)
                    {
                        string v = r.Values[i] ?? "";
                        args.Add(d.Fields[i].Type == 'B' && v.StartsWith("0x", StringComparison.OrdinalIgnoreCase) ? v.Substring(2) : v);
                    }
                    Sql(cn, insert, args.ToArray());
                }
            }
        }

        /// <summary>Adds the records of from whose key the DBF table lacks; the number added.</summary>
        static int Add(string table, string index, string from, string[] key)
        {
            var src = Read(from);
            int[] at = key.Select(k => src.Fields.FindIndex(f => f.Name.Equals(k, StringComparison.OrdinalIgnoreCase))).ToArray();
            if (at.Contains(-1)) throw new ArgumentException("no key field in " + from);
            string path = DbfPath(table);
            if (!File.Exists(path)) throw new FileNotFoundException("no table " + path);
            var t = DbfTable.Open(path);
            try
            {
                t.Index(DbfPath(IsFile(index) ? index : Path.Combine(Path.GetDirectoryName(path), index)));
                var held = new HashSet<string>();
                for (int r = 1; r <= t.RecordCount; r++)
                {
                    byte[] rec = t.Read(r);
                    held.Add(string.Join("\t", key.Select(k => t.Value(t.Field(k), rec).Trim())));
                }
                int added = 0;
                foreach (var row in src.Rows.Where(r => !r.Deleted))
                {
                    if (!held.Add(string.Join("\t", at.Select(i => row.Values[i].Trim())))) continue;
                    byte[] rec = t.Blank();
                    for (int i = 0; i < src.Fields.Count; i++)
                    {
                        var f = t.Field(src.Fields[i].Name);
                        if (f != null) t.Put(f, rec, row.Values[i] ?? "", false);
                    }
                    t.Write(0, rec);
                    added++;
                }
                return added;
            }
            finally
            {
                t.Release();
            }
        }

        static void MakeIndex(string table, string index, string[] fields)
        {
            if (InOracle(table))
            {
                string name = OracleName(table), idx = OracleName(index);
                var d = ReadOracle(name);
                var cols = fields.Select(n =>
                {
                    var f = d.Fields.FirstOrDefault(x => x.Name.Equals(n, StringComparison.OrdinalIgnoreCase));
                    if (f == null) throw new ArgumentException("no field " + n + " in " + name);
                    return Column(f);
                }).ToArray();
                using (var cn = Oracle())
                {
                    if (Exists(cn, "USER_INDEXES", "INDEX_NAME", idx)) Sql(cn, "drop index " + idx);
                    Sql(cn, "create index " + idx + " on " + name + " (" + string.Join(", ", cols) + ")");
                }
                return;
            }
            string path = DbfPath(table);
            if (!File.Exists(path)) throw new FileNotFoundException("no table " + path);
            // An index named without a folder lies beside its table.
            string ndx = DbfPath(IsFile(index) ? index : Path.Combine(Path.GetDirectoryName(path), index));
            var t = DbfTable.Open(path);
            try
            {
                if (File.Exists(ndx)) File.Delete(ndx);
                if (t.BuildIndex(ndx, fields) == null) throw new ArgumentException("no such fields, or the key is too long: " + string.Join(" ", fields));
            }
            finally
            {
                t.Release();
            }
        }
    }
}
