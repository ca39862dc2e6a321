// Stand-in for the maker's DRS database manager (DBMAN32.exe), a plain one. The real manager stays
// resident and serves the DRS tables (DBF files, or the ODBC/Oracle schema that drs.ini [dbman]
// names) to the DRS programs, and "/M" brings the database's table definitions up to date. Here
// every program opens its tables itself through the engine stand-ins (stubs/Pantb,
// stubs/DataAccess), so the manager has nothing to serve: it checks that drs.ini is in the working
// folder (the DRS win3 folder) and, as the manager does, writes its debug file dbg.txt there, whose
// last line "dbman32.exe: ..." tells that it has finished.
using System;
using System.IO;
using System.Text;

namespace DBMAN32
{
    static class Program
    {
        static int Main(string[] args)
        {
            var sjis = Encoding.GetEncoding(932);
            string mode = string.Join(" ", args).Trim();
            bool ini = File.Exists("drs.ini");
            using (var w = new StreamWriter("dbg.txt", true, sjis))
            {
                w.WriteLine(DateTime.Now.ToString("yyyy/MM/dd HH:mm:ss") + " DBMAN32 " + mode + " in " + Directory.GetCurrentDirectory());
                if (!ini) w.WriteLine("drs.ini not found");
                w.WriteLine("dbman32.exe: " + (ini ? "end" : "error") + " " + mode);
            }
            return ini ? 0 : 1;
        }
    }
}
