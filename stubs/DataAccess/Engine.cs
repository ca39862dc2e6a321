// Stand-in for the OLE DB providers that Mono lacks: Jet/ACE (Microsoft.Jet.OLEDB.4.0,
// Microsoft.ACE.OLEDB.12.0/15.0) on an Access database, the same providers on an Excel workbook
// (Extended Properties=Excel ...), and Oracle's providers (OraOLEDB.Oracle, MSDAORA).
// It picks the backing store from the connection string:
//   - Jet/ACE on a database file (.mdb/.accdb): the file is a SQLite database at that path
//     (through Mono.Data.Sqlite), standing in for the Access engine;
//   - Jet/ACE with Extended Properties=Excel: the workbook (.xls or .xlsx) is read, read-only,
//     with ExcelDataReader into tables [Sheet$] whose columns are F1, F2, ... (HDR=NO);
//   - Oracle: the Data Source names a SQLite database <Data Source>.db in the folder that the
//     environment variable DATAACCESS_ORACLE_DIR names (default: the folder "oracle" beside the
//     program), standing in for the Oracle server; a missing database fails like an unknown
//     TNS name. User ID and password are not checked;
//   - the maker's DBMAN provider (OledbprovForDBMAN, through ADODB): the DRS DBF tables, read
//     through the DBF engine stand-in (stubs/Pantb, see Dbman.cs).
// Only the Jet and Oracle SQL forms that the callers' own statements use are translated (see
// SqlDialect).
namespace DataAccessStandIn
{
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Data.Common;
    using System.Globalization;
    using System.IO;
    using System.Linq;
    using ExcelDataReader;
    using Mono.Data.Sqlite;

    /// <summary>The kind of store a connection string leads to.</summary>
    public enum StoreKind { Jet, Excel, Oracle, Dbman }

    /// <summary>An error raised by the stand-in itself, worded like the provider's.</summary>
    public class StandInException : DbException
    {
        public StandInException(string message) : base(message) { }
    }

    /// <summary>The parts of an OLE DB connection string the stand-in reads.</summary>
    public sealed class ConnectionInfo
    {
        public string Provider { get; private set; }
        public string DataSource { get; private set; }
        public string UserId { get; private set; }
        public string ExtendedProperties { get; private set; }
        public StoreKind Kind { get; private set; }

        public static ConnectionInfo Parse(string connectionString)
        {
            var b = new DbConnectionStringBuilder();
            b.ConnectionString = connectionString ?? "";
            Func<string, string> get = k => b.ContainsKey(k) ? Convert.ToString(b[k]) : "";
            var info = new ConnectionInfo
            {
                Provider = get("Provider").Trim(),
                DataSource = get("Data Source").Trim(),
                UserId = get("User ID").Trim(),
                ExtendedProperties = get("Extended Properties").Trim(),
            };
            string p = info.Provider.ToUpperInvariant();
            if (p.StartsWith("MICROSOFT.JET.OLEDB") || p.StartsWith("MICROSOFT.ACE.OLEDB"))
            {
                info.Kind = info.ExtendedProperties.IndexOf("Excel", StringComparison.OrdinalIgnoreCase) >= 0
                    ? StoreKind.Excel : StoreKind.Jet;
            }
            else if (p.StartsWith("ORAOLEDB.ORACLE") || p.StartsWith("MSDAORA"))
            {
                info.Kind = StoreKind.Oracle;
            }
            else if (p.StartsWith("OLEDBPROVFORDBMAN"))
            {
                info.Kind = StoreKind.Dbman;
            }
            else if (p == "")
            {
                throw new ArgumentException("An OLE DB Provider was not specified in the ConnectionString.");
            }
            else
            {
                throw new InvalidOperationException("The '" + info.Provider + "' provider is not registered on the local machine.");
            }
            return info;
        }

        /// <summary>Whether the Extended Properties carry the given flag, e.g. "HDR=NO".</summary>
        public bool HasProperty(string name, string value)
        {
            foreach (string part in ExtendedProperties.Split(';'))
            {
                string[] kv = part.Split('=');
                if (kv.Length == 2 && kv[0].Trim().Equals(name, StringComparison.OrdinalIgnoreCase))
                    return kv[1].Trim().Equals(value, StringComparison.OrdinalIgnoreCase);
            }
            return false;
        }
    }

    /// <summary>Finds a Windows-style path on this machine: backslashes become slashes and each
    /// part is matched without regard to case, as MONO_IOMAP=all does for managed file calls
    /// (a drive letter such as C: stays a relative folder name, as it does there).</summary>
    public static class PathMap
    {
        public static string Local(string path)
        {
            if (string.IsNullOrEmpty(path) || Path.DirectorySeparatorChar == '\\') return path;
            return PantbLib.PathMap.MatchCase(Path.GetFullPath(path.Replace('\\', '/')));
        }
    }

    /// <summary>One open connection's backing store. Every query is read whole into a table, so a
    /// reader holds no lock on the file.</summary>
    public abstract class Store : IDisposable
    {
        public abstract DataTable Query(string sql, IList<object> args);
        public abstract int Execute(string sql, IList<object> args);
        /// <summary>The OLE DB TABLES schema rowset, filtered by (catalog, schema, name, type).</summary>
        public abstract DataTable Tables(object[] restrictions);
        public virtual void Begin() { throw new NotSupportedException("This store does not support transactions."); }
        public virtual void Commit() { }
        public virtual void Rollback() { }
        public virtual string ServerVersion { get { return ""; } }
        public abstract void Dispose();

        /// <summary>An empty TABLES schema rowset, for Tables to fill.</summary>
        protected static DataTable NewTablesSchema()
        {
            var t = new DataTable("Tables");
            foreach (var c in new[] { "TABLE_CATALOG", "TABLE_SCHEMA", "TABLE_NAME", "TABLE_TYPE", "DESCRIPTION" })
                t.Columns.Add(c, typeof(string));
            t.Columns.Add("DATE_CREATED", typeof(DateTime));
            t.Columns.Add("DATE_MODIFIED", typeof(DateTime));
            return t;
        }

        public static Store Open(ConnectionInfo info)
        {
            switch (info.Kind)
            {
                case StoreKind.Excel: return new WorkbookStore(info);
                case StoreKind.Oracle: return new SqliteStore(OracleFile(info.DataSource), SqlDialect.Oracle, info.UserId);
                case StoreKind.Dbman: return new DbmanStore();
                default: return new SqliteStore(JetFile(info.DataSource), SqlDialect.Jet, "Admin");
            }
        }

        static string JetFile(string dataSource)
        {
            string file = PathMap.Local(dataSource);
            if (string.IsNullOrEmpty(file) || !File.Exists(file))
                throw new StandInException("Could not find file '" + dataSource + "'.");
            return file;
        }

        /// <summary>The folder that holds the Oracle stand-in databases.</summary>
        public static string OracleFolder
        {
            get
            {
                string dir = Environment.GetEnvironmentVariable("DATAACCESS_ORACLE_DIR");
                return string.IsNullOrEmpty(dir) ? Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "oracle") : dir;
            }
        }

        static string OracleFile(string dataSource)
        {
            string dir = OracleFolder;
            string file = null;
            if (dataSource != "" && Directory.Exists(dir))
                file = Directory.GetFiles(dir, "*.db").FirstOrDefault(f =>
                    string.Equals(Path.GetFileNameWithoutExtension(f), dataSource, StringComparison.OrdinalIgnoreCase));
            if (file == null)
                throw new StandInException("ORA-12154: TNS:could not resolve the connect identifier specified");
            return file;
        }
    }

    /// <summary>A SQLite database standing in for an Access database or an Oracle schema.</summary>
    public sealed class SqliteStore : Store
    {
        readonly SqliteConnection _cn;
        readonly SqlDialect _dialect;
        SqliteTransaction _tx;

        public SqliteStore(string file, SqlDialect dialect, string user)
        {
            Functions.Register();
            _dialect = dialect;
            _cn = new SqliteConnection("Data Source=" + file + ";FailIfMissing=True");
            _cn.Open();
            if (dialect == SqlDialect.Oracle) Run(OracleDictionary(user));
        }

        public override string ServerVersion { get { return _cn.ServerVersion; } }

        SqliteCommand Command(string sql, IList<object> args)
        {
            int markers;
            string text = _dialect.Translate(sql, out markers);
            if (markers > (args == null ? 0 : args.Count))
                throw new StandInException("No value given for one or more required parameters.");
            return Raw(text, args == null ? new object[0] : args.Take(markers).ToArray());
        }

        /// <summary>A statement in SQLite's own words, its values named @p0, @p1, ...</summary>
        SqliteCommand Raw(string sql, params object[] args)
        {
            var cmd = _cn.CreateCommand();
            cmd.Transaction = _tx;
            cmd.CommandText = sql;
            for (int i = 0; i < args.Length; i++)
                cmd.Parameters.Add(new SqliteParameter("@p" + i, args[i] ?? DBNull.Value));
            return cmd;
        }

        DataTable RawQuery(string sql, params object[] args)
        {
            using (var cmd = Raw(sql, args))
            using (var r = cmd.ExecuteReader())
                return Load(r);
        }

        public override DataTable Query(string sql, IList<object> args)
        {
            using (var cmd = Command(sql, args))
            using (var r = cmd.ExecuteReader())
                return Load(r);
        }

        public override int Execute(string sql, IList<object> args)
        {
            var rebuild = _dialect.TableRebuild(sql);
            if (rebuild != null) return AddCounterColumn(rebuild);
            using (var cmd = Command(sql, args))
            {
                int n = cmd.ExecuteNonQuery();
                // As OLE DB: rows affected for INSERT, UPDATE and DELETE, -1 for any other statement.
                string verb = (sql ?? "").TrimStart().Split(' ', '\t', '\r', '\n')[0].ToUpperInvariant();
                return verb == "INSERT" || verb == "UPDATE" || verb == "DELETE" ? n : -1;
            }
        }

        DataTable Load(SqliteDataReader r)
        {
            var t = new DataTable();
            var raw = new List<object[]>();
            while (r.Read())
            {
                var row = new object[r.FieldCount];
                r.GetValues(row);
                raw.Add(row);
            }
            var hexWidth = new int[r.FieldCount];
            for (int i = 0; i < r.FieldCount; i++)
            {
                string declared = r.GetDataTypeName(i) ?? "";
                // A DBF binary field is shown as "0x" and its bytes (see Dbman.cs).
                if (declared.StartsWith("DBFBINARY(")) hexWidth[i] = int.Parse(declared.Substring(10).TrimEnd(')'));
                Type type = _dialect.ClrType(declared);
                if (type == null)
                {
                    var types = raw.Select(x => x[i]).Where(v => !(v is DBNull)).Select(v => v.GetType()).Distinct().ToList();
                    type = types.Count == 1 ? types[0] : typeof(object);
                    // An expression's number comes back as Oracle's NUMBER (decimal), or as Jet's
                    // Long where it fits.
                    if (_dialect == SqlDialect.Oracle && (type == typeof(long) || type == typeof(double))) type = typeof(decimal);
                    else if (_dialect == SqlDialect.Jet && type == typeof(long)
                        && raw.All(x => x[i] is DBNull || ((long)x[i] >= int.MinValue && (long)x[i] <= int.MaxValue))) type = typeof(int);
                }
                string name = r.GetName(i);
                if (_dialect == SqlDialect.Oracle) name = name.ToUpperInvariant();
                while (t.Columns.Contains(name) && t.Columns[name].ColumnName == name) name += "1";
                t.Columns.Add(name, type);
            }
            foreach (var row in raw)
            {
                for (int i = 0; i < row.Length; i++)
                    row[i] = hexWidth[i] > 0 && row[i] is long ? "0x" + ((long)row[i]).ToString("x" + 2 * hexWidth[i])
                        : Coerce(row[i], t.Columns[i].DataType);
                t.Rows.Add(row);
            }
            t.AcceptChanges();
            return t;
        }

        static object Coerce(object v, Type type)
        {
            if (v is DBNull || v == null || type == typeof(object) || type.IsInstanceOfType(v)) return v ?? DBNull.Value;
            if (type == typeof(DateTime) && v is string)
                return DateTime.Parse((string)v, CultureInfo.InvariantCulture);
            if (type == typeof(bool) && v is string)
                return ((string)v).Trim() != "0" && !((string)v).Trim().Equals("false", StringComparison.OrdinalIgnoreCase);
            if (type == typeof(Guid)) return v is byte[] ? new Guid((byte[])v) : new Guid(v.ToString());
            if (type == typeof(byte[])) return v is string ? System.Text.Encoding.UTF8.GetBytes((string)v) : v;
            return Convert.ChangeType(v, type, CultureInfo.InvariantCulture);
        }

        /// <summary>Changes one row of a table, found by its rowid (ADODB's Recordset.Update).</summary>
        public void UpdateRow(string table, long rowid, IList<KeyValuePair<string, object>> values)
        {
            if (values.Count == 0) return;
            var args = values.Select(v => v.Value).Concat(new object[] { rowid }).ToArray();
            string set = string.Join(", ", values.Select((v, i) => Quote(v.Key) + " = @p" + i));
            using (var cmd = Raw("UPDATE " + Quote(table) + " SET " + set + " WHERE rowid = @p" + values.Count, args))
                cmd.ExecuteNonQuery();
        }

        /// <summary>Adds a row to a table and gives its rowid (ADODB's Recordset.AddNew and Update).</summary>
        public long InsertRow(string table, IList<KeyValuePair<string, object>> values)
        {
            string sql = values.Count == 0 ? "INSERT INTO " + Quote(table) + " DEFAULT VALUES"
                : "INSERT INTO " + Quote(table) + " (" + string.Join(", ", values.Select(v => Quote(v.Key)))
                  + ") VALUES (" + string.Join(", ", values.Select((v, i) => "@p" + i)) + ")";
            using (var cmd = Raw(sql, values.Select(v => v.Value).ToArray())) cmd.ExecuteNonQuery();
            return Convert.ToInt64(RawQuery("SELECT last_insert_rowid()").Rows[0][0]);
        }

        /// <summary>Removes one row of a table, found by its rowid (ADODB's Recordset.Delete).</summary>
        public void DeleteRow(string table, long rowid)
        {
            using (var cmd = Raw("DELETE FROM " + Quote(table) + " WHERE rowid = @p0", rowid)) cmd.ExecuteNonQuery();
        }

        /// <summary>A value as the column keeps it: a date given as text is read in the local
        /// format, as the Access engine reads it, and kept as Mono.Data.Sqlite writes dates.</summary>
        public static object ForColumn(object v, Type type)
        {
            DateTime d;
            if (type == typeof(DateTime) && v is string && DateTime.TryParse((string)v, out d)) v = d;
            if (v is DateTime) return ((DateTime)v).ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture);
            return v ?? DBNull.Value;
        }

        public override DataTable Tables(object[] restrictions)
        {
            var t = NewTablesSchema();
            bool oracle = _dialect == SqlDialect.Oracle;
            string schema = oracle ? RawQuery("select USER from DUAL").Rows[0][0].ToString() : null;
            foreach (DataRow m in RawQuery("select type, name from sqlite_master where type in ('table', 'view') order by upper(name)").Rows)
            {
                string name = m["name"].ToString();
                string type = name.StartsWith("sqlite_") ? "SYSTEM TABLE" : m["type"].ToString() == "view" ? "VIEW" : "TABLE";
                if (oracle) name = name.ToUpperInvariant();
                var row = new object[] { DBNull.Value, (object)schema ?? DBNull.Value, name, type, DBNull.Value, DBNull.Value, DBNull.Value };
                if (Matches(restrictions, row)) t.Rows.Add(row);
            }
            return t;
        }

        internal static bool Matches(object[] restrictions, object[] row)
        {
            if (restrictions == null) return true;
            for (int i = 0; i < restrictions.Length && i < 4; i++)
                if (restrictions[i] != null && !(restrictions[i] is DBNull)
                    && !string.Equals(Convert.ToString(restrictions[i]), Convert.ToString(row[i]), StringComparison.Ordinal))
                    return false;
            return true;
        }

        public override void Begin()
        {
            if (_tx != null) throw new InvalidOperationException("OleDbConnection does not support parallel transactions.");
            _tx = _cn.BeginTransaction();
        }

        public override void Commit()
        {
            if (_tx == null) throw new InvalidOperationException("No transaction is active.");
            _tx.Commit();
            _tx.Dispose();
            _tx = null;
        }

        public override void Rollback()
        {
            if (_tx == null) throw new InvalidOperationException("No transaction is active.");
            _tx.Rollback();
            _tx.Dispose();
            _tx = null;
        }

        public override void Dispose()
        {
            if (_tx != null) Rollback();
            _cn.Dispose();
        }

        /// <summary>Jet's "ALTER TABLE t ADD COLUMN c COUNTER ... PRIMARY KEY": SQLite cannot add a
        /// key column, so the table is built anew with the numbered column at its end, existing rows
        /// numbered 1, 2, ... in their order, and its indexes made again.</summary>
        int AddCounterColumn(SqlDialect.Rebuild r)
        {
            bool own = _tx == null;
            if (own) Begin();
            try
            {
                var cols = RawQuery("select name, type, \"notnull\" as nn, dflt_value from pragma_table_info(@p0)", r.Table).Rows.Cast<DataRow>().ToList();
                if (cols.Count == 0) throw new StandInException("Could not find table '" + r.Table + "'.");
                var indexes = RawQuery("select sql from sqlite_master where type = 'index' and tbl_name = @p0 and sql is not null", r.Table)
                    .Rows.Cast<DataRow>().Select(x => x[0].ToString()).ToList();
                string defs = string.Join(", ", cols.Select(c => Quote(c["name"].ToString()) + " " + c["type"]
                    + (Convert.ToInt64(c["nn"]) != 0 ? " NOT NULL" : "")
                    + (c["dflt_value"] is DBNull ? "" : " DEFAULT " + c["dflt_value"])));
                string names = string.Join(", ", cols.Select(c => Quote(c["name"].ToString())));
                string tmp = Quote(r.Table + "_standin_new");
                Run("CREATE TABLE " + tmp + " (" + defs + ", " + Quote(r.Column) + " INTEGER PRIMARY KEY AUTOINCREMENT)");
                Run("INSERT INTO " + tmp + " (" + names + ") SELECT " + names + " FROM " + Quote(r.Table) + " ORDER BY rowid");
                Run("DROP TABLE " + Quote(r.Table));
                Run("ALTER TABLE " + tmp + " RENAME TO " + Quote(r.Table));
                foreach (string sql in indexes) Run(sql);
                if (own) Commit();
                return 0;
            }
            catch
            {
                if (own) Rollback();
                throw;
            }
        }

        void Run(string sql)
        {
            using (var cmd = Raw(sql)) cmd.ExecuteNonQuery();
        }

        internal static string Quote(string name) { return "\"" + name.Replace("\"", "\"\"") + "\""; }

        internal bool HasTable(string name)
        {
            return RawQuery("select name from sqlite_master where type = 'table' and name = @p0 collate nocase", name).Rows.Count > 0;
        }

        /// <summary>Makes a table and fills it, in one transaction.</summary>
        internal void AddTable(string name, IEnumerable<string> columns, IEnumerable<object[]> rows)
        {
            var defs = columns.ToList();
            Run("CREATE TABLE " + Quote(name) + " (" + string.Join(", ", defs) + ")");
            string insert = "INSERT INTO " + Quote(name) + " VALUES (" + string.Join(", ", defs.Select((d, i) => "@p" + i)) + ")";
            Begin();
            foreach (var row in rows)
                using (var cmd = Raw(insert, row)) cmd.ExecuteNonQuery();
            Commit();
        }

        /// <summary>The parts of Oracle's data dictionary the callers read, as views over
        /// SQLite's own catalogue; names are upper case as Oracle keeps unquoted names.</summary>
        static string OracleDictionary(string user)
        {
            string owner = "'" + (user ?? "").ToUpperInvariant().Replace("'", "''") + "'";
            return @"
PRAGMA case_sensitive_like = ON;
CREATE TEMP VIEW DUAL AS SELECT 'X' AS DUMMY, " + owner + @" AS USER;
CREATE TEMP VIEW USER_TABLES AS SELECT upper(name) AS TABLE_NAME FROM main.sqlite_master WHERE type = 'table' AND name NOT LIKE 'sqlite\_%' ESCAPE '\';
CREATE TEMP VIEW DBA_TABLES AS SELECT " + owner + @" AS OWNER, TABLE_NAME FROM USER_TABLES;
CREATE TEMP VIEW ALL_TABLES AS SELECT * FROM DBA_TABLES;
CREATE TEMP VIEW USER_TAB_COLUMNS AS SELECT upper(m.name) AS TABLE_NAME, upper(c.name) AS COLUMN_NAME,
  upper(CASE WHEN instr(c.type, '(') > 0 THEN trim(substr(c.type, 1, instr(c.type, '(') - 1)) ELSE c.type END) AS DATA_TYPE,
  c.cid + 1 AS COLUMN_ID, CASE WHEN c.""notnull"" THEN 'N' ELSE 'Y' END AS NULLABLE
  FROM main.sqlite_master m JOIN pragma_table_info(m.name) c WHERE m.type = 'table' AND m.name NOT LIKE 'sqlite\_%' ESCAPE '\';
CREATE TEMP VIEW USER_INDEXES AS SELECT upper(i.name) AS INDEX_NAME, upper(m.name) AS TABLE_NAME,
  CASE WHEN i.""unique"" THEN 'UNIQUE' ELSE 'NONUNIQUE' END AS UNIQUENESS
  FROM main.sqlite_master m JOIN pragma_index_list(m.name) i WHERE m.type = 'table';
CREATE TEMP VIEW DBA_INDEXES AS SELECT " + owner + @" AS OWNER, * FROM USER_INDEXES;
CREATE TEMP VIEW USER_IND_COLUMNS AS SELECT upper(i.name) AS INDEX_NAME, upper(m.name) AS TABLE_NAME,
  upper(c.name) AS COLUMN_NAME, c.seqno + 1 AS COLUMN_POSITION
  FROM main.sqlite_master m JOIN pragma_index_list(m.name) i JOIN pragma_index_info(i.name) c WHERE m.type = 'table';
CREATE TEMP VIEW ALL_TRIGGERS AS SELECT " + owner + @" AS OWNER, upper(name) AS TRIGGER_NAME, upper(tbl_name) AS TABLE_NAME
  FROM main.sqlite_master WHERE type = 'trigger';
CREATE TEMP VIEW USER_TRIGGERS AS SELECT TRIGGER_NAME, TABLE_NAME FROM ALL_TRIGGERS;";
        }
    }

    /// <summary>An Excel workbook opened read-only as Jet does with HDR=NO: each worksheet is a
    /// table [Name$] with columns F1, F2, ...; a column holding mixed kinds of value is read as
    /// text (IMEX=1).</summary>
    public sealed class WorkbookStore : Store
    {
        readonly Dictionary<string, DataTable> _sheets = new Dictionary<string, DataTable>(StringComparer.OrdinalIgnoreCase);
        readonly List<string> _order = new List<string>();
        static readonly System.Text.RegularExpressions.Regex SelectAll = new System.Text.RegularExpressions.Regex(
            @"^\s*select\s+\*\s+from\s+(?:\[(?<n>[^\]]*)\]|'(?<n>[^']*)'|(?<n>\S+?))\s*;?\s*$",
            System.Text.RegularExpressions.RegexOptions.IgnoreCase);

        public WorkbookStore(ConnectionInfo info)
        {
            if (info.HasProperty("HDR", "YES"))
                throw new NotSupportedException("The workbook stand-in reads sheets with HDR=NO only.");
            string file = PathMap.Local(info.DataSource);
            if (string.IsNullOrEmpty(file) || !System.IO.File.Exists(file))
                throw new StandInException("The Microsoft Office Access database engine could not find the object '" + info.DataSource + "'.");
            try
            {
                using (var fs = new FileStream(file, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
                using (var r = ExcelReaderFactory.CreateReader(fs))
                {
                    do
                    {
                        var t = ReadSheet(r);
                        _sheets[r.Name] = t;
                        _order.Add(r.Name);
                    } while (r.NextResult());
                }
            }
            catch (Exception ex) when (!(ex is StandInException))
            {
                throw new StandInException("External table is not in the expected format. (" + ex.Message + ")");
            }
        }

        static DataTable ReadSheet(IExcelDataReader r)
        {
            var rows = new List<object[]>();
            while (r.Read())
            {
                var row = new object[r.FieldCount];
                for (int i = 0; i < row.Length; i++) row[i] = r.GetValue(i) ?? DBNull.Value;
                rows.Add(row);
            }
            // The used range ends at the last row and column holding a value.
            int height = rows.FindLastIndex(x => x.Any(v => !(v is DBNull))) + 1;
            int width = rows.Take(height).Select(x => Array.FindLastIndex(x, v => !(v is DBNull)) + 1).DefaultIfEmpty(0).Max();
            var t = new DataTable(r.Name);
            for (int c = 0; c < Math.Max(width, 1); c++)
            {
                var types = rows.Take(height).Where(x => c < x.Length && !(x[c] is DBNull)).Select(x => x[c].GetType()).Distinct().ToList();
                t.Columns.Add("F" + (c + 1), types.Count == 1 ? types[0] : typeof(string));
            }
            foreach (var x in rows.Take(height))
            {
                var vals = new object[t.Columns.Count];
                for (int c = 0; c < vals.Length; c++)
                {
                    object v = c < x.Length ? x[c] : DBNull.Value;
                    vals[c] = v is DBNull || t.Columns[c].DataType != typeof(string) ? v : Convert.ToString(v, CultureInfo.CurrentCulture);
                }
                t.Rows.Add(vals);
            }
            t.AcceptChanges();
            return t;
        }

        public override DataTable Query(string sql, IList<object> args)
        {
            var m = SelectAll.Match(sql ?? "");
            if (!m.Success)
                throw new NotSupportedException("The workbook stand-in reads whole sheets only (SELECT * FROM [Sheet$]): " + sql);
            string name = m.Groups["n"].Value;
            DataTable t;
            if (!name.EndsWith("$") || !_sheets.TryGetValue(name.Substring(0, name.Length - 1), out t))
                throw new StandInException("The Microsoft Office Access database engine could not find the object '" + name + "'.");
            return t.Copy();
        }

        public override int Execute(string sql, IList<object> args)
        {
            throw new StandInException("Operation must use an updateable query.");
        }

        public override DataTable Tables(object[] restrictions)
        {
            var t = NewTablesSchema();
            foreach (string sheet in _order.OrderBy(s => s, StringComparer.OrdinalIgnoreCase))
            {
                // Names with other than letters, digits and underscores come back quoted.
                string name = sheet.All(ch => char.IsLetterOrDigit(ch) || ch == '_') ? sheet + "$" : "'" + sheet + "$'";
                var row = new object[] { DBNull.Value, DBNull.Value, name, "TABLE", DBNull.Value, DBNull.Value, DBNull.Value };
                if (SqliteStore.Matches(restrictions, row)) t.Rows.Add(row);
            }
            return t;
        }

        public override void Dispose() { _sheets.Clear(); }
    }
}
