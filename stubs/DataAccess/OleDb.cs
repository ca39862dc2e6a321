// Stand-in for System.Data.OleDb, which Mono lacks (its classes throw, even from a finalizer).
// Compiled into each C# part that uses OLE DB (a class in the part's own sources wins over the
// framework's of the same name), with a ProjectReference to stubs/DataAccess/DataAccessStandIn.csproj,
// whose classes do the work: Jet/ACE databases and Oracle schemas as SQLite files, Excel
// workbooks read with ExcelDataReader (see Engine.cs). Only the members the callers use.
namespace System.Data.OleDb
{
    using System.Data.Common;
    using DataAccessStandIn;

    /// <summary>
    /// Only Integer and VarWChar of System.Data.OleDb's OleDbType members are defined here, with
    /// the same values as there.
    /// </summary>
    internal enum OleDbType
    {
        Integer = 3,
        VarWChar = 202,
    }

    internal static class OleDbSchemaGuid
    {
        public static readonly Guid Tables = new Guid("c8b52229-5cf3-11ce-ade5-00aa0044773d");
    }

    internal sealed class OleDbConnection : StandInConnection
    {
        public OleDbConnection() { }
        public OleDbConnection(string connectionString) : base(connectionString) { }

        protected override StandInCommand NewCommand() { return new OleDbCommand(); }
        protected override StandInTransaction NewTransaction() { return new OleDbTransaction(); }

        public new OleDbCommand CreateCommand() { return (OleDbCommand)base.CreateCommand(); }
        public new OleDbTransaction BeginTransaction() { return (OleDbTransaction)base.BeginTransaction(); }

        public DataTable GetOleDbSchemaTable(Guid schema, object[] restrictions)
        {
            // Any other schema GUID throws here, where System.Data.OleDb's GetOleDbSchemaTable
            // also answers other schemas, such as columns or indexes.
            if (schema != OleDbSchemaGuid.Tables) throw new NotSupportedException("Only OleDbSchemaGuid.Tables is supported by this stand-in.");
            return GetTablesSchema(restrictions);
        }
    }

    internal sealed class OleDbTransaction : StandInTransaction
    {
    }

    internal sealed class OleDbCommand : StandInCommand
    {
        public OleDbCommand() { }
        public OleDbCommand(string cmdText) { CommandText = cmdText; }
        public OleDbCommand(string cmdText, OleDbConnection connection) { CommandText = cmdText; Connection = connection; }

        protected override StandInParameterCollection NewParameterCollection() { return new OleDbParameterCollection(); }
        protected override StandInParameter NewParameter() { return new OleDbParameter(); }
        protected override StandInDataReader NewReader(DataTable result, int recordsAffected, StandInConnection closeWith)
        {
            return new OleDbDataReader(result, recordsAffected, closeWith);
        }

        public new OleDbConnection Connection { get { return (OleDbConnection)DbConnection; } set { DbConnection = value; } }
        public new OleDbTransaction Transaction { get { return (OleDbTransaction)DbTransaction; } set { DbTransaction = value; } }
        public new OleDbParameterCollection Parameters { get { return (OleDbParameterCollection)DbParameterCollection; } }
        public new OleDbDataReader ExecuteReader() { return (OleDbDataReader)base.ExecuteReader(); }
    }

    internal sealed class OleDbDataReader : StandInDataReader
    {
        internal OleDbDataReader(DataTable result, int recordsAffected, StandInConnection closeWith)
            : base(result, recordsAffected, closeWith) { }
    }

    internal sealed class OleDbParameter : StandInParameter
    {
        OleDbType _type = OleDbType.VarWChar;

        public OleDbParameter() { }
        public OleDbParameter(string name, OleDbType dataType) { ParameterName = name; OleDbType = dataType; }
        /// <summary>
        /// OleDbType stays VarWChar here whatever the value is, where System.Data.OleDb infers the
        /// OleDbType from the value's type.
        /// </summary>
        public OleDbParameter(string name, object value) { ParameterName = name; Value = value; }

        public OleDbType OleDbType
        {
            get { return _type; }
            // Every type but Integer gives DbType.String here, where System.Data.OleDb gives each
            // OleDbType its own DbType.
            set { _type = value; DbType = value == OleDbType.Integer ? DbType.Int32 : DbType.String; }
        }
    }

    internal sealed class OleDbParameterCollection : StandInParameterCollection
    {
        public OleDbParameter Add(OleDbParameter value) { base.Add(value); return value; }
        public OleDbParameter Add(string parameterName, OleDbType oleDbType) { return Add(new OleDbParameter(parameterName, oleDbType)); }
        public OleDbParameter AddWithValue(string parameterName, object value) { return Add(new OleDbParameter(parameterName, value)); }
    }

    internal sealed class OleDbDataAdapter : StandInDataAdapter
    {
        public OleDbDataAdapter(string selectCommandText, OleDbConnection selectConnection)
        {
            SelectCommand = new OleDbCommand(selectCommandText, selectConnection);
        }
        public OleDbDataAdapter(string selectCommandText, string selectConnectionString)
        {
            SelectCommand = new OleDbCommand(selectCommandText, new OleDbConnection(selectConnectionString));
        }

        public new OleDbCommand SelectCommand { get { return (OleDbCommand)base.SelectCommand; } set { base.SelectCommand = value; } }
    }

    internal sealed class OleDbConnectionStringBuilder : DbConnectionStringBuilder
    {
        string Get(string key)
        {
            object v;
            return TryGetValue(key, out v) ? Convert.ToString(v) : "";
        }

        public string Provider { get { return Get("Provider"); } set { this["Provider"] = value; } }
        public string DataSource { get { return Get("Data Source"); } set { this["Data Source"] = value; } }
    }
}
