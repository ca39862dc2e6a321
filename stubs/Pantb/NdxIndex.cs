// Stand-in for the NDX index files of the maker's DBF engine (pantb32.dll / PantbLib): a dBase III
// style B-tree of 512-byte pages (header page with root, key length and the key fields; leaf
// entries of record number and key). The key of a record is its key fields' bytes one after the
// other, B and I fields turned to big-endian so that keys sort by number: the "0x..." key values
// the callers give are in that form. The engine reads the whole tree on first use, keeps it in
// order while records are stored, and writes the tree back when a table is closed.
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;

namespace PantbLib
{
    public sealed class NdxIndex
    {
        const int Page = 512;

        struct Entry
        {
            public byte[] Key;
            public int Recno;
        }

        public readonly string Path;
        public readonly string[] FieldNames;
        public readonly int KeyLength;
        readonly DbfField[] fields;
        readonly List<Entry> entries = new List<Entry>();
        public bool Dirty;

        NdxIndex(string path, DbfField[] fields)
        {
            Path = path;
            this.fields = fields;
            FieldNames = Array.ConvertAll(fields, f => f.Name);
            foreach (var f in fields) KeyLength += f.Length;
        }

        static DbfField[] Resolve(DbfTable t, string[] names)
        {
            var list = new List<DbfField>();
            foreach (string n in names)
            {
                if (n.Length == 0) continue;
                var f = t.Field(n);
                if (f == null) return null;
                list.Add(f);
            }
            return list.Count == 0 ? null : list.ToArray();
        }

        /// <summary>The key fields of "A B C" or "A+B+C".</summary>
        public static string[] SplitExpression(string expr)
        {
            return (expr ?? "").Split(new[] { ' ', '+', ',' }, StringSplitOptions.RemoveEmptyEntries);
        }

        /// <summary>An empty index on the fields named, or null when the table lacks one of them or the key is too long.</summary>
        public static NdxIndex Build(DbfTable t, string path, string[] names)
        {
            var f = Resolve(t, names);
            if (f == null) return null;
            var x = new NdxIndex(path, f);
            if (x.KeyLength > 244) return null;
            x.Dirty = true;
            return x;
        }

        public static NdxIndex Load(string path, DbfTable t)
        {
            byte[] b = File.ReadAllBytes(path);
            if (b.Length < Page) return null;
            int root = BitConverter.ToInt32(b, 0);
            int keyLen = BitConverter.ToUInt16(b, 12);
            int entrySize = BitConverter.ToUInt16(b, 18);
            int end = Array.IndexOf(b, (byte)0, 24, Page - 24);
            string expr = Encoding.ASCII.GetString(b, 24, (end < 0 ? Page : end) - 24);
            var f = Resolve(t, SplitExpression(expr));
            if (f == null) return null;
            var x = new NdxIndex(path, f);
            if (x.KeyLength != keyLen || entrySize < keyLen + 8) return null;
            x.Read(b, root, entrySize, 0);
            return x;
        }

        void Read(byte[] b, int page, int entrySize, int depth)
        {
            int off = page * Page;
            if (page <= 0 || off + Page > b.Length || depth > 64) throw new InvalidDataException(Path + ": broken index page");
            int n = BitConverter.ToInt32(b, off);
            if (n < 0 || 4 + (n + 1) * entrySize > Page + entrySize) throw new InvalidDataException(Path + ": broken index page");
            bool leaf = BitConverter.ToInt32(b, off + 4) == 0;
            if (leaf)
            {
                for (int i = 0; i < n; i++)
                {
                    int e = off + 4 + i * entrySize;
                    var key = new byte[KeyLength];
                    Array.Copy(b, e + 8, key, 0, KeyLength);
                    entries.Add(new Entry { Key = key, Recno = BitConverter.ToInt32(b, e + 4) });
                }
            }
            else
            {
                for (int i = 0; i <= n; i++) Read(b, BitConverter.ToInt32(b, off + 4 + i * entrySize), entrySize, depth + 1);
            }
        }

        public byte[] KeyOf(DbfTable t, byte[] rec)
        {
            var key = new byte[KeyLength];
            int p = 0;
            foreach (var f in fields)
            {
                bool number = f.Type == 'B' || f.Type == 'I';
                for (int i = 0; i < f.Length; i++) key[p + i] = rec[f.Offset + (number ? f.Length - 1 - i : i)];
                p += f.Length;
            }
            return key;
        }

        public static int Compare(byte[] a, byte[] b, int len)
        {
            for (int i = 0; i < len; i++)
            {
                int x = i < a.Length ? a[i] : 0, y = i < b.Length ? b[i] : 0;
                if (x != y) return x < y ? -1 : 1;
            }
            return 0;
        }

        int Position(byte[] key, int recno)
        {
            int lo = 0, hi = entries.Count;
            while (lo < hi)
            {
                int mid = (lo + hi) / 2;
                int c = Compare(entries[mid].Key, key, KeyLength);
                if (c == 0) c = entries[mid].Recno.CompareTo(recno);
                if (c < 0) lo = mid + 1; else hi = mid;
            }
            return lo;
        }

        public void Insert(byte[] key, int recno)
        {
            entries.Insert(Position(key, recno), new Entry { Key = key, Recno = recno });
            Dirty = true;
        }

        public void Remove(byte[] key, int recno)
        {
            int i = Position(key, recno);
            if (i < entries.Count && entries[i].Recno == recno && Compare(entries[i].Key, key, KeyLength) == 0)
            {
                entries.RemoveAt(i);
                Dirty = true;
            }
        }

        /// <summary>
        /// Record numbers, in key order, whose first len key bytes lie from lo to hi (both taken as
        /// len bytes); every record when lo is null.
        /// </summary>
        public List<int> Range(byte[] lo, byte[] hi, int len)
        {
            var r = new List<int>();
            if (len <= 0 || len > KeyLength) len = KeyLength;
            int i = 0;
            if (lo != null)
            {
                int a = 0, b = entries.Count;
                while (a < b)
                {
                    int mid = (a + b) / 2;
                    if (Compare(entries[mid].Key, lo, len) < 0) a = mid + 1; else b = mid;
                }
                i = a;
            }
            for (; i < entries.Count; i++)
            {
                if (hi != null && Compare(entries[i].Key, hi, len) > 0) break;
                r.Add(entries[i].Recno);
            }
            return r;
        }

        /// <summary>Writes the index as a B-tree: leaves in key order, then levels of branch pages up to one root.</summary>
        public void Save()
        {
            int entrySize = (KeyLength + 8 + 3) & ~3;
            int maxKeys = (Page - 8) / entrySize;
            var pages = new List<byte[]>();
            var level = new List<KeyValuePair<int, byte[]>>(); // page number, last key under it
            for (int i = 0; i < entries.Count || level.Count == 0; i += maxKeys)
            {
                var pg = new byte[Page];
                int n = Math.Min(maxKeys, entries.Count - i);
                BitConverter.GetBytes(n).CopyTo(pg, 0);
                for (int k = 0; k < n; k++)
                {
                    int e = 4 + k * entrySize;
                    BitConverter.GetBytes(entries[i + k].Recno).CopyTo(pg, e + 4);
                    entries[i + k].Key.CopyTo(pg, e + 8);
                }
                pages.Add(pg);
                level.Add(new KeyValuePair<int, byte[]>(pages.Count, n > 0 ? entries[i + n - 1].Key : new byte[KeyLength]));
            }
            while (level.Count > 1)
            {
                var up = new List<KeyValuePair<int, byte[]>>();
                int groups = (level.Count + maxKeys) / (maxKeys + 1);
                for (int g = 0, start = 0; g < groups; g++)
                {
                    int size = level.Count / groups + (g < level.Count % groups ? 1 : 0);
                    var pg = new byte[Page];
                    BitConverter.GetBytes(size - 1).CopyTo(pg, 0);
                    for (int k = 0; k < size; k++)
                    {
                        int e = 4 + k * entrySize;
                        BitConverter.GetBytes(level[start + k].Key).CopyTo(pg, e);
                        if (k < size - 1) level[start + k].Value.CopyTo(pg, e + 8);
                    }
                    pages.Add(pg);
                    up.Add(new KeyValuePair<int, byte[]>(pages.Count, level[start + size - 1].Value));
                    start += size;
                }
                level = up;
            }
            var head = new byte[Page];
            BitConverter.GetBytes(level[0].Key).CopyTo(head, 0);
            BitConverter.GetBytes(pages.Count + 1).CopyTo(head, 4);
            BitConverter.GetBytes((ushort)KeyLength).CopyTo(head, 12);
            BitConverter.GetBytes((ushort)maxKeys).CopyTo(head, 14);
            BitConverter.GetBytes((ushort)entrySize).CopyTo(head, 18);
            byte[] expr = Encoding.ASCII.GetBytes(string.Join("+", FieldNames));
            Array.Copy(expr, 0, head, 24, Math.Min(expr.Length, Page - 25));
            using (var fs = new FileStream(Path, FileMode.Create, FileAccess.Write, FileShare.ReadWrite))
            {
                fs.Write(head, 0, Page);
                foreach (var pg in pages) fs.Write(pg, 0, Page);
            }
            Dirty = false;
        }

        /// <summary>Hex digits to bytes, two digits a byte from the left; a lone last digit is a byte of its own.</summary>
        public static byte[] ParseHex(string hex)
        {
            hex = hex.Trim();
            var b = new byte[(hex.Length + 1) / 2];
            for (int i = 0; i < b.Length; i++)
                b[i] = Convert.ToByte(hex.Substring(2 * i, Math.Min(2, hex.Length - 2 * i)), 16);
            return b;
        }
    }
}
