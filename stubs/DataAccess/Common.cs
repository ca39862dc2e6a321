// Stand-in for the System.Data.OleDb classes that Mono lacks: the connection, command, reader,
// parameter, transaction and adapter behaviour, once, on System.Data.Common, over the stores of
// Engine.cs. The source layers OleDb.cs (C#) and OleDb.vb (Visual Basic), compiled into each part
// that uses OLE DB, declare the System.Data.OleDb names on top of these classes.
namespace DataAccessStandIn
{
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.Data;
    using System.Data.Common;
    using System.Linq;

    /// <summary>
    /// Implements the ADO.NET base classes over a Store. A connection parses its connection string
    /// when first needed and opens a Store on Open. A transaction marks itself on the connection,
    /// and a command checks that connection and transaction before running its text with the
    /// parameter values by position. A query comes back as a whole DataTable wrapped in a reader,
    /// which can close the connection when it closes itself.
    /// </summary>
    public abstract class StandInConnection : DbConnection
    {
        string _connectionString = "";
        ConnectionInfo _info;
        Store _store;
        internal StandInTransaction Transaction;

        protected StandInConnection() { }
        protected StandInConnection(string connectionString) { ConnectionString = connectionString; }

        /// <summary>Makes a command of the layer's own type (e.g. OleDbCommand).</summary>
        protected abstract StandInCommand NewCommand();
        /// <summary>Makes a transaction of the layer's own type (e.g. OleDbTransaction).</summary>
        protected abstract StandInTransaction NewTransaction();

        public override string ConnectionString
        {
            get { return _connectionString; }
            set
            {
                if (_store != null) throw new InvalidOperationException("Not allowed to change the 'ConnectionString' property. The connection's current state is open.");
                _connectionString = value ?? "";
                _info = null;
            }
        }

        ConnectionInfo Info { get { return _info ?? (_info = ConnectionInfo.Parse(_connectionString)); } }

        public override string Database { get { return ""; } }
        public override string DataSource { get { return Part(i => i.DataSource); } }

        string Part(Func<ConnectionInfo, string> part)
        {
            try { return _connectionString == "" ? "" : part(Info); }
            catch (Exception) { return ""; }
        }
        public override string ServerVersion { get { return Store.ServerVersion; } }
        public override ConnectionState State { get { return _store == null ? ConnectionState.Closed : ConnectionState.Open; } }

        /// <summary>The open store; throws as the provider does on a closed connection.</summary>
        public Store Store
        {
            get
            {
                if (_store == null) throw new InvalidOperationException("The connection is closed. An open connection is required.");
                return _store;
            }
        }

        public override void Open()
        {
            if (_store != null) throw new InvalidOperationException("The connection was not closed. The connection's current state is open.");
            _store = Store.Open(Info);
            OnStateChange(new StateChangeEventArgs(ConnectionState.Closed, ConnectionState.Open));
        }

        public override void Close()
        {
            if (_store == null) return;
            Transaction = null;
            _store.Dispose();
            _store = null;
            OnStateChange(new StateChangeEventArgs(ConnectionState.Open, ConnectionState.Closed));
        }

        public override void ChangeDatabase(string databaseName)
        {
            throw new NotSupportedException("ChangeDatabase is not supported by this provider.");
        }

        protected override DbCommand CreateDbCommand()
        {
            var cmd = NewCommand();
            cmd.Connection = this;
            return cmd;
        }

        protected override DbTransaction BeginDbTransaction(IsolationLevel isolationLevel)
        {
            Store.Begin();
            var tx = NewTransaction();
            tx.Attach(this, isolationLevel);
            Transaction = tx;
            return tx;
        }

        /// <summary>The provider's TABLES schema rowset.</summary>
        protected DataTable GetTablesSchema(object[] restrictions)
        {
            return Store.Tables(restrictions);
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing) Close();
            base.Dispose(disposing);
        }
    }

    public abstract class StandInTransaction : DbTransaction
    {
        StandInConnection _cn;
        IsolationLevel _level;

        /// <summary>
        /// The isolation level is only recorded, since Store.Begin takes none, whereas
        /// OleDbConnection.BeginTransaction asks the provider for that level.
        /// </summary>
        internal void Attach(StandInConnection cn, IsolationLevel level)
        {
            _cn = cn;
            _level = level == IsolationLevel.Unspecified ? IsolationLevel.ReadCommitted : level;
        }

        protected override DbConnection DbConnection { get { return _cn; } }
        public override IsolationLevel IsolationLevel { get { return _level; } }

        StandInConnection Live
        {
            get
            {
                if (_cn == null || _cn.Transaction != this)
                    throw new InvalidOperationException("This OleDbTransaction has completed; it is no longer usable.");
                return _cn;
            }
        }

        public override void Commit()
        {
            var cn = Live;
            cn.Store.Commit();
            cn.Transaction = null;
            _cn = null;
        }

        public override void Rollback()
        {
            var cn = Live;
            cn.Store.Rollback();
            cn.Transaction = null;
            _cn = null;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && _cn != null && _cn.Transaction == this && _cn.State == ConnectionState.Open) Rollback();
            base.Dispose(disposing);
        }
    }

    public abstract class StandInCommand : DbCommand
    {
        StandInConnection _cn;
        StandInTransaction _tx;
        StandInParameterCollection _parameters;
        string _text = "";

        /// <summary>Makes the layer's own parameter collection (e.g. OleDbParameterCollection).</summary>
        protected abstract StandInParameterCollection NewParameterCollection();
        /// <summary>Makes a parameter of the layer's own type.</summary>
        protected abstract StandInParameter NewParameter();
        /// <summary>Wraps a result in the layer's own reader type.</summary>
        protected abstract StandInDataReader NewReader(DataTable result, int recordsAffected, StandInConnection closeWith);

        public override string CommandText { get { return _text; } set { _text = value ?? ""; } }
        /// <summary>
        /// CommandTimeout is stored but never applied here, whereas OleDbCommand passes it to the
        /// provider.
        /// </summary>
        public override int CommandTimeout { get; set; } = 30;
        public override CommandType CommandType { get; set; } = CommandType.Text;
        public override bool DesignTimeVisible { get; set; } = true;
        public override UpdateRowSource UpdatedRowSource { get; set; } = UpdateRowSource.Both;

        protected override DbConnection DbConnection
        {
            get { return _cn; }
            set { _cn = (StandInConnection)value; }
        }

        protected override DbTransaction DbTransaction
        {
            get { return _tx; }
            set { _tx = (StandInTransaction)value; }
        }

        protected override DbParameterCollection DbParameterCollection
        {
            get { return _parameters ?? (_parameters = NewParameterCollection()); }
        }

        protected override DbParameter CreateDbParameter() { return NewParameter(); }
        /// <summary>
        /// Cancel and Prepare do nothing here, whereas OleDbCommand.Prepare prepares the command at
        /// the provider and Cancel asks the provider to stop a running command.
        /// </summary>
        public override void Cancel() { }
        public override void Prepare() { }

        /// <summary>The open store to run on, checked as OLE DB checks a command.</summary>
        Store Ready(string method)
        {
            if (_cn == null) throw new InvalidOperationException(method + ": Connection property has not been initialized.");
            if (_cn.State != ConnectionState.Open) throw new InvalidOperationException(method + " requires an open and available Connection. The connection's current state is closed.");
            if (_cn.Transaction != null && _tx != _cn.Transaction)
                throw new InvalidOperationException(method + " requires the command to have a transaction when the connection assigned to the command is in a pending local transaction.  The Transaction property of the command has not been initialized.");
            if (_text.Trim() == "") throw new InvalidOperationException(method + ": CommandText property has not been initialized");
            // Only CommandType.Text runs here, whereas OleDbCommand also runs StoredProcedure and
            // TableDirect commands.
            if (CommandType != CommandType.Text) throw new NotSupportedException("Only CommandType.Text is supported by this stand-in.");
            return _cn.Store;
        }

        /// <summary>
        /// Only the values pass to the store, in collection order; Direction and DbType are
        /// ignored, so an output parameter never gets a value back, unlike in OleDb.
        /// </summary>
        IList<object> Args()
        {
            return DbParameterCollection.Cast<DbParameter>().Select(p => p.Value).ToList();
        }

        public override int ExecuteNonQuery()
        {
            return Ready("ExecuteNonQuery").Execute(_text, Args());
        }

        public override object ExecuteScalar()
        {
            var t = Ready("ExecuteScalar").Query(_text, Args());
            return t.Rows.Count == 0 || t.Columns.Count == 0 ? null : t.Rows[0][0];
        }

        protected override DbDataReader ExecuteDbDataReader(CommandBehavior behavior)
        {
            var store = Ready("ExecuteReader");
            DataTable t;
            int affected = -1;
            // The whole result is read into a table before the reader is returned, whereas an
            // OleDb reader fetches rows from the provider as it reads.
            if (IsQuery(_text)) t = store.Query(_text, Args());
            else { affected = store.Execute(_text, Args()); t = new DataTable(); }
            return NewReader(t, affected, (behavior & CommandBehavior.CloseConnection) != 0 ? _cn : null);
        }

        static bool IsQuery(string sql)
        {
            string s = sql.TrimStart(' ', '\t', '\r', '\n', '(');
            return s.StartsWith("select", StringComparison.OrdinalIgnoreCase) || s.StartsWith("with", StringComparison.OrdinalIgnoreCase)
                || s.StartsWith("pragma", StringComparison.OrdinalIgnoreCase);
        }
    }

    public abstract class StandInDataReader : DbDataReader
    {
        readonly DataTableReader _r;
        readonly DataTable _table;
        readonly int _affected;
        StandInConnection _closeWith;
        bool _closed;

        protected StandInDataReader(DataTable result, int recordsAffected, StandInConnection closeWith)
        {
            _table = result;
            _r = result.CreateDataReader();
            _affected = recordsAffected;
            _closeWith = closeWith;
        }

        public override void Close()
        {
            if (_closed) return;
            _closed = true;
            _r.Close();
            if (_closeWith != null) { _closeWith.Close(); _closeWith = null; }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing) Close();
            base.Dispose(disposing);
        }

        DataTableReader R
        {
            get
            {
                if (_closed) throw new InvalidOperationException("Invalid attempt to call Read when reader is closed.");
                return _r;
            }
        }

        public override int Depth { get { return 0; } }
        public override int FieldCount { get { return _table.Columns.Count; } }
        public override bool HasRows { get { return _table.Rows.Count > 0; } }
        public override bool IsClosed { get { return _closed; } }
        public override int RecordsAffected { get { return _affected; } }
        public override object this[int ordinal] { get { return R[ordinal]; } }
        public override object this[string name] { get { return R[name]; } }
        public override bool Read() { return R.Read(); }
        /// <summary>
        /// Always false here, so only the first result is seen, whereas an OleDb reader can move to
        /// the next result of a multi-statement command.
        /// </summary>
        public override bool NextResult() { return false; }
        public override bool GetBoolean(int i) { return R.GetBoolean(i); }
        public override byte GetByte(int i) { return R.GetByte(i); }
        public override long GetBytes(int i, long o, byte[] b, int bo, int len) { return R.GetBytes(i, o, b, bo, len); }
        public override char GetChar(int i) { return R.GetChar(i); }
        public override long GetChars(int i, long o, char[] b, int bo, int len) { return R.GetChars(i, o, b, bo, len); }
        public override string GetDataTypeName(int i) { return _table.Columns[i].DataType.Name; }
        public override DateTime GetDateTime(int i) { return R.GetDateTime(i); }
        public override decimal GetDecimal(int i) { return R.GetDecimal(i); }
        public override double GetDouble(int i) { return R.GetDouble(i); }
        public override IEnumerator GetEnumerator() { return ((IEnumerable)R).GetEnumerator(); }
        public override Type GetFieldType(int i) { return _table.Columns[i].DataType; }
        public override float GetFloat(int i) { return R.GetFloat(i); }
        public override Guid GetGuid(int i) { return R.GetGuid(i); }
        public override short GetInt16(int i) { return R.GetInt16(i); }
        public override int GetInt32(int i) { return R.GetInt32(i); }
        public override long GetInt64(int i) { return R.GetInt64(i); }
        public override string GetName(int i) { return _table.Columns[i].ColumnName; }
        public override int GetOrdinal(string name) { return R.GetOrdinal(name); }
        public override DataTable GetSchemaTable() { return R.GetSchemaTable(); }
        public override string GetString(int i) { return R.GetString(i); }
        public override object GetValue(int i) { return R.GetValue(i); }
        public override int GetValues(object[] values) { return R.GetValues(values); }
        public override bool IsDBNull(int i) { return R.IsDBNull(i); }
    }

    public abstract class StandInParameter : DbParameter
    {
        string _name = "";
        object _value;
        DbType _dbType = DbType.String;

        public override DbType DbType { get { return _dbType; } set { _dbType = value; } }
        public override ParameterDirection Direction { get; set; } = ParameterDirection.Input;
        public override bool IsNullable { get; set; }
        public override string ParameterName { get { return _name; } set { _name = value ?? ""; } }
        public override int Size { get; set; }
        public override string SourceColumn { get; set; } = "";
        public override bool SourceColumnNullMapping { get; set; }
        public override DataRowVersion SourceVersion { get; set; } = DataRowVersion.Current;
        public override object Value { get { return _value; } set { _value = value; } }
        public override void ResetDbType() { _dbType = DbType.String; }
    }

    public abstract class StandInParameterCollection : DbParameterCollection
    {
        readonly List<DbParameter> _list = new List<DbParameter>();
        readonly object _sync = new object();

        public override int Count { get { return _list.Count; } }
        public override object SyncRoot { get { return _sync; } }
        public override bool IsFixedSize { get { return false; } }
        public override bool IsReadOnly { get { return false; } }
        public override bool IsSynchronized { get { return false; } }

        public override int Add(object value) { _list.Add((DbParameter)value); return _list.Count - 1; }
        public override void AddRange(Array values) { foreach (object v in values) Add(v); }
        public override void Clear() { _list.Clear(); }
        public override bool Contains(object value) { return _list.Contains((DbParameter)value); }
        public override bool Contains(string value) { return IndexOf(value) >= 0; }
        public override void CopyTo(Array array, int index) { ((ICollection)_list).CopyTo(array, index); }
        public override IEnumerator GetEnumerator() { return _list.GetEnumerator(); }
        public override int IndexOf(object value) { return _list.IndexOf((DbParameter)value); }
        public override int IndexOf(string parameterName) { return _list.FindIndex(p => string.Equals(p.ParameterName, parameterName, StringComparison.OrdinalIgnoreCase)); }
        public override void Insert(int index, object value) { _list.Insert(index, (DbParameter)value); }
        public override void Remove(object value) { _list.Remove((DbParameter)value); }
        public override void RemoveAt(int index) { _list.RemoveAt(index); }
        public override void RemoveAt(string parameterName) { _list.RemoveAt(IndexOf(parameterName)); }
        protected override DbParameter GetParameter(int index) { return _list[index]; }
        protected override DbParameter GetParameter(string parameterName)
        {
            int i = IndexOf(parameterName);
            if (i < 0) throw new IndexOutOfRangeException("An OleDbParameter with ParameterName '" + parameterName + "' is not contained by this OleDbParameterCollection.");
            return _list[i];
        }
        protected override void SetParameter(int index, DbParameter value) { _list[index] = value; }
        protected override void SetParameter(string parameterName, DbParameter value) { _list[IndexOf(parameterName)] = value; }
    }

    /// <summary>DbDataAdapter does the filling; this only stands between it and the layers.</summary>
    public abstract class StandInDataAdapter : DbDataAdapter
    {
    }
}
