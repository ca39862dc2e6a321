// Stand-in for the maker's master database server olemas32.dll, ProgId OLEMAS32.DrsOleDbMain, written from
// its callers: 002 Form1.3/.5/.6/.8.vb, 016 RecdnInfo.cs, Master/MasterManager.cs, MakeViewerFile.cs, 017
// MainForm*.vb, 018 SBAddCmt.cs, SBReadCmtDLLCS.cs, SBAddCmtCS.cs (SentakuCommentTbl). Its CreateObject gives
// the version objects of the masters: DrsOleMasVerKusuri (kusuri.dbf, the site's drug master), ...Kumas
// (ku_maste.dbf, the full drug master), ...Logic (logic.dbf), ...GovMaster (the government masters) and
// ...SBComment (the selectable-comment rules). Each hands out the pool of the master generation in force on a
// date (cvisit: ((year - 1985) * 12 + month - 1) * 256 + day * 8). The generations are the rows of the DBF
// table masver.dbf: KIND (KUSURI, KUMAS, LOGIC, GOVMASTER, SBCOMMENT), TBLNAME, VERCHAR, STARTDATE and
// ENDDATE (cvisit), NDXNAMES (its index files, comma-separated). Every table is read and written through the
// DBF engine stand-in (stubs/Pantb) and found where the engine finds it (file.tbl of the working folder).
// The version objects implement 001_CyteRio's interfaces; the pools follow their callers (see Pools.cs).
using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.InteropServices;
using CyteRio;
using PantbLib;

namespace OLEMAS32
{
    [ProgId("OLEMAS32.DrsOleDbMain")]
    public class DrsOleDbMain
    {
        /// <summary>A version object by its name; null for a name the server does not know.</summary>
        public object CreateObject(string ObjectName)
        {
            switch ((ObjectName ?? "").ToUpperInvariant())
            {
                case "DRSOLEMASVERKUSURI": return new DrsOleMasVerKusuri();
                case "DRSOLEMASVERKUMAS": return new DrsOleMasVerKumas();
                case "DRSOLEMASVERLOGIC": return new DrsOleMasVerLogic();
                case "DRSOLEMASVERGOVMASTER": return new DrsOleMasVerGovMaster();
                case "DRSOLEMASVERSBCOMMENT": return new DrsOleMasVerSBComment();
                default: return null;
            }
        }
    }

    /// <summary>The generations of one master: the rows of masver.dbf of its kind, by start date.</summary>
    public abstract class MasVer
    {
        readonly string kind;

        protected MasVer(string kind)
        {
            this.kind = kind;
        }

        internal abstract Pool Open(MasterVersion v, int cvisit);

        /// <summary>The pool of the generation in force on cvisit; null when none is. (long: 018 passes its
        /// visit through reflection, which widens any integer type to long only.)</summary>
        public object GetPool(long cvisit)
        {
            MasterVersion v = MasterVersion.Of(kind).FindLast(x => x.Start <= cvisit && cvisit <= x.End);
            return v == null ? null : Open(v, (int)cvisit);
        }

        public object GetPrevPool(object POOL)
        {
            return Neighbour(POOL as Pool, -1);
        }

        public object GetNextPool(object POOL)
        {
            return Neighbour(POOL as Pool, 1);
        }

        object Neighbour(Pool pool, int step)
        {
            if (pool == null) return null;
            List<MasterVersion> all = MasterVersion.Of(kind);
            int at = all.FindIndex(x => string.Equals(x.Table, pool.Version.Table, StringComparison.OrdinalIgnoreCase));
            int i = at + step;
            return at < 0 || i < 0 || i >= all.Count ? null : Open(all[i], all[i].Start);
        }

        /// <summary>The pool of the generation kept in that table, set on the generation's first day.</summary>
        public object GetPoolWithTblName(string Tablename)
        {
            MasterVersion v = MasterVersion.Of(kind).Find(x => string.Equals(x.Table, (Tablename ?? "").Trim(), StringComparison.OrdinalIgnoreCase));
            return v == null ? null : Open(v, v.Start);
        }

        public sbyte IfTableExist(string Tablename)
        {
            return (sbyte)(File.Exists(Table.PathOf(Tablename)) ? 1 : 0);
        }

        public object MakeNewTableByCopy(string SrcTableName, string DstTableName)
        {
            throw new NotSupportedException("MakeNewTableByCopy: not part of the stand-in");
        }

        /// <summary>Asks the server to drop the object: a managed one holds nothing to drop.</summary>
        public void DeleteObject()
        {
        }
    }

    public class DrsOleMasVerKusuri : MasVer, IDrsOleMasVerKusuri
    {
        public DrsOleMasVerKusuri() : base("KUSURI") { }
        internal override Pool Open(MasterVersion v, int cvisit) { return new KusuriPool(v, cvisit); }
        object IDrsOleMasVerKusuri.GetPool(int cvisit) { return GetPool(cvisit); }

        public int GetDiskSpace()
        {
            throw new NotSupportedException("GetDiskSpace: not part of the stand-in");
        }
    }

    public class DrsOleMasVerKumas : MasVer
    {
        public DrsOleMasVerKumas() : base("KUMAS") { }
        internal override Pool Open(MasterVersion v, int cvisit) { return new KusuriPool(v, cvisit); }
    }

    public class DrsOleMasVerLogic : MasVer, ITorvilioOleMasVerLogic
    {
        public DrsOleMasVerLogic() : base("LOGIC") { }
        internal override Pool Open(MasterVersion v, int cvisit) { return new LogicPool(v, cvisit); }
        object ITorvilioOleMasVerLogic.GetPool(int cvisit) { return GetPool(cvisit); }
    }

    public class DrsOleMasVerGovMaster : MasVer, IDrsOleMasVerGovMaster
    {
        public DrsOleMasVerGovMaster() : base("GOVMASTER") { }
        internal override Pool Open(MasterVersion v, int cvisit) { return new GovMasterPool(v, cvisit); }
        object IDrsOleMasVerGovMaster.GetPool(int cvisit) { return GetPool(cvisit); }
    }

    public class DrsOleMasVerSBComment : MasVer, ITorvilioOleMasVerSBComment
    {
        public DrsOleMasVerSBComment() : base("SBCOMMENT") { }
        internal override Pool Open(MasterVersion v, int cvisit) { return new SBCommentPool(v, cvisit); }
        object ITorvilioOleMasVerSBComment.GetPool(int cvisit) { return GetPool(cvisit); }
    }

    /// <summary>One generation of a master: a row of masver.dbf.</summary>
    sealed class MasterVersion
    {
        public string Table, VerChar;
        public int Start, End;
        public string[] Ndx;

        public static List<MasterVersion> Of(string kind)
        {
            var all = new List<MasterVersion>();
            if (!File.Exists(OLEMAS32.Table.PathOf("masver.dbf"))) return all;
            using (var t = new Table("masver.dbf"))
                foreach (var r in t.Rows())
                    if (t.Text(r.Value, "KIND").Trim().Equals(kind, StringComparison.OrdinalIgnoreCase))
                        all.Add(new MasterVersion
                        {
                            Table = t.Text(r.Value, "TBLNAME").Trim(),
                            VerChar = t.Text(r.Value, "VERCHAR").Trim(),
                            Start = (int)t.Number(r.Value, "STARTDATE"),
                            End = (int)t.Number(r.Value, "ENDDATE"),
                            Ndx = t.Text(r.Value, "NDXNAMES").Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries),
                        });
            all.Sort((a, b) => a.Start.CompareTo(b.Start));
            return all;
        }
    }

    /// <summary>A table of the DBF engine, found as the engine finds it, with the indexes given loaded so that what is
    /// written keeps them up to date; its live records by record number.</summary>
    sealed class Table : IDisposable
    {
        readonly PantbEngine engine = new PantbEngine();
        internal readonly DbfTable Dbf;

        internal Table(string name, params string[] indexes)
        {
            if (engine.OpenDB(name, "") != 0) throw new FileNotFoundException("no table " + name, PathOf(name));
            foreach (string x in indexes) engine.AttachIndex(x);
            Dbf = DbfTable.Open(engine.GetFullPathFilename(name));
        }

        internal static string PathOf(string name)
        {
            return new PantbEngine().GetFullPathFilename(name);
        }

        internal IEnumerable<KeyValuePair<int, byte[]>> Rows()
        {
            for (int r = 1; r <= Dbf.RecordCount; r++)
            {
                byte[] rec = Dbf.Read(r);
                if (rec[0] != '*') yield return new KeyValuePair<int, byte[]>(r, rec);
            }
        }

        internal string Text(byte[] rec, string name)
        {
            return Text(Dbf, rec, name);
        }

        internal static string Text(DbfTable t, byte[] rec, string name)
        {
            DbfField f = t.Field(name);
            return f == null ? "" : t.Value(f, rec).TrimEnd();
        }

        internal long Number(byte[] rec, string name)
        {
            DbfField f = Dbf.Field(name);
            return f == null ? 0 : Dbf.Number(f, rec);
        }

        internal void Put(byte[] rec, string name, string value)
        {
            DbfField f = Dbf.Field(name);
            if (f != null) Dbf.Put(f, rec, value, true);
        }

        public void Dispose()
        {
            Dbf.Release();
            engine.CloseDB();
        }
    }
}
