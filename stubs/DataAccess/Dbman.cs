// Stand-in for the maker's OLE DB provider for its DBMAN database (OledbprovForDBMAN), which 008
// opens through ADODB to read the DRS dBase tables. A table is named after its file, the dot
// written as two underscores (kusuri__dbf is kusuri.dbf); the file is found as the DBF engine
// finds it (stubs/Pantb: file.tbl of the working folder, else the working folder). Each table a
// query names is read, without its deleted records, into an in-memory SQLite database, and the
// query runs there: text fields without their trailing blanks, binary fields as numbers (so that
// KU_ID <> 0x96 compares them) shown as "0x" and their bytes, numbers as numbers. Read only.
namespace DataAccessStandIn
{
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Globalization;
    using System.IO;
    using System.Linq;
    using System.Text.RegularExpressions;
    using PantbLib;

    public sealed class DbmanStore : Store
    {
        static readonly Regex TableName = new Regex(@"\b([A-Za-z0-9_$]+?)__([A-Za-z0-9]+)\b");
        readonly SqliteStore _db = new SqliteStore(":memory:", SqlDialect.Dbman, "");

        public override DataTable Query(string sql, IList<object> args)
        {
            foreach (Match m in TableName.Matches(sql ?? ""))
                if (!_db.HasTable(m.Value)) Load(m.Value, m.Groups[1].Value + "." + m.Groups[2].Value);
            return _db.Query(sql, args);
        }

        void Load(string table, string file)
        {
            string path = new PantbEngine().GetFullPathFilename(file);
            if (!File.Exists(path)) throw new StandInException("Table '" + table + "' does not exist (" + path + ").");
            var dbf = DbfTable.Open(path);
            try
            {
                var columns = dbf.Fields.Select(f => SqliteStore.Quote(f.Name) + " " + ColumnType(f));
                var rows = new List<object[]>();
                for (int recno = 1; recno <= dbf.RecordCount; recno++)
                {
                    if (dbf.IsDeleted(recno)) continue;
                    byte[] rec = dbf.Read(recno);
                    rows.Add(dbf.Fields.Select(f => Value(dbf, f, rec)).ToArray());
                }
                _db.AddTable(table, columns, rows);
            }
            finally
            {
                dbf.Release();
            }
        }

        static string ColumnType(DbfField f)
        {
            switch (f.Type)
            {
                case 'B': return f.Length <= 7 ? "DBFBINARY(" + f.Length + ")" : "TEXT";
                case 'I': return "INTEGER";
                case 'N':
                case 'F': return f.Decimals > 0 ? "REAL" : "INTEGER";
                default: return "TEXT";
            }
        }

        static object Value(DbfTable dbf, DbfField f, byte[] rec)
        {
            string v = dbf.Value(f, rec);
            switch (f.Type)
            {
                case 'B':
                    return f.Length <= 7 ? (object)long.Parse(v.Substring(2), NumberStyles.HexNumber) : v;
                case 'I':
                    return dbf.Number(f, rec);
                case 'N':
                case 'F':
                    double d;
                    if (!double.TryParse(v, NumberStyles.Float, CultureInfo.InvariantCulture, out d)) return DBNull.Value;
                    return f.Decimals > 0 ? (object)d : (long)d;
                default:
                    return v.TrimEnd(' ', '\0');
            }
        }

        public override int Execute(string sql, IList<object> args)
        {
            throw new StandInException("The DBMAN provider stand-in reads only.");
        }

        public override DataTable Tables(object[] restrictions)
        {
            throw new NotSupportedException("The DBMAN provider stand-in lists no tables.");
        }

        public override void Dispose() { _db.Dispose(); }
    }
}
