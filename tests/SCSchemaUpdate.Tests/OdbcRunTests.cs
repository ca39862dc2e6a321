/*
 * Runs /auto against a real database server started for the test, then reads the resulting tables
 * back through ODBC. DbServer sets ODBCINI for this process and writes a data source named drs.
 * The Drs folder's file.tbl points the tables at odbc\, the sample tables are loaded into the
 * server, and the program gets the same odbc.ini. The shared check compares table lists, field
 * layouts and MDCONT objects, and Dispose stops the server and removes its folder.
 */
using System;
using System.Collections.Generic;
using System.Data.Odbc;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Text;
using Xunit;

namespace SCSchemaUpdate.Tests
{
    // drs.ini [dbman] UseODBC with a database server of this machine, reached over unixODBC and the
    // server's ODBC driver: the tables under odbc\ are in the server (stubs/drs/odbc/drs.sql), and
    // /auto runs the pre-check on t_SCTest, then the update, the renames done by 020 on the server.
    public class OdbcRunTests
    {
        [Fact]
        public void Auto_OnPostgreSql_ChecksFirstThenUpdatesTheServerTablesAndKeepsDatedBackups()
        {
            // This run uses odbcKbn 0 with PostgreSQL, and the catalog query lists only the tables
            // of the public schema.
            using (var server = DbServer.PostgreSql())
                AutoUpdatesTheServerTables(server, 0, "select tablename from pg_tables where schemaname = 'public'");
        }

        [Fact]
        public void Auto_OnMariaDb_ChecksFirstThenUpdatesTheServerTablesAndKeepsDatedBackups()
        {
            using (var server = DbServer.MariaDb())
                AutoUpdatesTheServerTables(server, 2, "SHOW TABLES");
        }

        static void AutoUpdatesTheServerTables(DbServer server, int odbcKbn, string listTables)
        {
            // OdbcDrv, OdbcUID and OdbcPass match the [drs] data source and the drs user that
            // DbServer sets up. ExmdcontSize 255 is the width asserted for MDCONT below.
            string ini = "[dbman]\r\nUseODBC=1\r\nOdbcDrv=drs\r\nOdbcUID=drs\r\nOdbcPass=drs\r\n[scschemaupdate]\r\nodbcKbn=" + odbcKbn + "\r\nExecExmdcont=1\r\nExmdcontSize=255\r\n";
            using (var drs = new Drs(ini, @".\odbc\"))
            {
                // The tables in the server; beside them in odbc\ the index files with their key fields.
                Directory.CreateDirectory(drs.P("odbc"));
                // Only the indexes stay as files and the .dbf files are removed, so the tables
                // exist only in the server.
                foreach (string f in Directory.GetFiles(drs.Win3, "*.ndx")) File.Move(f, Path.Combine(drs.P("odbc"), Path.GetFileName(f)));
                foreach (string f in Directory.GetFiles(drs.Win3, "*.dbf")) File.Delete(f);
                server.Execute(File.ReadAllText(Path.Combine(Path.GetDirectoryName(typeof(OdbcRunTests).Assembly.Location), "odbc", "drs.sql"), Encoding.UTF8));
                // This is read through ODBC from the server before the run, which works because
                // ODBCINI is already set in this process.
                var before = Drs.Objects(@"odbc\mdeal.dbf", "mdeal.ndx", out _);

                // The program runs as a child process, so it finds the data source through the
                // ODBCINI passed here.
                drs.RunAuto(server.OdbcIni);

                string log = drs.Log;
                // The pre-check's rename step ends before the real conversion of mdeal.dbf starts.
                Assert.True(log.IndexOf("【事前チェック】DBリネーム終了") < log.IndexOf("mdeal.dbfの変換開始"), log);
                Assert.Contains("SQL文を実行：ALTER TABLE t_mdeal_dbf RENAME TO mdeal_dbf", log);
                Assert.Contains("処理終了", log);
                // Query lowercases the names and the sort is ordinal, so comeh<today>_dbf comes
                // before comeh_dbf because digits sort below '_'. No t_ table may be left.
                Assert.Equal(new[] { "comeh", "mdeal", "person" }.SelectMany(t => new[] { t + Drs.Today + "_dbf", t + "_dbf" }), server.Query(listTables).OrderBy(t => t, StringComparer.Ordinal));
                Assert.Equal("MDCONT B 255,MDCONT1 B 255,MIDNUM B 3,MVISIT B 3,MSEQ B 2,MDATAFMT B 1,CNTNTUPT B 5", Drs.FieldInfo(@"odbc\mdeal.dbf"));
                Assert.Equal("MDCONT B 128,MDCONT1 B 128,MIDNUM B 3,MVISIT B 3,MSEQ B 2", Drs.FieldInfo(@"odbc\mdeal" + Drs.Today + ".dbf"));
                Assert.Equal("CIDNUM B 3,CVISIT B 3,CMEMO C 20,CNTNTUPT B 5", Drs.FieldInfo(@"odbc\comeh.dbf"));
                Assert.Equal(new[] { "ｽｽﾞｷ ﾊﾅｺ", "ﾔﾏﾀﾞ ﾀﾛｳ" }, Drs.Records(@"odbc\person.dbf", "pkana.ndx").Select(r => r["PKANA"]));
                // The objects are the same, packed into the wider fields.
                Assert.Equal(before, Drs.Objects(@"odbc\mdeal.dbf", "mdeal.ndx", out var seqs));
                Assert.Equal(new[] { 0, 1, 0, 0 }, seqs);
            }
        }
    }

    /// <summary>
    /// A database server of the test's own in a temporary folder, reached through a Unix socket
    /// there (no network), with a unixODBC data source "drs" (user drs, password drs) in its own
    /// odbc.ini, which this process and the program use through ODBCINI. Run as the server's own
    /// user when the test runs as root, as the servers refuse root.
    /// </summary>
    sealed class DbServer : IDisposable
    {
        /// <summary>
        /// Each server gets a folder of its own for its data, socket, log and odbc.ini; Dispose
        /// deletes it.
        /// </summary>
        public readonly string Dir = Path.Combine(Path.GetTempPath(), "scsu-db-" + Guid.NewGuid().ToString("N"));
        public string OdbcIni { get { return Path.Combine(Dir, "odbc.ini"); } }
        readonly string user;
        Action stop;

        DbServer(string user)
        {
            this.user = user;
            Directory.CreateDirectory(Dir);
            // As root, the folder is given to the server user, who must write the data and the
            // socket there. chown itself runs as root.
            if (Environment.UserName == "root") Run("chown", user + " " + Dir, false);
            // This is set for this process, so that the OdbcConnection here finds the drs data
            // source in this odbc.ini.
            Environment.SetEnvironmentVariable("ODBCINI", OdbcIni);
        }

        Process Run(string exe, string args, bool asServer = true)
        {
            var start = new ProcessStartInfo(exe, args) { UseShellExecute = false, RedirectStandardOutput = true, RedirectStandardError = true };
            // As root, the command runs through runuser as the server's user.
            if (asServer && Environment.UserName == "root") start = new ProcessStartInfo("runuser", "-u " + user + " -- " + exe + " " + args) { UseShellExecute = false, RedirectStandardOutput = true, RedirectStandardError = true };
            var p = Process.Start(start);
            // Both streams are read asynchronously and thrown away, so a child that writes a lot
            // never blocks on a full pipe.
            p.OutputDataReceived += (s, e) => { };
            p.ErrorDataReceived += (s, e) => { };
            p.BeginOutputReadLine();
            p.BeginErrorReadLine();
            return p;
        }

        void RunToEnd(string exe, string args)
        {
            var p = Run(exe, args);
            Assert.True(p.WaitForExit(120000), exe);
            Assert.True(p.ExitCode == 0, exe + " " + args + ": exit code " + p.ExitCode);
        }

        /// <summary>PostgreSQL (Debian's postgresql package) with its psqlODBC driver.</summary>
        public static DbServer PostgreSql()
        {
            var s = new DbServer("postgres");
            // The version folder is chosen by name length first, then by name: with 9 and 16 both
            // installed, 16 wins.
            string bin = Directory.GetDirectories("/usr/lib/postgresql").OrderBy(d => d.Length).ThenBy(d => d).Last() + "/bin/";
            string data = Path.Combine(s.Dir, "data");
            s.RunToEnd(bin + "initdb", "-D " + data + " -A trust -U drs -E UTF8 --locale=C");
            // -w waits until the server accepts connections. -k puts the Unix socket in Dir, and
            // an empty listen_addresses opens no TCP port.
            s.RunToEnd(bin + "pg_ctl", "-D " + data + " -l " + Path.Combine(s.Dir, "log") + " -w -o \"-k " + s.Dir + " -c listen_addresses=''\" start");
            s.stop = () => s.RunToEnd(bin + "pg_ctl", "-D " + data + " -m immediate stop");
            // With a directory as Servername, the driver connects through the socket in that
            // directory, and 5432 names the socket file there.
            File.WriteAllText(s.OdbcIni, "[drs]\nDriver=PostgreSQL Unicode\nServername=" + s.Dir + "\nPort=5432\nDatabase=postgres\n");
            return s;
        }

        /// <summary>MariaDB (Debian's mariadb-server package) with its Connector/ODBC driver.</summary>
        public static DbServer MariaDb()
        {
            var s = new DbServer("mysql");
            string data = Path.Combine(s.Dir, "data"), sock = Path.Combine(s.Dir, "sock"), pid = Path.Combine(s.Dir, "pid"), init = Path.Combine(s.Dir, "init.sql");
            s.RunToEnd("mariadb-install-db", "--no-defaults --datadir=" + data + " --auth-root-authentication-method=normal --skip-test-db");
            // --init-file runs these statements at server start, creating the drs database and
            // user that the data source needs.
            File.WriteAllText(init, "CREATE DATABASE drs CHARACTER SET utf8mb4;\nCREATE USER 'drs'@'localhost' IDENTIFIED BY 'drs';\nGRANT ALL ON drs.* TO 'drs'@'localhost';\n");
            // This uses Run rather than RunToEnd because mariadbd stays in the foreground until it
            // is stopped.
            var server = s.Run("mariadbd", "--no-defaults --datadir=" + data + " --socket=" + sock + " --skip-networking --pid-file=" + pid + " --init-file=" + init + " --log-error=" + Path.Combine(s.Dir, "log"));
            s.stop = () =>
            {
                if (File.Exists(pid)) s.Run("kill", File.ReadAllText(pid).Trim(), false).WaitForExit();
                server.WaitForExit(60000);
            };
            File.WriteAllText(s.OdbcIni, "[drs]\nDriver=MariaDB Unicode\nSocket=" + sock + "\nDatabase=drs\n");
            // Polls with SELECT 1 every 100 ms. The filter lets the OdbcException through after
            // 300 tries, about 30 seconds, or as soon as mariadbd has exited.
            for (int i = 0; ; i++)
            {
                try { s.Query("SELECT 1"); break; }
                catch (OdbcException) when (i < 300 && !server.HasExited) { System.Threading.Thread.Sleep(100); }
            }
            return s;
        }

        OdbcConnection Connect()
        {
            var con = new OdbcConnection("DSN=drs;Uid=drs;Pwd=drs");
            con.Open();
            return con;
        }

        /// <summary>Runs the statements of a script (";" at a line's end ends one; "--" lines are comments).</summary>
        public void Execute(string script)
        {
            // Lines starting with '--' are dropped, then the text is cut at each ';' followed
            // directly by '\n', and blank pieces are skipped.
            using (var con = Connect())
                foreach (string sql in string.Join("\n", script.Split('\n').Where(l => !l.StartsWith("--"))).Split(new[] { ";\n" }, StringSplitOptions.RemoveEmptyEntries))
                    if (sql.Trim().Length > 0)
                        using (var cmd = new OdbcCommand(sql, con)) cmd.ExecuteNonQuery();
        }

        public List<string> Query(string sql)
        {
            var list = new List<string>();
            using (var con = Connect())
            using (var cmd = new OdbcCommand(sql, con))
            using (var r = cmd.ExecuteReader())
                while (r.Read()) list.Add(r[0].ToString().ToLowerInvariant());
            return list;
        }

        public void Dispose()
        {
            // stop runs inside try, so ODBCINI is cleared and the folder deleted even when
            // stopping fails.
            try { if (stop != null) stop(); }
            finally
            {
                Environment.SetEnvironmentVariable("ODBCINI", null);
                Directory.Delete(Dir, true);
            }
        }
    }
}
