// Part of the stand-in for the maker's DBF engine (pantb32.dll / PantbLib): the database server
// store. When drs.ini in the working folder says [dbman] UseODBC (not 0), a table whose path lies
// in a folder "odbc" (as file.tbl maps it) is kept in the server named by [dbman] OdbcDrv (the
// ODBC data source), OdbcUID and OdbcPass, as table "<name>_dbf" (020 renames it there by that
// name). Its layout is the one 003's SQL on the server shows (KU_MASTE_DBF with KU_ID0B1 = '00',
// DRSTBL_INFO with RECNO, DELFLG, DBFNAME0C15): a record number RECNO, the deletion mark DELFLG, and
// one column per field named "<FIELD>0<type><length>" (e.g. MIDNUM0B3, CMEMO0C20) holding the value
// in the string form the engine shows (text; B as the hex of the stored bytes; numbers as written).
// The engine loads the rows into a table in memory and sends each record it stores back to the
// server. An index "<name>.ndx" is made in the server as "<name>_ndx" (on its key fields and RECNO);
// the index file beside the table keeps only the key fields, and the engine orders the rows itself.
using System;
using System.Collections.Generic;
using System.Data.Odbc;
using System.IO;
using System.Text.RegularExpressions;

namespace PantbLib
{
    sealed class OdbcStore : IDisposable
    {
        readonly string table;
        readonly OdbcConnection con;

        OdbcStore(string table, string connectionString)
        {
            this.table = table;
            con = new OdbcConnection(connectionString);
            con.Open();
        }

        /// <summary>The server store of a table path, connected; null for a table kept in its file.</summary>
        public static OdbcStore For(string path)
        {
            if (!string.Equals(Path.GetFileName(Path.GetDirectoryName(path)), "odbc", StringComparison.OrdinalIgnoreCase)) return null;
            var dbman = DbmanSettings();
            string use;
            int n;
            if (!dbman.TryGetValue("UseODBC", out use) || !int.TryParse(use, out n) || n == 0) return null;
            Func<string, string> get = k => dbman.ContainsKey(k) ? dbman[k] : "";
            return new OdbcStore(Path.GetFileName(path).Replace('.', '_'), string.Format("DSN={0};Uid={1};Pwd={2}", get("OdbcDrv"), get("OdbcUID"), get("OdbcPass")));
        }

        /// <summary>The keys of [dbman] in drs.ini of the working folder.</summary>
        static Dictionary<string, string> DbmanSettings()
        {
            var keys = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
            string ini = PathMap.MatchCase(Path.GetFullPath("drs.ini"));
            if (!File.Exists(ini)) return keys;
            bool inDbman = false;
            foreach (string raw in File.ReadAllLines(ini, DbfTable.Text))
            {
                string line = raw.Trim();
                if (line.StartsWith("[")) inDbman = line.Equals("[dbman]", StringComparison.OrdinalIgnoreCase);
                else if (inDbman && line.IndexOf('=') > 0) keys[line.Substring(0, line.IndexOf('=')).Trim()] = line.Substring(line.IndexOf('=') + 1).Trim();
            }
            return keys;
        }

        public void Dispose()
        {
            con.Dispose();
        }

        static string Column(DbfField f)
        {
            return f.Name + "0" + f.Type + f.Length;
        }

        int Execute(string sql, params object[] values)
        {
            using (var cmd = new OdbcCommand(sql, con))
            {
                foreach (object v in values) cmd.Parameters.AddWithValue("?", v);
                return cmd.ExecuteNonQuery();
            }
        }

        bool TryExecute(string sql)
        {
            try { Execute(sql); return true; }
            catch (OdbcException) { return false; }
        }

        /// <summary>Makes the table anew (an old one of the name is dropped) with the fields given.</summary>
        public void Create(List<DbfField> fields)
        {
            var cols = new List<string> { "RECNO INTEGER", "DELFLG CHAR(1)" };
            foreach (var f in fields) cols.Add(Column(f) + " VARCHAR(" + (f.Type == 'B' ? 2 * f.Length : f.Type == 'I' ? 20 : f.Length) + ")");
            TryExecute("DROP TABLE " + table);
            Execute("CREATE TABLE " + table + " (" + string.Join(", ", cols.ToArray()) + ")");
        }

        /// <summary>The fields, from the column names.</summary>
        public List<DbfField> Fields()
        {
            var fields = new List<DbfField>();
            using (var cmd = new OdbcCommand("SELECT * FROM " + table + " WHERE 1 = 0", con))
            using (var r = cmd.ExecuteReader())
                for (int i = 0; i < r.FieldCount; i++)
                {
                    var m = Regex.Match(r.GetName(i).ToUpperInvariant(), "^(.+)0([A-Z])([0-9]+)$");
                    if (m.Success) fields.Add(new DbfField { Name = m.Groups[1].Value, Type = m.Groups[2].Value[0], Length = int.Parse(m.Groups[3].Value) });
                }
            return fields;
        }

        /// <summary>The records in RECNO order, each with its deletion mark in byte 0.</summary>
        public List<byte[]> Records(DbfTable t)
        {
            var list = new List<byte[]>();
            using (var cmd = new OdbcCommand("SELECT * FROM " + table + " ORDER BY RECNO", con))
            using (var r = cmd.ExecuteReader())
            {
                var at = new Dictionary<string, int>();
                for (int i = 0; i < r.FieldCount; i++) at[r.GetName(i).ToUpperInvariant()] = i;
                while (r.Read())
                {
                    byte[] rec = t.Blank();
                    if (r.GetValue(at["DELFLG"]).ToString() == "*") rec[0] = (byte)'*';
                    foreach (var f in t.Fields)
                    {
                        object v = r.GetValue(at[Column(f)]);
                        if (v is DBNull) continue;
                        t.Put(f, rec, (f.Type == 'B' ? "0x" : "") + v, false);
                    }
                    list.Add(rec);
                }
            }
            return list;
        }

        /// <summary>Inserts record recno (append) or rewrites its row.</summary>
        public void Write(DbfTable t, int recno, byte[] rec, bool append)
        {
            var names = new List<string> { "DELFLG" };
            var values = new List<object> { rec[0] == '*' ? "*" : " " };
            foreach (var f in t.Fields)
            {
                string v = t.Value(f, rec);
                names.Add(Column(f));
                values.Add(f.Type == 'B' ? v.Substring(2) : f.Type == 'C' ? v.TrimEnd(' ') : v);
            }
            values.Add(recno);
            if (append)
                Execute("INSERT INTO " + table + " (" + string.Join(", ", names.ToArray()) + ", RECNO) VALUES (" + string.Join(", ", names.ConvertAll(n => "?").ToArray()) + ", ?)", values.ToArray());
            else
                Execute("UPDATE " + table + " SET " + string.Join(", ", names.ConvertAll(n => n + " = ?").ToArray()) + " WHERE RECNO = ?", values.ToArray());
        }

        /// <summary>Makes the index "<name>_ndx" on the key fields (an old one of the name is dropped).</summary>
        public void CreateIndex(string ndxFile, DbfTable t, string[] keyFields)
        {
            string name = Path.GetFileName(ndxFile).Replace('.', '_');
            if (!TryExecute("DROP INDEX " + name)) TryExecute("DROP INDEX " + name + " ON " + table);
            var cols = new List<string>();
            foreach (string k in keyFields) cols.Add(Column(t.Field(k)));
            cols.Add("RECNO");
            Execute("CREATE INDEX " + name + " ON " + table + " (" + string.Join(", ", cols.ToArray()) + ")");
        }
    }
}
