// Stand-in for the SQL of the Access (Jet) engine and of the Oracle server: turns the forms that
// the callers' own statements use into SQLite's, and registers the functions they call.
//   Both:   "?" parameters, bound by position (OLE DB ignores the parameter names).
//   Jet:    "text" and #date# literals; left(); ALTER TABLE ... ADD [COLUMN] c COUNTER ... PRIMARY KEY.
//   Oracle: NVL, TO_NUMBER, SYSDATE; UPDATE t A SET A.c = ...; TRUNCATE TABLE;
//           ALTER TABLE t ADD CONSTRAINT k PRIMARY KEY (cols).
//   DBMAN:  as it stands (the DBF tables are loaded as they are named, see Dbman.cs).
namespace DataAccessStandIn
{
    using System;
    using System.Collections.Generic;
    using System.Globalization;
    using System.Text;
    using System.Text.RegularExpressions;
    using Mono.Data.Sqlite;

    public sealed class SqlDialect
    {
        public static readonly SqlDialect Jet = new SqlDialect('J');
        public static readonly SqlDialect Oracle = new SqlDialect('O');
        public static readonly SqlDialect Dbman = new SqlDialect('D');

        readonly bool _jet, _oracle;
        SqlDialect(char kind) { _jet = kind == 'J'; _oracle = kind == 'O'; }

        /// <summary>The statement in SQLite's words, its "?" markers named @p0, @p1, ... in order.
        /// Literals are set aside first, so that no rewrite reaches into them.</summary>
        public string Translate(string sql, out int markers)
        {
            var literals = new List<string>();
            var masked = new StringBuilder();
            markers = 0;
            string s = sql ?? "";
            for (int i = 0; i < s.Length; i++)
            {
                char c = s[i];
                if (c == '\'' || c == '"' || (c == '[' && _jet) || (c == '#' && _jet && IsDate(s, i)))
                {
                    char close = c == '[' ? ']' : c;
                    int j = i + 1;
                    var text = new StringBuilder();
                    while (j < s.Length)
                    {
                        if (s[j] == close)
                        {
                            if (close != ']' && close != '#' && j + 1 < s.Length && s[j + 1] == close) { text.Append(close); j += 2; continue; }
                            break;
                        }
                        text.Append(s[j++]);
                    }
                    string lit;
                    if (c == '#') lit = "'" + JetDate(text.ToString()) + "'";
                    else if (c == '"' && _jet) lit = "'" + text.ToString().Replace("'", "''") + "'";
                    else lit = s.Substring(i, Math.Min(j, s.Length - 1) - i + 1);
                    masked.Append('\u0001').Append(literals.Count).Append('\u0002');
                    literals.Add(lit);
                    i = j;
                }
                else if (c == '?')
                {
                    masked.Append("@p").Append(markers++);
                }
                else masked.Append(c);
            }
            string t = masked.ToString();
            t = _jet ? JetForms(t) : _oracle ? OracleForms(t) : t;
            return Regex.Replace(t, "\u0001(\\d+)\u0002", m => literals[int.Parse(m.Groups[1].Value)]);
        }

        static bool IsDate(string s, int i)
        {
            int j = s.IndexOf('#', i + 1);
            DateTime d;
            return j > i && TryJetDate(s.Substring(i + 1, j - i - 1), out d);
        }

        static readonly string[] JetDateFormats = {
            "yyyy/M/d", "yyyy/M/d H:m:s", "yyyy-M-d", "yyyy-M-d H:m:s", "M/d/yyyy", "M/d/yyyy H:m:s", "M/d/yy", "H:m:s" };

        static bool TryJetDate(string text, out DateTime d)
        {
            return DateTime.TryParseExact(text.Trim(), JetDateFormats, CultureInfo.InvariantCulture, DateTimeStyles.None, out d);
        }

        /// <summary>A date as Mono.Data.Sqlite writes DateTime parameters, so that both compare alike.</summary>
        static string JetDate(string text)
        {
            DateTime d;
            TryJetDate(text, out d);
            return d.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture);
        }

        static string JetForms(string t)
        {
            return Regex.Replace(t, @"\bleft\s*\(", "JET_LEFT(", RegexOptions.IgnoreCase);
        }

        static readonly Regex UpdateAlias = new Regex(@"^\s*UPDATE\s+(\S+)\s+(?!SET\b)(\w+)\s+SET\s", RegexOptions.IgnoreCase);
        static readonly Regex AddPrimaryKey = new Regex(
            @"^\s*ALTER\s+TABLE\s+(\S+)\s+ADD\s+CONSTRAINT\s+(\S+)\s+PRIMARY\s+KEY\s*\(([^)]*)\)\s*$", RegexOptions.IgnoreCase);

        static string OracleForms(string t)
        {
            var m = UpdateAlias.Match(t);
            if (m.Success)
            {
                string alias = m.Groups[2].Value;
                // SQLite names the alias with AS, and takes the columns after SET unqualified.
                t = "UPDATE " + m.Groups[1].Value + " AS " + alias + " SET " + t.Substring(m.Length);
                t = Regex.Replace(t, @"(\bSET\s+|,\s*)" + Regex.Escape(alias) + @"\.(\w+\s*=)", "$1$2", RegexOptions.IgnoreCase);
            }
            t = Regex.Replace(t, @"^\s*TRUNCATE\s+TABLE\s+", "DELETE FROM ", RegexOptions.IgnoreCase);
            m = AddPrimaryKey.Match(t);
            if (m.Success)
                t = "CREATE UNIQUE INDEX " + m.Groups[2].Value + " ON " + m.Groups[1].Value + " (" + m.Groups[3].Value + ")";
            return Regex.Replace(t, @"\bSYSDATE\b", "datetime('now', 'localtime')", RegexOptions.IgnoreCase);
        }

        public sealed class Rebuild
        {
            public string Table;
            public string Column;
        }

        static readonly Regex AddCounter = new Regex(
            @"^\s*ALTER\s+TABLE\s+(\[[^\]]+\]|\S+)\s+ADD\s+(?:COLUMN\s+)?(\[[^\]]+\]|\S+)\s+(?:COUNTER|AUTOINCREMENT)(?:\s*\(\s*\d+\s*,\s*\d+\s*\))?(?:\s+CONSTRAINT\s+\S+)?\s+PRIMARY\s+KEY\s*;?\s*$",
            RegexOptions.IgnoreCase);

        /// <summary>The Jet statement that adds a numbered key column, which SQLite can only do by
        /// building the table anew; null for any other statement.</summary>
        public Rebuild TableRebuild(string sql)
        {
            if (!_jet) return null;
            var m = AddCounter.Match(sql ?? "");
            if (!m.Success) return null;
            return new Rebuild { Table = m.Groups[1].Value.Trim('[', ']'), Column = m.Groups[2].Value.Trim('[', ']') };
        }

        static readonly Dictionary<string, Type> JetTypes = Types(
            "COUNTER AUTOINCREMENT LONG INTEGER INT INT4 IDENTITY", typeof(int),
            "SHORT SMALLINT INT2", typeof(short),
            "BYTE TINYINT", typeof(byte),
            "SINGLE REAL FLOAT4 IEEESINGLE", typeof(float),
            "DOUBLE FLOAT FLOAT8 NUMBER IEEEDOUBLE", typeof(double),
            "CURRENCY MONEY DECIMAL NUMERIC", typeof(decimal),
            "DATE DATETIME TIME TIMESTAMP", typeof(DateTime),
            "BIT YESNO LOGICAL LOGICAL1 BOOLEAN", typeof(bool),
            "TEXT VARCHAR CHAR CHARACTER MEMO LONGTEXT NOTE NTEXT NVARCHAR NCHAR STRING ALPHANUMERIC", typeof(string),
            "BINARY VARBINARY LONGBINARY OLEOBJECT IMAGE BLOB", typeof(byte[]),
            "GUID UNIQUEIDENTIFIER", typeof(Guid));

        static readonly Dictionary<string, Type> OracleTypes = Types(
            "NUMBER NUMERIC DECIMAL INTEGER INT SMALLINT", typeof(decimal),
            "BINARY_FLOAT", typeof(float),
            "BINARY_DOUBLE FLOAT", typeof(double),
            "VARCHAR2 NVARCHAR2 VARCHAR CHAR NCHAR CLOB NCLOB LONG", typeof(string),
            "DATE TIMESTAMP", typeof(DateTime),
            "RAW BLOB", typeof(byte[]));

        static readonly Dictionary<string, Type> DbmanTypes = Types(
            "TEXT DBFBINARY", typeof(string),
            "INTEGER", typeof(long),
            "REAL", typeof(double));

        static Dictionary<string, Type> Types(params object[] pairs)
        {
            var d = new Dictionary<string, Type>(StringComparer.OrdinalIgnoreCase);
            for (int i = 0; i < pairs.Length; i += 2)
                foreach (string n in ((string)pairs[i]).Split(' ')) d[n] = (Type)pairs[i + 1];
            return d;
        }

        /// <summary>The .NET type the provider gives for a column declared with this type name;
        /// null where the declaration says nothing (an expression).</summary>
        public Type ClrType(string declared)
        {
            if (string.IsNullOrEmpty(declared)) return null;
            string name = declared.Split('(')[0].Trim();
            if (name.Contains(" ")) name = name.Split(' ')[0];
            Type t;
            return (_jet ? JetTypes : _oracle ? OracleTypes : DbmanTypes).TryGetValue(name, out t) ? t : null;
        }
    }

    /// <summary>The Jet and Oracle functions the callers use that SQLite lacks.</summary>
    static class Functions
    {
        static bool _done;

        public static void Register()
        {
            if (_done) return;
            SqliteFunction.RegisterFunction(typeof(JetLeft));
            SqliteFunction.RegisterFunction(typeof(Nvl));
            SqliteFunction.RegisterFunction(typeof(ToNumber));
            _done = true;
        }

        [SqliteFunction(Name = "JET_LEFT", Arguments = 2, FuncType = FunctionType.Scalar)]
        sealed class JetLeft : SqliteFunction
        {
            public override object Invoke(object[] args)
            {
                if (args[0] is DBNull || args[0] == null) return DBNull.Value;
                string s = Convert.ToString(args[0], CultureInfo.InvariantCulture);
                int n = Convert.ToInt32(args[1], CultureInfo.InvariantCulture);
                return s.Length <= n ? s : s.Substring(0, n);
            }
        }

        [SqliteFunction(Name = "NVL", Arguments = 2, FuncType = FunctionType.Scalar)]
        sealed class Nvl : SqliteFunction
        {
            public override object Invoke(object[] args)
            {
                return args[0] is DBNull || args[0] == null ? args[1] : args[0];
            }
        }

        [SqliteFunction(Name = "TO_NUMBER", Arguments = 1, FuncType = FunctionType.Scalar)]
        sealed class ToNumber : SqliteFunction
        {
            public override object Invoke(object[] args)
            {
                if (args[0] is DBNull || args[0] == null) return DBNull.Value;
                if (!(args[0] is string)) return args[0];
                string s = ((string)args[0]).Trim();
                if (s == "") return DBNull.Value;
                long l;
                if (long.TryParse(s, NumberStyles.Integer, CultureInfo.InvariantCulture, out l)) return l;
                double d;
                if (double.TryParse(s, NumberStyles.Float, CultureInfo.InvariantCulture, out d)) return d;
                throw new SqliteException("ORA-01722: invalid number");
            }
        }
    }
}
