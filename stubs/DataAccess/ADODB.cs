// Stand-in for ADODB (Microsoft ActiveX Data Objects), the COM library that Mono lacks, with only
// the members its callers use: 002 reaches Connection and Recordset through CreateObject
// ("ADODB.Connection", "ADODB.Recordset"; late bound) on Taio.mdb, 008 uses them early bound.
// A connection opens the same stores as the OLE DB stand-in (Engine.cs): an Access database is a
// SQLite file at its path. A recordset reads its rows at Open; Update, AddNew and Delete write the
// current row back to the table named after FROM at once (the lock types the callers use).
namespace ADODB
{
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Linq;
    using System.Reflection;
    using System.Runtime.InteropServices;
    using System.Text.RegularExpressions;
    using DataAccessStandIn;

    /// <summary>
    /// Stands in for ADO's Connection, Recordset, Fields and Field over the stores of Engine.cs. A
    /// Connection opens one store. A Recordset reads every row of its SELECT at Open; when the FROM
    /// table can be found, it also reads each row's hidden rowid. It holds field edits per record
    /// and writes the row back to that table when the record is left, updated, added or deleted.
    /// </summary>
    public enum CursorTypeEnum
    {
        adOpenUnspecified = -1,
        adOpenStatic = 3,
    }

    public enum LockTypeEnum
    {
        adLockUnspecified = -1,
        adLockPessimistic = 2,
        adLockOptimistic = 3,
    }

    public enum CursorLocationEnum
    {
        adUseServer = 2,
    }

    /// <summary>An ADO error, worded as ADO words it.</summary>
    public class AdoException : COMException
    {
        public AdoException(string message) : base(message) { }
    }

    [ProgId("ADODB.Connection")]
    public class Connection
    {
        Store _store;

        /// <summary>
        /// CursorLocation is only stored here, whereas in ADO adUseClient changes how the recordset
        /// is cursored; every recordset here is the same in-memory snapshot.
        /// </summary>
        public CursorLocationEnum CursorLocation { get; set; } = CursorLocationEnum.adUseServer;

        internal Store Store
        {
            get
            {
                if (_store == null) throw new AdoException("Operation is not allowed when the object is closed.");
                return _store;
            }
        }

        /// <summary>
        /// UserID, Password and Options are ignored here, whereas ADO passes the user and password
        /// to the provider.
        /// </summary>
        public void Open(string ConnectionString = "", string UserID = "", string Password = "", int Options = -1)
        {
            if (_store != null) throw new AdoException("Operation is not allowed when the object is open.");
            _store = Store.Open(ConnectionInfo.Parse(ConnectionString));
        }

        public void Close()
        {
            if (_store == null) throw new AdoException("Operation is not allowed when the object is closed.");
            _store.Dispose();
            _store = null;
        }

        /// <summary>Runs a statement; a query comes back as an open recordset, anything else as a
        /// closed one.</summary>
        public Recordset Execute(string CommandText)
        {
            var rs = new Recordset();
            if (Regex.IsMatch(CommandText ?? "", @"^\s*\(?\s*select\b", RegexOptions.IgnoreCase))
                rs.Open(CommandText, this);
            else
                Store.Execute(CommandText, null);
            return rs;
        }

        public int BeginTrans()
        {
            Store.Begin();
            return 1;
        }

        public void CommitTrans() { Store.Commit(); }
    }

    [ProgId("ADODB.Recordset")]
    public class Recordset
    {
        const string RowId = "__standin_rowid__";
        static readonly Regex FromTable = new Regex(@"\bFROM\s+(\[[^\]]+\]|[^\s;,()\[\]]+)", RegexOptions.IgnoreCase);
        static readonly Regex LeadingSelect = new Regex(@"^\s*SELECT\s", RegexOptions.IgnoreCase);

        Connection _cn;
        DataTable _rows;
        string _table;
        int _pos;
        bool _adding;
        readonly Dictionary<string, object> _edits = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
        readonly HashSet<DataRow> _deleted = new HashSet<DataRow>();
        Fields _fields;

        public object Source { get; set; }
        public CursorTypeEnum CursorType { get; set; } = CursorTypeEnum.adOpenUnspecified;
        public LockTypeEnum LockType { get; set; } = LockTypeEnum.adLockUnspecified;
        public object ActiveConnection { get; set; }

        /// <summary>
        /// CursorType and Options do not change how rows are read here. Source is taken only as SQL
        /// text, whereas ADO can also open a table name or a Command object.
        /// </summary>
        public void Open(object Source = null, object ActiveConnection = null,
            CursorTypeEnum CursorType = CursorTypeEnum.adOpenUnspecified, LockTypeEnum LockType = LockTypeEnum.adLockUnspecified, int Options = -1)
        {
            if (_rows != null) throw new AdoException("Operation is not allowed when the object is open.");
            if (Source != null) this.Source = Source;
            if (ActiveConnection != null) this.ActiveConnection = ActiveConnection;
            if (CursorType != CursorTypeEnum.adOpenUnspecified) this.CursorType = CursorType;
            if (LockType != LockTypeEnum.adLockUnspecified) this.LockType = LockType;
            _cn = this.ActiveConnection as Connection;
            if (_cn == null) throw new AdoException("The connection cannot be used to perform this operation. It is either closed or invalid in this context.");
            string sql = Convert.ToString(this.Source);
            var store = _cn.Store;
            var m = FromTable.Match(sql);
            _table = null;
            if (store is SqliteStore && m.Success && LeadingSelect.IsMatch(sql))
            {
                // Each row carries its rowid, so that it can be written back.
                string table = m.Groups[1].Value;
                try
                {
                    _rows = store.Query(LeadingSelect.Replace(sql, "SELECT " + table + ".rowid AS " + RowId + ", ", 1), null);
                    _table = table.Trim('[', ']');
                }
                catch (Exception) { _rows = null; }
            }
            if (_rows == null) _rows = store.Query(sql, null);
            _pos = 0;
            _adding = false;
            _edits.Clear();
            _deleted.Clear();
            _fields = new Fields(this);
        }

        public void Close()
        {
            Live();
            _rows = null;
            _fields = null;
            _cn = null;
        }

        DataTable Live()
        {
            if (_rows == null) throw new AdoException("Operation is not allowed when the object is closed.");
            return _rows;
        }

        public bool BOF { get { return Live().Rows.Count == 0 || _pos < 0; } }
        public bool EOF { get { return Live().Rows.Count == 0 || _pos >= _rows.Rows.Count; } }

        public Fields Fields
        {
            get
            {
                Live();
                return _fields;
            }
        }

        internal IEnumerable<string> Names
        {
            get { return Live().Columns.Cast<DataColumn>().Select(c => c.ColumnName).Where(n => n != RowId); }
        }

        DataRow Current
        {
            get
            {
                if (BOF || EOF) throw new AdoException("Either BOF or EOF is True, or the current record has been deleted. Requested operation requires a current record.");
                var row = _rows.Rows[_pos];
                if (_deleted.Contains(row)) throw new AdoException("Either BOF or EOF is True, or the current record has been deleted. Requested operation requires a current record.");
                return row;
            }
        }

        internal object GetValue(string name)
        {
            object v;
            if (_edits.TryGetValue(name, out v)) return v;
            return Current[name];
        }

        internal void SetValue(string name, object value)
        {
            _ = Current;
            if (_table == null || LockType == LockTypeEnum.adLockUnspecified)
                throw new AdoException("Current Recordset does not support updating. This may be a limitation of the provider, or of the selected locktype.");
            _edits[name] = value ?? DBNull.Value;
        }

        public void MoveFirst()
        {
            Settle();
            _pos = 0;
        }

        public void MoveNext()
        {
            if (EOF) throw new AdoException("Either BOF or EOF is True, or the current record has been deleted. Requested operation requires a current record.");
            Settle();
            _pos++;
        }

        /// <summary>Leaving a record with changes saves them, as ADO does.</summary>
        void Settle()
        {
            if (_adding || _edits.Count > 0) Update();
        }

        public void AddNew()
        {
            Live();
            if (_table == null || LockType == LockTypeEnum.adLockUnspecified)
                throw new AdoException("Current Recordset does not support updating. This may be a limitation of the provider, or of the selected locktype.");
            Settle();
            _rows.Rows.Add(_rows.NewRow());
            _pos = _rows.Rows.Count - 1;
            _adding = true;
        }

        /// <summary>
        /// Update writes the row to the table at once for every lock type, whereas ADO with
        /// adLockBatchOptimistic holds changes until UpdateBatch.
        /// </summary>
        public void Update()
        {
            var row = Current;
            var store = (SqliteStore)_cn.Store;
            var values = _edits.Select(e => new KeyValuePair<string, object>(
                _rows.Columns[e.Key].ColumnName, SqliteStore.ForColumn(e.Value, _rows.Columns[e.Key].DataType))).ToList();
            if (_adding)
            {
                row[RowId] = store.InsertRow(_table, values);
                _adding = false;
            }
            else if (values.Count > 0)
            {
                store.UpdateRow(_table, Convert.ToInt64(row[RowId]), values);
            }
            foreach (var e in _edits)
                row[e.Key] = e.Value is DBNull ? DBNull.Value : Coerce(e.Value, _rows.Columns[e.Key].DataType);
            _edits.Clear();
        }

        static object Coerce(object v, Type type)
        {
            try { return type == typeof(object) ? v : Convert.ChangeType(v, type); }
            catch (Exception) { return DBNull.Value; }
        }

        public void Delete()
        {
            var row = Current;
            if (_table == null || LockType == LockTypeEnum.adLockUnspecified)
                throw new AdoException("Current Recordset does not support updating. This may be a limitation of the provider, or of the selected locktype.");
            _edits.Clear();
            if (_adding) _adding = false;
            else ((SqliteStore)_cn.Store).DeleteRow(_table, Convert.ToInt64(row[RowId]));
            _deleted.Add(row);
        }

        /// <summary>Changes are written as they are made, so this only saves a pending edit.</summary>
        public void UpdateBatch()
        {
            Live();
            if (!BOF && !EOF && !_deleted.Contains(_rows.Rows[_pos])) Settle();
        }
    }

    public class Fields
    {
        readonly Recordset _rs;
        internal Fields(Recordset rs) { _rs = rs; }

        public int Count { get { return _rs.Names.Count(); } }

        /// <summary>A field by name or ordinal. Setting it sets the field's value, as ADO's default
        /// member does (rs.Fields("X") = v in late-bound Visual Basic).</summary>
        public Field this[object Index]
        {
            get
            {
                var names = _rs.Names.ToList();
                string name = null;
                if (Index is string) name = names.FirstOrDefault(n => string.Equals(n, (string)Index, StringComparison.OrdinalIgnoreCase));
                else if (Index != null)
                {
                    int i = Convert.ToInt32(Index);
                    if (i >= 0 && i < names.Count) name = names[i];
                }
                if (name == null) throw new AdoException("Item cannot be found in the collection corresponding to the requested name or ordinal.");
                return new Field(_rs, name);
            }
            set
            {
                this[Index].Value = value == null ? DBNull.Value : value.Value;
            }
        }
    }

    /// <summary>One field of the current record. Its default member is Value, so late-bound
    /// Visual Basic compares and assigns it as a value.</summary>
    [DefaultMember("Value")]
    public class Field
    {
        readonly Recordset _rs;
        readonly object _detached;

        internal Field(Recordset rs, string name) { _rs = rs; Name = name; }
        Field(object value) { _detached = value; }

        public string Name { get; private set; }

        public object Value
        {
            get { return _rs == null ? _detached : _rs.GetValue(Name); }
            set { _rs.SetValue(Name, value); }
        }

        public override string ToString() { return Convert.ToString(Value); }

        // A value assigned through Fields(...) in late-bound Visual Basic arrives as a Field.
        public static implicit operator Field(string v) { return new Field((object)v ?? DBNull.Value); }
        public static implicit operator Field(int v) { return new Field(v); }
        public static implicit operator Field(long v) { return new Field(v); }
        public static implicit operator Field(short v) { return new Field(v); }
        public static implicit operator Field(double v) { return new Field(v); }
        public static implicit operator Field(decimal v) { return new Field(v); }
        public static implicit operator Field(bool v) { return new Field(v); }
        public static implicit operator Field(DateTime v) { return new Field(v); }

        // Late-bound comparisons (rs.Fields("STATUS") = 1) compare the value.
        public static bool operator ==(Field f, object v)
        {
            return Microsoft.VisualBasic.CompilerServices.Operators.ConditionalCompareObjectEqual(
                (object)f == null ? null : f.Value, v is Field ? ((Field)v).Value : v, false);
        }

        public static bool operator !=(Field f, object v) { return !(f == v); }
        public override bool Equals(object obj) { return ReferenceEquals(this, obj); }
        public override int GetHashCode() { return base.GetHashCode(); }
    }
}
