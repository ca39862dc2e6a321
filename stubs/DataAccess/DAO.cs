// Stand-in for DAO (the Access engine's Data Access Objects, a COM library that Mono lacks), with
// only what 002 Form1.21 calls: DBEngine.Workspaces(0).OpenDatabase(path), Database.TableDefs(name),
// TableDef.Indexes (Count, Item, Append), TableDef.CreateIndex, Index.CreateField, Index.Fields.Append,
// Database.Close. The database is the SQLite file that stands in for the .mdb (see Engine.cs);
// appending an index creates it there.
namespace DAO
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Reflection;
    using DataAccessStandIn;
    using Mono.Data.Sqlite;

    public class DBEngine
    {
        public Workspaces Workspaces { get; } = new Workspaces();
    }

    public class Workspaces
    {
        readonly Workspace _default = new Workspace();

        public Workspace this[object Item]
        {
            get
            {
                if (Convert.ToInt32(Item) != 0) throw new IndexOutOfRangeException("Item not found in this collection.");
                return _default;
            }
        }
    }

    public class Workspace
    {
        /// <summary>
        /// Options, ReadOnly and Connect are ignored here, so the file opens read-write, while DAO
        /// honours exclusive and read-only opening.
        /// </summary>
        public Database OpenDatabase(string Name, object Options = null, object ReadOnly = null, object Connect = null)
        {
            string file = PathMap.Local(Name);
            if (string.IsNullOrEmpty(file) || !System.IO.File.Exists(file))
                throw new System.IO.FileNotFoundException("Could not find file '" + Name + "'.", Name);
            var cn = new SqliteConnection("Data Source=" + file + ";FailIfMissing=True");
            cn.Open();
            return new Database(cn);
        }
    }

    public class Database
    {
        internal SqliteConnection Connection;
        internal Database(SqliteConnection cn) { Connection = cn; TableDefs = new TableDefs(this); }

        public TableDefs TableDefs { get; private set; }

        public void Close()
        {
            if (Connection != null) Connection.Dispose();
            Connection = null;
        }

        internal List<string> Query(string sql, string arg)
        {
            if (Connection == null) throw new InvalidOperationException("Object invalid or no longer set.");
            using (var cmd = Connection.CreateCommand())
            {
                cmd.CommandText = sql;
                cmd.Parameters.Add(new SqliteParameter("@p0", arg));
                var list = new List<string>();
                using (var r = cmd.ExecuteReader())
                    while (r.Read()) list.Add(r.GetString(0));
                return list;
            }
        }
    }

    public class TableDefs
    {
        readonly Database _db;
        internal TableDefs(Database db) { _db = db; }

        public TableDef this[object Item]
        {
            get
            {
                // An item is always taken as a name, so TableDefs(0) looks for a table called "0",
                // unlike DAO, which also takes an ordinal.
                string name = _db.Query("select name from sqlite_master where type = 'table' and name = @p0 collate nocase", Convert.ToString(Item)).FirstOrDefault();
                if (name == null) throw new IndexOutOfRangeException("Item not found in this collection.");
                return new TableDef(_db, name);
            }
        }
    }

    public class TableDef
    {
        internal readonly Database Db;
        internal TableDef(Database db, string name) { Db = db; Name = name; Indexes = new Indexes(this); }

        public string Name { get; private set; }
        public Indexes Indexes { get; private set; }

        public Index CreateIndex(object Name = null) { return new Index(Convert.ToString(Name)); }
    }

    public class Indexes
    {
        readonly TableDef _table;
        internal Indexes(TableDef table) { _table = table; }

        List<string> Names
        {
            get { return _table.Db.Query("select name from pragma_index_list(@p0) order by seq desc", _table.Name); }
        }

        public int Count { get { return Names.Count; } }

        public Index this[object Item]
        {
            get
            {
                var names = Names;
                // Only an ordinal works here; DAO's Indexes also accepts an index name.
                int i = Convert.ToInt32(Item);
                if (i < 0 || i >= names.Count) throw new IndexOutOfRangeException("Item not found in this collection.");
                // The Index given back has an empty Fields list, whereas DAO lists an existing
                // index's fields.
                return new Index(names[i]);
            }
        }

        /// <summary>Creates the index on the table.</summary>
        public void Append(object Object)
        {
            var index = (Index)Object;
            if (index.Fields.Names.Count == 0) throw new InvalidOperationException("No field defined -- cannot append Index.");
            using (var cmd = _table.Db.Connection.CreateCommand())
            {
                cmd.CommandText = "CREATE INDEX " + SqliteStore.Quote(index.Name) + " ON " + SqliteStore.Quote(_table.Name)
                    + " (" + string.Join(", ", index.Fields.Names.Select(SqliteStore.Quote)) + ")";
                cmd.ExecuteNonQuery();
            }
        }
    }

    public class Index
    {
        internal Index(string name) { Name = name; Fields = new IndexFields(); }

        public string Name { get; set; }
        public IndexFields Fields { get; private set; }

        public Field CreateField(object Name = null, object Type = null, object Size = null) { return new Field { Name = Convert.ToString(Name) }; }
    }

    public class IndexFields
    {
        internal readonly List<string> Names = new List<string>();
        public void Append(object Object) { Names.Add(((Field)Object).Name); }
    }

    public class Field
    {
        public string Name { get; set; }
    }
}
