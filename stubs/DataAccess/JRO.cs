// Stand-in for JRO (Jet and Replication Objects, a COM library that Mono lacks): only
// JetEngine.CompactDatabase, as 002 Form1.21 calls it to compact Taio.mdb into a new file. The
// databases are the SQLite files that stand in for the .mdb files (see Engine.cs); the copy is
// written with SQLite's VACUUM INTO, which packs it as compacting does.
namespace JRO
{
    using System.IO;
    using DataAccessStandIn;
    using Mono.Data.Sqlite;

    public class JetEngine
    {
        public void CompactDatabase(string SourceConnection, string Destconnection)
        {
            string source = PathMap.Local(ConnectionInfo.Parse(SourceConnection).DataSource);
            string target = PathMap.Local(ConnectionInfo.Parse(Destconnection).DataSource);
            if (string.IsNullOrEmpty(source) || !File.Exists(source))
                throw new FileNotFoundException("Could not find file '" + source + "'.", source);
            if (File.Exists(target)) throw new IOException("Database already exists.");
            using (var cn = new SqliteConnection("Data Source=" + source + ";FailIfMissing=True"))
            {
                cn.Open();
                using (var cmd = cn.CreateCommand())
                {
                    cmd.CommandText = "VACUUM INTO @p0";
                    cmd.Parameters.Add(new SqliteParameter("@p0", target));
                    cmd.ExecuteNonQuery();
                }
            }
        }
    }
}
