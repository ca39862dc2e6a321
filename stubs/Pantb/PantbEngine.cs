// Stand-in for the maker's DBF table engine control (pantb32.dll, reached as pantb32.CPantbCtrl and
// PantbLib.PantbAtlCtrl): the one engine behind both faces, written from what its callers (002,
// 017, 020, 018) do with it. It opens a dBase table with its NDX indexes, selects records by key
// through the attached index in batches (Select(1) the first, Select(2) the next), moves over the
// batch, reads and writes fields in the "NAME T LEN VALUE,..." string form, adds, stores and marks
// records deleted, builds indexes and tables, hands out the record buffer by address, and keeps a
// plain file lock per table. With drs.ini's UseODBC the tables in a folder "odbc" are kept in the
// database server instead (OdbcStore). Returns follow the callers: 0 is success, -1 a failure (-2, the
// engine's time-out, never happens here).
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Runtime.InteropServices;
using System.Text;

namespace PantbLib
{
    public class PantbEngine
    {
        DbfTable table;
        string tableName = "";
        readonly List<string> indexNames = new List<string>();
        string attached;                 // full path of the attached index
        byte[] keyLo, keyHi;
        int keyLength;
        List<int> hits;                  // every record the last Select(1) found
        int nextHit;
        readonly List<int> buf = new List<int>();
        int pos;
        int maxInBuf = 1000;
        byte[] cur;                      // current record image, deletion mark in byte 0
        int curRecno;                    // 0: added, not stored yet
        IntPtr low;
        int lowSize;

        ~PantbEngine()
        {
            if (low != IntPtr.Zero) LowMemory.Free(low, lowSize);
        }

        /// <summary>Reads deleted records too when Select gathers a batch (off: they are left out).</summary>
        public bool fReadDeletedRecord { get; set; }

        // ---- tables ----

        public short OpenDB(string Tablename, string IndexNames)
        {
            CloseDB();
            string path = PathMap.Table(Tablename);
            try { table = DbfTable.Open(path); }
            catch (Exception) { return -1; }
            tableName = (Tablename ?? "").Trim();
            foreach (string n in (IndexNames ?? "").Split(','))
            {
                if (n.Trim().Length == 0) continue;
                indexNames.Add(n.Trim());
                string ip = IndexPath(n);
                if (attached == null && Index(ip) != null) attached = ip;
            }
            return 0;
        }

        public short CloseDB()
        {
            if (table != null) table.Release();
            table = null;
            tableName = "";
            indexNames.Clear();
            attached = null;
            keyLo = keyHi = null;
            Zap();
            return 0;
        }

        public short DeleteObject()
        {
            return CloseDB();
        }

        public string GetTablename()
        {
            return tableName;
        }

        /// <summary>The open indexes, comma-separated, without the .ndx ending.</summary>
        public string GetIndexname()
        {
            var names = indexNames.ConvertAll(n => n.EndsWith(".ndx", StringComparison.OrdinalIgnoreCase) ? n.Substring(0, n.Length - 4) : n);
            return string.Join(",", names.ToArray());
        }

        public string GetFullPathFilename(string filename)
        {
            return PathMap.Table(filename);
        }

        public string GetFieldInfo()
        {
            return table == null ? "" : table.FieldInfo();
        }

        /// <summary>The records of the table that a walk of the whole table reads: the live ones (the deleted too with fReadDeletedRecord).</summary>
        public int GetRecordNumInTable()
        {
            int n = 0;
            for (int r = 1; table != null && r <= table.RecordCount; r++) if (fReadDeletedRecord || !table.IsDeleted(r)) n++;
            return n;
        }

        /// <summary>Creates an empty table from a field list "NAME T LEN,..." (the GetFieldInfo form); an old file is replaced.</summary>
        public short CreateTable2(string szDbfName, string szFieldData)
        {
            try { return DbfTable.Create(PathMap.Table(szDbfName), szFieldData) ? (short)0 : (short)-1; }
            catch (Exception) { return -1; }
        }

        // ---- indexes ----

        string IndexPath(string name)
        {
            name = name.Trim();
            if (System.IO.Path.GetExtension(name).Length == 0) name += ".ndx";
            return PathMap.Beside(table.Path, name);
        }

        NdxIndex Index(string path)
        {
            try { return table.Index(path); }
            catch (Exception) { return null; }
        }

        public short AttachIndex(string indexname)
        {
            if (table == null || string.IsNullOrEmpty(indexname)) return -1;
            string path = IndexPath(indexname);
            if (Index(path) == null) return -1;
            if (!indexNames.Exists(n => IndexPath(n) == path)) indexNames.Add(indexname.Trim());
            attached = path;
            Zap();
            return 0;
        }

        public short CreateIndex(string szNdxName, string szFieldNames)
        {
            return CreateIndexEx(szNdxName, szFieldNames, "");
        }

        /// <summary>
        /// Builds the index file on the fields named ("A B C" or "A+B+C") from every record of the
        /// open table; with no fields an existing index file is rebuilt on its own fields.
        /// </summary>
        public short CreateIndexEx(string szNdxName, string szFieldNames, string command)
        {
            if (table == null || string.IsNullOrEmpty(szNdxName)) return -1;
            string path = IndexPath(szNdxName);
            string[] names = NdxIndex.SplitExpression(szFieldNames);
            if (names.Length == 0)
            {
                var old = Index(path);
                if (old == null) return -1;
                names = old.FieldNames;
            }
            try
            {
                if (table.BuildIndex(path, names) == null) return -1;
            }
            catch (Exception) { return -1; }
            if (!indexNames.Exists(n => IndexPath(n) == path)) indexNames.Add(szNdxName.Trim());
            if (attached == null) attached = path;
            return 0;
        }

        // ---- selecting ----

        /// <summary>
        /// The key for Select: "0x" and the key bytes in hex, or "0xLOW-0xHIGH" for a range, or plain
        /// text; only the first keyLength bytes of each index key are compared.
        /// </summary>
        public short SetKeyValueAndKeyLength(string keyValue, short keyLength)
        {
            try
            {
                string v = (keyValue ?? "").Trim();
                string a = v, b = v;
                int dash = v.IndexOf("-0x", StringComparison.OrdinalIgnoreCase);
                if (v.StartsWith("0x", StringComparison.OrdinalIgnoreCase) && dash > 0)
                {
                    a = v.Substring(0, dash);
                    b = v.Substring(dash + 1);
                }
                byte[] lo = KeyBytes(a), hi = KeyBytes(b);
                int len = keyLength > 0 ? keyLength : Math.Max(lo.Length, 1);
                keyLo = Pad(lo, len, 0x00);
                keyHi = Pad(hi, len, 0xFF);
                this.keyLength = len;
                return 0;
            }
            catch (Exception)
            {
                return -1;
            }
        }

        static byte[] KeyBytes(string s)
        {
            return s.StartsWith("0x", StringComparison.OrdinalIgnoreCase) ? NdxIndex.ParseHex(s.Substring(2)) : DbfTable.Text.GetBytes(s);
        }

        static byte[] Pad(byte[] b, int len, byte fill)
        {
            var r = new byte[len];
            for (int i = 0; i < len; i++) r[i] = i < b.Length ? b[i] : fill;
            return r;
        }

        public short SetMaxRecordInBuf(int num)
        {
            maxInBuf = Math.Max(1, Math.Min(num, short.MaxValue));
            return 0;
        }

        /// <summary>
        /// Select(1) finds the records of the key (every record when no key is set) in the order of
        /// the attached index and fills the buffer with the first batch; Select(2) fills it with the
        /// next batch, the first record of the batch being the current one (002 Form1.8 and 017 RepairGenRec
        /// read it without MoveTop). Returns the number of records in the buffer (0 when none are left).
        /// </summary>
        public short Select(short mode)
        {
            if (table == null) return -1;
            if (mode == 2 && hits == null) { Zap(); return 0; }
            if (mode != 2)
            {
                var x = attached == null ? null : Index(attached);
                if (x != null) hits = x.Range(keyLo, keyHi, keyLength);
                else if (keyLo == null)
                {
                    hits = new List<int>();
                    for (int r = 1; r <= table.RecordCount; r++) hits.Add(r);
                }
                else return -1;
                if (!fReadDeletedRecord) hits.RemoveAll(r => table.IsDeleted(r));
                nextHit = 0;
            }
            buf.Clear();
            while (nextHit < hits.Count && buf.Count < maxInBuf) buf.Add(hits[nextHit++]);
            pos = 0;
            cur = null;
            curRecno = 0;
            if (buf.Count > 0) Load();
            return (short)buf.Count;
        }

        public bool isBufferFull()
        {
            return buf.Count >= maxInBuf;
        }

        public int GetRecordNumInBuf()
        {
            return buf.Count;
        }

        /// <summary>Empties the buffer of selected records (the table is left as it is).</summary>
        public short Zap()
        {
            hits = null;
            buf.Clear();
            pos = 0;
            cur = null;
            curRecno = 0;
            return 0;
        }

        /// <summary>Moves to the first record of the buffer: 1 (also when the buffer is empty, leaving no current record).</summary>
        public short MoveTop()
        {
            if (table == null) return -1;
            pos = 0;
            if (buf.Count == 0) cur = null;
            else Load();
            return 1;
        }

        /// <summary>Moves to the next record of the buffer: 1, or 0 staying on the last one.</summary>
        public short MoveNext()
        {
            if (pos + 1 >= buf.Count) return 0;
            pos++;
            Load();
            return 1;
        }

        void Load()
        {
            curRecno = buf[pos];
            cur = table.Read(curRecno);
        }

        // ---- the current record ----

        /// <summary>"NAME T LEN VALUE,...", led by '*' for a deleted record; "" with no current record.</summary>
        public string GetFields()
        {
            return cur == null ? "" : table.FormatRecord(cur);
        }

        /// <summary>Sets fields of the current record from "NAME value,..." (a leading '*' marks it deleted); StoreToDB writes it.</summary>
        public short SetFields(string dataString)
        {
            if (cur == null) return -1;
            var work = (byte[])cur.Clone();
            try { table.Apply(work, dataString); }
            catch (Exception) { return -1; }
            cur = work;
            return 0;
        }

        /// <summary>A field of the current record as GetFields shows it, text without its quotes and trailing blanks; null if there is no such field.</summary>
        public string GetFieldValue(string name)
        {
            var f = table == null ? null : table.Field(name);
            if (f == null || cur == null) return null;
            string v = table.Value(f, cur);
            return f.Type == 'C' ? v.TrimEnd(' ') : v;
        }

        /// <summary>A field of the current record as a number (B and I little-endian unsigned); 0 if there is none.</summary>
        public long GetFieldNumber(string name)
        {
            var f = table == null ? null : table.Field(name);
            return f == null || cur == null ? 0 : table.Number(f, cur);
        }

        public short GetDeleteMark()
        {
            return cur != null && cur[0] == '*' ? (short)1 : (short)0;
        }

        public short SetDeleteMark(short inVal)
        {
            if (cur == null) return -1;
            cur[0] = inVal != 0 ? (byte)'*' : (byte)' ';
            return 0;
        }

        /// <summary>Starts a new blank record as the current one; StoreToDB appends it.</summary>
        public short Add()
        {
            if (table == null) return -1;
            cur = table.Blank();
            curRecno = 0;
            return 0;
        }

        /// <summary>Writes the current record: appends an added one, else rewrites it in place, keeping the open indexes in order.</summary>
        public short StoreToDB(short mode)
        {
            if (table == null || cur == null) return -1;
            try { curRecno = table.Write(curRecno, cur); }
            catch (Exception) { return -1; }
            return 0;
        }

        /// <summary>Marks the current record deleted in the table; it stays current.</summary>
        public short RemoveFromDB()
        {
            if (table == null || cur == null || curRecno == 0) return -1;
            cur[0] = (byte)'*';
            return StoreToDB(1);
        }

        public short BeginTransaction(string name, int mode)
        {
            return table == null ? (short)-1 : (short)0;
        }

        /// <summary>Ends a transaction: what was stored is in the table already; the index files are written out.</summary>
        public short EndTransaction(int mode1, int mode2)
        {
            if (table == null) return -1;
            table.SaveIndexes();
            return 0;
        }

        // ---- the record buffer by address ----

        /// <summary>
        /// Copies the current record's fields (without the deletion mark) into a buffer below 2 GB and
        /// returns its address as an int. The caller may also write a record there and hand the same
        /// address to SetM16ReadBuf.
        /// </summary>
        public int GetM16ReadBuf()
        {
            if (table == null) return 0;
            int need = (table.RecordLength + 4095) & ~4095;
            if (lowSize < need)
            {
                if (low != IntPtr.Zero) LowMemory.Free(low, lowSize);
                low = LowMemory.Alloc(need);
                lowSize = need;
            }
            var bytes = new byte[table.RecordLength - 1];
            if (cur != null) Array.Copy(cur, 1, bytes, 0, bytes.Length);
            Marshal.Copy(bytes, 0, low, bytes.Length);
            return (int)low.ToInt64();
        }

        /// <summary>Takes the current record's fields (without the deletion mark) from the address given.</summary>
        public short SetM16ReadBuf(int in_ptr)
        {
            if (table == null || cur == null || in_ptr == 0) return -1;
            Marshal.Copy(new IntPtr(in_ptr), cur, 1, table.RecordLength - 1);
            return 0;
        }

        // ---- the table lock ----
        // A plain lock file "<table>.lck" beside the table holds the holder's lock group, machine and
        // process. A lock of this process, or of a process of this machine that has ended, counts
        // as free.

        string lockGroup = "";
        readonly List<string> lockInfo = new List<string>();
        readonly List<string> heldLocks = new List<string>();

        public short ClearLockFldInfos()
        {
            lockGroup = "";
            lockInfo.Clear();
            return 0;
        }

        public short SetLockMode(short mode1, short mode2, short mode3, short timeout)
        {
            return 0;
        }

        public short SetLockGroupAndLockValue(string group, short keyLength, string valueFrom, string valueTo)
        {
            lockGroup = group ?? "";
            return 0;
        }

        static string Me()
        {
            return Environment.MachineName + " " + Process.GetCurrentProcess().Id;
        }

        static string Holder(string lockFile)
        {
            string text;
            try { text = File.ReadAllText(lockFile).Trim(); }
            catch (IOException) { return null; }
            string[] t = text.Split(' ');
            if (t.Length >= 3 && t[t.Length - 2] == Environment.MachineName)
            {
                int pid;
                if (!int.TryParse(t[t.Length - 1], out pid) || pid == Process.GetCurrentProcess().Id) return null;
                try { Process.GetProcessById(pid); }
                catch (ArgumentException) { return null; }
            }
            return text;
        }

        /// <summary>0 when the table can be locked, 1 when another holds it (LockInfoCount then counts the holders).</summary>
        public short HDbfLockTest(string dbfName)
        {
            lockInfo.Clear();
            string h = Holder(PathMap.Table(dbfName) + ".lck");
            if (h == null) return 0;
            lockInfo.Add(h);
            return 1;
        }

        public short HDbfLock(string dbfName, short mode)
        {
            if (HDbfLockTest(dbfName) != 0) return 1;
            string lockFile = PathMap.Table(dbfName) + ".lck";
            try { File.WriteAllText(lockFile, (lockGroup.Length > 0 ? lockGroup : "-") + " " + Me()); }
            catch (IOException) { return -1; }
            catch (UnauthorizedAccessException) { return -1; }
            if (!heldLocks.Contains(lockFile)) heldLocks.Add(lockFile);
            return 0;
        }

        public short HDbfUnlock()
        {
            foreach (string f in heldLocks)
            {
                try
                {
                    if (File.Exists(f) && File.ReadAllText(f).Trim().EndsWith(" " + Me())) File.Delete(f);
                }
                catch (IOException) { }
            }
            heldLocks.Clear();
            return 0;
        }

        public short LockInfoCount()
        {
            return (short)lockInfo.Count;
        }

        public short DecodeLockInfo()
        {
            return 0;
        }

        public short LoadDbmanLockInfo(short mode)
        {
            return 0;
        }

        public short DDEFreeAfterHDbfLockTest()
        {
            lockInfo.Clear();
            return 0;
        }
    }

    /// <summary>
    /// Where table and index names lead: a bare table name through file.tbl of the working folder
    /// ("#define dir\*.dbf" or "#define dir\name.dbf"), else the working folder; an index beside its
    /// table. Backslashes are taken as folder separators and letter case is matched to the files there.
    /// </summary>
    public static class PathMap
    {
        public static string Table(string name)
        {
            name = (name ?? "").Trim();
            string p = name.Replace('\\', '/');
            if (p.IndexOf('/') < 0)
            {
                string mapped = FromFileTbl(name);
                if (mapped != null) p = mapped.Replace('\\', '/');
            }
            return MatchCase(Path.GetFullPath(p));
        }

        public static string Beside(string tablePath, string name)
        {
            string p = name.Replace('\\', '/');
            if (p.IndexOf('/') < 0) p = Path.Combine(Path.GetDirectoryName(tablePath), p);
            return MatchCase(Path.GetFullPath(p));
        }

        static string FromFileTbl(string name)
        {
            if (!File.Exists("file.tbl")) return null;
            string ext = Path.GetExtension(name);
            foreach (string raw in File.ReadAllLines("file.tbl", DbfTable.Text))
            {
                string line = raw.Trim();
                if (!line.StartsWith("#define")) continue;
                string path = line.Substring(7).Trim(' ', '\t', '\u3000').Replace('/', '\\');
                if (ext.Length > 0 && path.EndsWith("\\*" + ext, StringComparison.OrdinalIgnoreCase))
                    return path.Substring(0, path.Length - 1 - ext.Length) + name;
                if (path.EndsWith("\\" + name, StringComparison.OrdinalIgnoreCase) || path.Equals(name, StringComparison.OrdinalIgnoreCase))
                    return path;
            }
            return null;
        }

        /// <summary>The path with each part spelt as on disk when only the letter case differs.</summary>
        public static string MatchCase(string full)
        {
            if (File.Exists(full) || Directory.Exists(full)) return full;
            string dir = Path.GetDirectoryName(full);
            if (string.IsNullOrEmpty(dir)) return full;
            dir = MatchCase(dir);
            string leaf = Path.GetFileName(full);
            if (Directory.Exists(dir))
                foreach (string e in Directory.GetFileSystemEntries(dir))
                    if (string.Equals(Path.GetFileName(e), leaf, StringComparison.OrdinalIgnoreCase)) return e;
            return Path.Combine(dir, leaf);
        }
    }
}
