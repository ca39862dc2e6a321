// Stand-in for the table files of the maker's DBF engine (pantb32.dll / PantbLib): one dBase III
// table (header, field descriptors, records with a deletion mark, 0x1A end) with the DRS field
// types: C text (Shift_JIS), N/F/D/L as in dBase, B raw binary bytes and I unsigned little-endian
// integers. One object per file is shared by every engine object of the process, so what one of
// them stores the others see; the open NDX indexes of the table are kept up to date with it. A
// table of the database server (OdbcStore) is held in memory the same way, each record stored
// being sent to the server as well.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Text;

namespace PantbLib
{
    public sealed class DbfField
    {
        public string Name;
        public char Type;
        public int Length;
        public int Decimals;
        public int Offset; // from the start of the record, the deletion mark being byte 0
    }

    public sealed class DbfTable
    {
        public static readonly Encoding Text = Encoding.GetEncoding(932);
        static readonly Dictionary<string, DbfTable> open = new Dictionary<string, DbfTable>();

        public readonly string Path;
        public readonly List<DbfField> Fields = new List<DbfField>();
        public int HeaderLength { get; private set; }
        public int RecordLength { get; private set; }
        public int RecordCount { get; private set; }
        readonly Dictionary<string, NdxIndex> indexes = new Dictionary<string, NdxIndex>(StringComparer.OrdinalIgnoreCase);
        Stream fs;
        readonly OdbcStore store;   // the server's table, or null for a file
        int users;

        static DbfTable()
        {
            AppDomain.CurrentDomain.ProcessExit += (s, e) => { lock (open) foreach (var t in open.Values) t.SaveIndexes(); };
        }

        DbfTable(string path)
        {
            Path = path;
            var server = OdbcStore.For(path);
            if (server == null) fs = new FileStream(path, FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite);
            else
            {
                try
                {
                    byte[] header = Header(server.Fields());
                    fs = new MemoryStream();
                    fs.Write(header, 0, header.Length);
                    fs.Position = 0;
                }
                catch (Exception) { server.Dispose(); throw; }
            }
            var h = new byte[32];
            if (fs.Read(h, 0, 32) != 32) throw new InvalidDataException(path + ": no dBase header");
            RecordCount = BitConverter.ToInt32(h, 4);
            HeaderLength = BitConverter.ToUInt16(h, 8);
            RecordLength = BitConverter.ToUInt16(h, 10);
            var d = new byte[32];
            int offset = 1;
            while (fs.Read(d, 0, 1) == 1 && d[0] != 0x0D && fs.Position < HeaderLength)
            {
                if (fs.Read(d, 1, 31) != 31) break;
                var f = new DbfField();
                int n = Array.IndexOf(d, (byte)0, 0, 11);
                f.Name = Encoding.ASCII.GetString(d, 0, n < 0 ? 11 : n).Trim().ToUpperInvariant();
                f.Type = char.ToUpperInvariant((char)d[11]);
                f.Length = d[16];
                f.Decimals = d[17];
                if (f.Type == 'C' && f.Decimals > 0) { f.Length += 256 * f.Decimals; f.Decimals = 0; }
                f.Offset = offset;
                offset += f.Length;
                Fields.Add(f);
            }
            if (offset != RecordLength) throw new InvalidDataException(path + ": record length does not match the fields");
            long fit = (fs.Length - HeaderLength) / Math.Max(1, RecordLength);
            if (RecordCount > fit || RecordCount < 0) RecordCount = (int)fit;
            if (server == null) return;
            try { foreach (byte[] rec in server.Records(this)) Write(0, rec); }
            catch (Exception) { server.Dispose(); throw; }
            store = server;
        }

        /// <summary>Opens the table file (shared in the process; pair each call with Release).</summary>
        public static DbfTable Open(string path)
        {
            lock (open)
            {
                DbfTable t;
                if (!open.TryGetValue(path, out t))
                {
                    t = new DbfTable(path);
                    open[path] = t;
                }
                t.users++;
                return t;
            }
        }

        public void Release()
        {
            lock (open)
            {
                SaveIndexes();
                if (--users > 0) return;
                open.Remove(Path);
                fs.Dispose();
                fs = null;
                if (store != null) store.Dispose();
            }
        }

        /// <summary>
        /// Writes a new empty table from a field list "NAME T LEN,NAME T LEN" (LEN may be "LEN.DEC"),
        /// the form GetFieldInfo gives. Returns false when the list is not of that form.
        /// </summary>
        public static bool Create(string path, string fieldInfo)
        {
            var fields = Parse(fieldInfo);
            if (fields == null) return false;
            using (var server = OdbcStore.For(path))
            {
                if (server != null) server.Create(fields);
                else File.WriteAllBytes(path, Header(fields));
            }
            return true;
        }

        static List<DbfField> Parse(string fieldInfo)
        {
            var fields = new List<DbfField>();
            foreach (string item in (fieldInfo ?? "").Split(','))
            {
                string[] t = item.Trim().Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
                if (t.Length == 0) continue;
                if (t.Length < 3 || t[0].Length > 10 || t[1].Length != 1) return null;
                var f = new DbfField { Name = t[0].ToUpperInvariant(), Type = char.ToUpperInvariant(t[1][0]) };
                string[] ld = t[2].Split('.');
                if (!int.TryParse(ld[0], out f.Length) || f.Length < 1) return null;
                if (ld.Length > 1 && !int.TryParse(ld[1], out f.Decimals)) return null;
                if (f.Length > (f.Type == 'C' ? 65535 : 255)) return null;
                fields.Add(f);
            }
            if (fields.Count == 0) return null;
            int recLen = 1;
            foreach (var f in fields) recLen += f.Length;
            return recLen > 65535 ? null : fields;
        }

        /// <summary>The header of a table of these fields with no records, and the end mark.</summary>
        static byte[] Header(List<DbfField> fields)
        {
            int recLen = 1;
            foreach (var f in fields) recLen += f.Length;
            int headerLen = 32 + 32 * fields.Count + 1;
            var ms = new MemoryStream();
            var h = new byte[32];
            h[0] = 0x03;
            StampDate(h);
            BitConverter.GetBytes((ushort)headerLen).CopyTo(h, 8);
            BitConverter.GetBytes((ushort)recLen).CopyTo(h, 10);
            h[29] = 0x13; // language driver: Japanese Shift_JIS (code page 932)
            ms.Write(h, 0, 32);
            foreach (var f in fields)
            {
                var d = new byte[32];
                Encoding.ASCII.GetBytes(f.Name).CopyTo(d, 0);
                d[11] = (byte)f.Type;
                d[16] = (byte)(f.Length & 0xFF);
                d[17] = (byte)(f.Type == 'C' ? f.Length >> 8 : f.Decimals);
                ms.Write(d, 0, 32);
            }
            ms.WriteByte(0x0D);
            ms.WriteByte(0x1A);
            return ms.ToArray();
        }

        static void StampDate(byte[] h)
        {
            DateTime now = DateTime.Now;
            h[1] = (byte)(now.Year - 1900);
            h[2] = (byte)now.Month;
            h[3] = (byte)now.Day;
        }

        public DbfField Field(string name)
        {
            foreach (var f in Fields)
                if (string.Equals(f.Name, name, StringComparison.OrdinalIgnoreCase)) return f;
            return null;
        }

        /// <summary>A record never stored: deletion mark blank, text and numbers blank, binary zero.</summary>
        public byte[] Blank()
        {
            var r = new byte[RecordLength];
            r[0] = (byte)' ';
            foreach (var f in Fields)
                if (f.Type != 'B' && f.Type != 'I')
                    for (int i = 0; i < f.Length; i++) r[f.Offset + i] = (byte)' ';
            return r;
        }

        /// <summary>Record number recno (1-based), with its deletion mark in byte 0.</summary>
        public byte[] Read(int recno)
        {
            lock (this)
            {
                var r = new byte[RecordLength];
                fs.Position = HeaderLength + (long)(recno - 1) * RecordLength;
                int n = 0, k;
                while (n < r.Length && (k = fs.Read(r, n, r.Length - n)) > 0) n += k;
                return r;
            }
        }

        public bool IsDeleted(int recno)
        {
            lock (this)
            {
                fs.Position = HeaderLength + (long)(recno - 1) * RecordLength;
                return fs.ReadByte() == '*';
            }
        }

        /// <summary>Writes a record: recno 0 appends it. Returns its record number.</summary>
        public int Write(int recno, byte[] rec)
        {
            lock (this)
            {
                bool append = recno <= 0;
                byte[] before = append ? null : Read(recno);
                if (append) recno = RecordCount + 1;
                if (store != null) store.Write(this, recno, rec, append);   // the server first: if it fails, the table stays as it was
                fs.Position = HeaderLength + (long)(recno - 1) * RecordLength;
                fs.Write(rec, 0, RecordLength);
                var h = new byte[8];
                fs.Position = 0;
                fs.Read(h, 0, 8);
                StampDate(h);
                if (append)
                {
                    RecordCount = recno;
                    BitConverter.GetBytes(RecordCount).CopyTo(h, 4);
                    fs.Position = HeaderLength + (long)RecordCount * RecordLength;
                    fs.WriteByte(0x1A);
                    fs.SetLength(fs.Position);
                }
                fs.Position = 0;
                fs.Write(h, 0, 8);
                fs.Flush();
                foreach (var x in indexes.Values)
                {
                    byte[] newKey = x.KeyOf(this, rec);
                    if (!append)
                    {
                        byte[] oldKey = x.KeyOf(this, before);
                        if (NdxIndex.Compare(oldKey, newKey, oldKey.Length) == 0) continue;
                        x.Remove(oldKey, recno);
                    }
                    x.Insert(newKey, recno);
                }
                return recno;
            }
        }

        /// <summary>An index of this table, loaded from its file once and then kept up to date; null if there is none.</summary>
        public NdxIndex Index(string path)
        {
            lock (this)
            {
                NdxIndex x;
                if (indexes.TryGetValue(path, out x)) return x;
                if (!File.Exists(path)) return null;
                x = NdxIndex.Load(path, this);
                // For a table of the server the index file holds only the key fields.
                if (x != null && store != null) x = Fill(NdxIndex.Build(this, path, x.FieldNames));
                if (x != null) indexes[path] = x;
                return x;
            }
        }

        /// <summary>Builds (or rebuilds) the index file from every record, keyed on the fields given.</summary>
        public NdxIndex BuildIndex(string path, string[] fields)
        {
            lock (this)
            {
                var x = NdxIndex.Build(this, path, fields);
                if (x == null) return null;
                if (store != null)
                {
                    store.CreateIndex(path, this, x.FieldNames);
                    x.Save();   // its key fields only
                }
                Fill(x);
                if (store == null) x.Save();
                indexes[path] = x;
                return x;
            }
        }

        NdxIndex Fill(NdxIndex x)
        {
            for (int r = 1; r <= RecordCount; r++) x.Insert(x.KeyOf(this, Read(r)), r);
            return x;
        }

        /// <summary>Writes the changed index files of a file table (a server table's index files hold no entries).</summary>
        public void SaveIndexes()
        {
            lock (this)
                if (store == null)
                    foreach (var x in indexes.Values) if (x.Dirty) x.Save();
        }

        // ---- the "NAME T LEN VALUE,..." string form ----

        public string FieldInfo()
        {
            var sb = new StringBuilder();
            foreach (var f in Fields)
            {
                if (sb.Length > 0) sb.Append(',');
                sb.Append(f.Name).Append(' ').Append(f.Type).Append(' ').Append(f.Length);
            }
            return sb.ToString();
        }

        /// <summary>"NAME T LEN VALUE,..." for a record, led by '*' when it carries the deletion mark.</summary>
        public string FormatRecord(byte[] rec)
        {
            var sb = new StringBuilder();
            if (rec[0] == '*') sb.Append('*');
            for (int i = 0; i < Fields.Count; i++)
            {
                var f = Fields[i];
                if (i > 0) sb.Append(',');
                sb.Append(f.Name).Append(' ').Append(f.Type).Append(' ').Append(f.Length).Append(' ');
                if (f.Type == 'C') sb.Append('"').Append(Value(f, rec).Replace("\"", "\"\"")).Append('"');
                else sb.Append(Value(f, rec));
            }
            return sb.ToString();
        }

        /// <summary>
        /// A field's value as the string form shows it: text as stored (Shift_JIS), B as "0x" and its
        /// bytes in stored order (lower-case hex), I as an unsigned decimal, others trimmed.
        /// </summary>
        public string Value(DbfField f, byte[] rec)
        {
            switch (f.Type)
            {
                case 'C':
                    return Text.GetString(rec, f.Offset, f.Length);
                case 'B':
                    var sb = new StringBuilder("0x", 2 + 2 * f.Length);
                    for (int i = 0; i < f.Length; i++) sb.Append(rec[f.Offset + i].ToString("x2"));
                    return sb.ToString();
                case 'I':
                    return Number(f, rec).ToString(CultureInfo.InvariantCulture);
                default:
                    return Encoding.ASCII.GetString(rec, f.Offset, f.Length).Trim();
            }
        }

        /// <summary>A field read as a number: B and I little-endian unsigned, others parsed (0 if not a number).</summary>
        public long Number(DbfField f, byte[] rec)
        {
            if (f.Type == 'B' || f.Type == 'I')
            {
                ulong v = 0;
                for (int i = Math.Min(f.Length, 8) - 1; i >= 0; i--) v = (v << 8) | rec[f.Offset + i];
                return (long)v;
            }
            double d;
            return double.TryParse(Value(f, rec), NumberStyles.Float, CultureInfo.InvariantCulture, out d) ? (long)d : 0;
        }

        /// <summary>
        /// Applies "NAME value,NAME value,..." to a record: text may be quoted ("" for a quote inside),
        /// B takes "0x" and hex bytes in stored order or a decimal number, I a decimal number or "0x"
        /// hex. A leading '*' sets the deletion mark. Names the table lacks are passed over.
        /// </summary>
        public void Apply(byte[] rec, string s)
        {
            if (s == null) return;
            int p = 0;
            while (p < s.Length && s[p] == ' ') p++;
            if (p < s.Length && s[p] == '*') { rec[0] = (byte)'*'; p++; }
            while (p < s.Length)
            {
                while (p < s.Length && (s[p] == ' ' || s[p] == ',')) p++;
                int ns = p;
                while (p < s.Length && s[p] != ' ' && s[p] != ',') p++;
                string name = s.Substring(ns, p - ns);
                while (p < s.Length && s[p] == ' ') p++;
                string value;
                bool quoted = p < s.Length && s[p] == '"';
                if (quoted)
                {
                    var sb = new StringBuilder();
                    p++;
                    while (p < s.Length)
                    {
                        if (s[p] == '"')
                        {
                            if (p + 1 < s.Length && s[p + 1] == '"') { sb.Append('"'); p += 2; continue; }
                            p++;
                            break;
                        }
                        sb.Append(s[p++]);
                    }
                    value = sb.ToString();
                    while (p < s.Length && s[p] != ',') p++;
                }
                else
                {
                    int vs = p;
                    while (p < s.Length && s[p] != ',') p++;
                    value = s.Substring(vs, p - vs).Trim();
                }
                var f = name.Length > 0 ? Field(name) : null;
                if (f != null) Put(f, rec, value, quoted);
            }
        }

        public void Put(DbfField f, byte[] rec, string value, bool quoted)
        {
            switch (f.Type)
            {
                case 'C':
                    {
                        for (int i = 0; i < f.Length; i++) rec[f.Offset + i] = (byte)' ';
                        byte[] b = Text.GetBytes(value);
                        int n = Math.Min(b.Length, f.Length);
                        if (n < b.Length && n > 0)
                        {
                            // do not cut a two-byte character in half
                            int i = 0;
                            while (i < n) i += IsLead(b[i]) ? 2 : 1;
                            if (i > n) n--;
                        }
                        Array.Copy(b, 0, rec, f.Offset, n);
                        break;
                    }
                case 'B':
                case 'I':
                    {
                        var b = new byte[f.Length];
                        string v = value.Trim();
                        bool hex = v.StartsWith("0x", StringComparison.OrdinalIgnoreCase);
                        if (hex && f.Type == 'B')
                        {
                            byte[] raw = NdxIndex.ParseHex(v.Substring(2));
                            Array.Copy(raw, b, Math.Min(raw.Length, b.Length));
                        }
                        else if (v.Length > 0)
                        {
                            ulong n;
                            if (hex) n = ulong.Parse(v.Substring(2), NumberStyles.HexNumber, CultureInfo.InvariantCulture);
                            else if (v.StartsWith("-")) n = (ulong)long.Parse(v, CultureInfo.InvariantCulture);
                            else n = ulong.Parse(v, CultureInfo.InvariantCulture);
                            for (int i = 0; i < b.Length && i < 8; i++) { b[i] = (byte)n; n >>= 8; }
                        }
                        Array.Copy(b, 0, rec, f.Offset, b.Length);
                        break;
                    }
                case 'N':
                case 'F':
                    {
                        // the number as given, right-aligned; reformatted only when it is too long
                        string v = value.Trim();
                        double d;
                        if (v.Length > f.Length && double.TryParse(v, NumberStyles.Float, CultureInfo.InvariantCulture, out d))
                            v = d.ToString("F" + f.Decimals, CultureInfo.InvariantCulture);
                        PutAscii(f, rec, v.Length > f.Length ? v.Substring(0, f.Length) : v.PadLeft(f.Length));
                        break;
                    }
                default:
                    PutAscii(f, rec, value.Length > f.Length ? value.Substring(0, f.Length) : value.PadRight(f.Length));
                    break;
            }
        }

        static void PutAscii(DbfField f, byte[] rec, string v)
        {
            for (int i = 0; i < f.Length; i++) rec[f.Offset + i] = i < v.Length ? (byte)v[i] : (byte)' ';
        }

        static bool IsLead(byte b)
        {
            return (b >= 0x81 && b <= 0x9F) || (b >= 0xE0 && b <= 0xFC);
        }
    }
}
