// The pools and records of the OLEMAS32 stand-in (see DrsOleDbMain.cs): a pool is one generation of a master
// (its table, indexes and dates) and the date (cvisit) it selects on; Get(i) gives the record at place i of its
// buffer. A record is in force on the pool's date when its KIGEN covers it: the high 16 bits its first day,
// the low 16 bits its last (0: open), each a KIGEN date of DRSUTILCOMLib (002's henkanfunction.vb packing).
// Return types are the ones the callers unbox: 016 and 018 reach the pools through reflection, so integer
// arguments are taken as long (any integer type they pass widens to it).
using System;
using System.Collections.Generic;
using System.Globalization;
using DRSUTILCOMLib;
using PantbLib;

namespace OLEMAS32
{
    public abstract class Pool
    {
        static readonly DrsUtil du = new DrsUtil();
        internal readonly MasterVersion Version;
        protected int cvisit;
        protected readonly List<object> buf = new List<object>();

        internal Pool(MasterVersion version, int cvisit)
        {
            Version = version;
            this.cvisit = cvisit;
        }

        public int StartDate { get { return Version.Start; } }
        public int EndDate { get { return Version.End; } }
        public string GetTblName() { return Version.Table; }
        public string GetVerChar() { return Version.VerChar; }
        public int GetCvisit() { return cvisit; }
        public int GetRecordNumInBuf() { return buf.Count; }

        /// <summary>The n-th index file of the table (from 1); "" past the last.</summary>
        public string GetNdxName(int nIndex)
        {
            return nIndex >= 1 && nIndex <= Version.Ndx.Length ? Version.Ndx[nIndex - 1].Trim() : "";
        }

        /// <summary>-1, the date left as it was, when it lies outside this generation.</summary>
        public short SetCvisit(int cvisit)
        {
            if (cvisit < StartDate || cvisit > EndDate) return -1;
            this.cvisit = cvisit;
            return 0;
        }

        public object Get(int ctr)
        {
            return ctr >= 0 && ctr < buf.Count ? buf[ctr] : null;
        }

        internal Table Open()
        {
            return new Table(Version.Table, Version.Ndx);
        }

        protected bool InForce(int kigen)
        {
            uint k = (uint)kigen;
            int first = (int)(k >> 16), last = (int)(k & 0xFFFF);
            return (first == 0 || Cvisit(first) <= cvisit) && (last == 0 || cvisit <= Cvisit(last) + 7);
        }

        static int Cvisit(int kigen)
        {
            int y, m, d;
            du.fromKIGEN(kigen, out y, out m, out d);
            return ((y - 1985) * 12 + m - 1) * 256 + d * 8;
        }
    }

    /// <summary>
    /// A pool of kusuri.dbf or ku_maste.dbf. Select/Select2 pick records into the buffer (-1: none; 0: the
    /// first is the current record; 2: the record at SCRecno carries the deletion mark), the properties read
    /// and set the current record, StoreToDB writes it back. The generic-name (OBBENIA) records: a drug's
    /// generic name is the entry of the full master (ku_maste of the generation in force) with KU_MAKER 30
    /// whose YJ code (KU_KCODE) shares the drug's first nine characters; kusuri.dbf holds it registered as a
    /// copy with KU_SEQ 0x33.
    /// </summary>
    public class KusuriPool : Pool
    {
        const short GenSeq = 0x33;
        const int GenMaker = 30;
        KusuriRecord cur;
        int recno, keys;
        long id3, ncode, seq;
        bool byKey;

        internal KusuriPool(MasterVersion version, int cvisit) : base(version, cvisit) { }

        public short Id3 { get { return cur.Id3; } }
        public int Ncode { get { return cur.Ncode; } }
        public short Seq { get { return cur.Seq; } }
        public string Name { get { return cur.Name; } set { cur.Name = value; } }
        public string FullName2 { get { return cur.FullName2; } set { cur.FullName2 = value; } }
        public string Kcode { get { return cur.Kcode; } set { cur.Kcode = value; } }
        public string Dencd { get { return cur.Dencd; } set { cur.Dencd = value; } }
        public double Ten { get { return cur.Ten; } set { cur.Ten = value; } }
        public int Kigen { get { return cur.Kigen; } set { cur.Kigen = value; } }
        public int Logic2 { get { return cur.Logic2; } set { cur.Logic2 = value; } }

        /// <summary>Selects the record with this record number (from 1), whatever its date.</summary>
        public int SCRecno
        {
            get { return recno; }
            set { recno = value; byKey = false; }
        }

        public void ResetCondition()
        {
            recno = 0;
            byKey = false;
        }

        /// <summary>Selects by id3 and ncode, and seq too when KeyFldsNum is 3 or more.</summary>
        public short SetCId3NcodeSeqTandoku(long Id3, long Ncode, long Seq, long KeyFldsNum)
        {
            id3 = Id3;
            ncode = Ncode;
            seq = Seq;
            keys = (int)KeyFldsNum;
            byKey = true;
            recno = 0;
            return 0;
        }

        public short Select()
        {
            return (short)Select2();
        }

        public int Select2()
        {
            buf.Clear();
            cur = null;
            using (Table t = Open())
            {
                if (recno > 0)
                {
                    if (recno > t.Dbf.RecordCount) return -1;
                    byte[] rec = t.Dbf.Read(recno);
                    buf.Add(cur = new KusuriRecord(t.Dbf, recno, rec));
                    return rec[0] == '*' ? 2 : 0;
                }
                foreach (var r in t.Rows())
                {
                    var k = new KusuriRecord(t.Dbf, r.Key, r.Value);
                    if (InForce(k.Kigen) && (!byKey || k.Id3 == id3 && k.Ncode == ncode && (keys < 3 || k.Seq == seq))) buf.Add(k);
                }
            }
            if (buf.Count == 0) return -1;
            cur = (KusuriRecord)buf[0];
            return 0;
        }

        /// <summary>Mode 1 writes the current record over the one it was read from, mode 0 adds it as a new one.</summary>
        public short StoreToDB(int mode)
        {
            if (cur == null) return -1;
            using (Table t = Open()) cur.Store(t, mode == 0);
            return 0;
        }

        /// <summary>Registers the drug's generic-name record in this table, or brings it up to date from the full
        /// master; it becomes the current record at buffer place 0, which is returned (-1: no drug or no generic name).</summary>
        public short FindAndRegOBBENIARec(long Id3, long Ncode, string YJCODE)
        {
            return Generic(Id3, Ncode, YJCODE, true);
        }

        public short UpdateOBBENIARec(long Id3, long Ncode, string YJCODE)
        {
            return Generic(Id3, Ncode, YJCODE, true);
        }

        public short UpdateOBBENIARec2(long Id3, long Ncode, string YJCODE)
        {
            return Generic(Id3, Ncode, YJCODE, true);
        }

        /// <summary>As FindAndRegOBBENIARec, but only finds the registered record (-1 when there is none).</summary>
        public short FindOBBENIARec(long Id3, long Ncode, string YJCODE)
        {
            return Generic(Id3, Ncode, YJCODE, false);
        }

        /// <summary>The drug's generic-name entry as tags (&lt;NAME&gt;, ID3, NCODE, KCODE, TEN, KIGEN), registering
        /// nothing; null when there is none.</summary>
        public string FindAndRegOBBENIARecWORegKusuriGetGenFields(long Id3, long Ncode)
        {
            KusuriRecord g = GenericEntry(Id3, Ncode, "");
            return g == null ? null : string.Format(CultureInfo.InvariantCulture,
                "<NAME>{0}</NAME><ID3>{1}</ID3><NCODE>{2}</NCODE><KCODE>{3}</KCODE><TEN>{4}</TEN><KIGEN>{5}</KIGEN>",
                g.Name, g.Id3, g.Ncode, g.Kcode, g.Ten, g.Kigen);
        }

        /// <summary>Registers the generic-name record of every drug in force; returns how many generic names that made.</summary>
        public short RegOBBENIARecAll()
        {
            var drugs = new List<KeyValuePair<short, int>>();
            using (Table t = Open())
                foreach (var r in t.Rows())
                {
                    var k = new KusuriRecord(t.Dbf, r.Key, r.Value);
                    if (k.Seq != GenSeq && k.Maker != GenMaker && InForce(k.Kigen)) drugs.Add(new KeyValuePair<short, int>(k.Id3, k.Ncode));
                }
            var made = new HashSet<int>();
            foreach (var d in drugs)
                if (Generic(d.Key, d.Value, "", true) == 0) made.Add(cur.Recno);
            return (short)made.Count;
        }

        short Generic(long id3, long ncode, string yj, bool register)
        {
            buf.Clear();
            cur = null;
            KusuriRecord g = GenericEntry(id3, ncode, yj);
            if (g == null) return -1;
            using (Table t = Open())
            {
                KusuriRecord have = null;
                foreach (var r in t.Rows())
                {
                    var k = new KusuriRecord(t.Dbf, r.Key, r.Value);
                    if (k.Id3 == g.Id3 && k.Ncode == g.Ncode && k.Seq == GenSeq && InForce(k.Kigen)) { have = k; break; }
                }
                if (have == null && !register) return -1;
                if (register)
                {
                    byte[] rec = have != null ? have.Raw : t.Dbf.Blank();
                    foreach (DbfField f in t.Dbf.Fields)
                    {
                        DbfField from = g.Source.Field(f.Name);
                        if (from != null) t.Dbf.Put(f, rec, g.Source.Value(from, g.Raw), true);
                    }
                    have = new KusuriRecord(t.Dbf, have != null ? have.Recno : 0, rec) { Seq = GenSeq };
                    have.Store(t, have.Recno == 0);
                }
                buf.Add(cur = have);
            }
            return 0;
        }

        /// <summary>The generic-name entry in the full master for the drug, or for the YJ code given.</summary>
        KusuriRecord GenericEntry(long id3, long ncode, string yj)
        {
            MasterVersion kumas = MasterVersion.Of("KUMAS").FindLast(x => x.Start <= cvisit && cvisit <= x.End);
            if (kumas == null) return null;
            string yj9 = (yj ?? "").Trim();
            if (yj9.Length == 0)
            {
                KusuriRecord drug = Find(Version.Table, k => k.Id3 == id3 && k.Ncode == ncode && k.Seq != GenSeq)
                    ?? Find(kumas.Table, k => k.Id3 == id3 && k.Ncode == ncode);
                if (drug == null) return null;
                yj9 = drug.Kcode;
            }
            if (yj9.Length < 9) return null;
            yj9 = yj9.Substring(0, 9);
            return Find(kumas.Table, k => k.Maker == GenMaker && k.Kcode.StartsWith(yj9, StringComparison.Ordinal));
        }

        KusuriRecord Find(string table, Func<KusuriRecord, bool> match)
        {
            using (var t = new Table(table))
                foreach (var r in t.Rows())
                {
                    var k = new KusuriRecord(t.Dbf, r.Key, r.Value);
                    if (InForce(k.Kigen) && match(k)) return k;
                }
            return null;
        }
    }

    /// <summary>A record of kusuri.dbf or ku_maste.dbf (the KU_ fields).</summary>
    public class KusuriRecord
    {
        internal readonly DbfTable Source;
        internal readonly byte[] Raw;
        internal int Recno;
        internal readonly int Maker;

        internal KusuriRecord(DbfTable t, int recno, byte[] raw)
        {
            Source = t;
            Recno = recno;
            Raw = raw;
            Id3 = (short)Number("KU_ID");
            Ncode = (int)Number("KU_NCODE");
            Seq = (short)Number("KU_SEQ");
            Name = Table.Text(t, raw, "KU_NAME");
            FullName2 = Table.Text(t, raw, "KU_FULLNA2");
            Kcode = Table.Text(t, raw, "KU_KCODE").Trim();
            Dencd = Table.Text(t, raw, "KU_DENCD").Trim();
            double ten;
            double.TryParse(Table.Text(t, raw, "KU_TEN"), NumberStyles.Float, CultureInfo.InvariantCulture, out ten);
            Ten = ten;
            Kigen = (int)(uint)Number("KU_KIGEN");
            Logic2 = (int)Number("KU_LOGIC2");
            Maker = (int)Number("KU_MAKER");
        }

        long Number(string name)
        {
            DbfField f = Source.Field(name);
            return f == null ? 0 : Source.Number(f, Raw);
        }

        public short Id3 { get; set; }
        public int Ncode { get; set; }
        public short Seq { get; set; }
        public string Name { get; set; }
        public string FullName2 { get; set; }
        public string Kcode { get; set; }
        public string Dencd { get; set; }
        public double Ten { get; set; }
        public int Kigen { get; set; }
        public int Logic2 { get; set; }

        /// <summary>Writes the fields into the record (stamping UPDTIME) and it to the table: over its own place or added.</summary>
        internal void Store(Table t, bool add)
        {
            var c = CultureInfo.InvariantCulture;
            t.Put(Raw, "KU_ID", Id3.ToString(c));
            t.Put(Raw, "KU_NCODE", Ncode.ToString(c));
            t.Put(Raw, "KU_SEQ", Seq.ToString(c));
            t.Put(Raw, "KU_NAME", Name);
            t.Put(Raw, "KU_FULLNA2", FullName2);
            t.Put(Raw, "KU_KCODE", Kcode);
            t.Put(Raw, "KU_DENCD", Dencd);
            t.Put(Raw, "KU_TEN", Ten.ToString("R", c));
            t.Put(Raw, "KU_KIGEN", ((uint)Kigen).ToString(c));
            t.Put(Raw, "KU_LOGIC2", Logic2.ToString(c));
            t.Put(Raw, "UPDTIME", DateTime.Now.ToString("yyyyMMddHHmmss", c));
            Recno = t.Dbf.Write(add ? 0 : Recno, Raw);
        }
    }

    /// <summary>A pool whose buffer holds its whole table; Select gives the buffer places of the records that meet
    /// the condition and are in force on the pool's date.</summary>
    public abstract class TablePool : Pool
    {
        internal TablePool(MasterVersion version, int cvisit) : base(version, cvisit)
        {
            LoadAll();
        }

        internal abstract object Read(Table t, byte[] rec);
        internal abstract bool Meets(object record);

        public int LoadAll()
        {
            buf.Clear();
            using (Table t = Open())
                foreach (var r in t.Rows()) buf.Add(Read(t, r.Value));
            return buf.Count;
        }

        public object Select()
        {
            var at = new List<ushort>();
            for (int i = 0; i < buf.Count; i++)
                if (Meets(buf[i])) at.Add((ushort)i);
            return at.ToArray();
        }
    }

    /// <summary>A pool of the government masters: one record a code (GM_DENCD), its master (GM_TYPE: S M B Y T Z C),
    /// its KIGEN (GM_KIGEN) and its line of the government master file (GM_FIELDS).</summary>
    public class GovMasterPool : TablePool
    {
        string dencd;

        internal GovMasterPool(MasterVersion version, int cvisit) : base(version, cvisit) { }

        public short SetCDencd(string Dencd)
        {
            dencd = (Dencd ?? "").Trim();
            return 0;
        }

        internal override object Read(Table t, byte[] rec)
        {
            return new GovMasterRecord
            {
                Dencd = t.Text(rec, "GM_DENCD").Trim(),
                MasterType = t.Text(rec, "GM_TYPE").Trim(),
                Kigen = (int)(uint)t.Number(rec, "GM_KIGEN"),
                CombinedFields = t.Text(rec, "GM_FIELDS"),
            };
        }

        internal override bool Meets(object record)
        {
            var r = (GovMasterRecord)record;
            return r.Dencd == dencd && InForce(r.Kigen);
        }
    }

    public class GovMasterRecord
    {
        public string Dencd { get; internal set; }
        public string MasterType { get; internal set; }
        public int Kigen { get; internal set; }
        public string CombinedFields { get; internal set; }
    }

    /// <summary>A pool of the selectable-comment rules: each for the item SB_ID3/SB_NCODE, and for the logic SB_LOGIC
    /// when that is not 0, offering the comment SB_SID3/SB_SNCODE (Sid3/Sncode); selected by the item (SetCId3Ncode)
    /// or by the logic (SetCLogic).</summary>
    public class SBCommentPool : TablePool
    {
        long id3, ncode, logic;
        bool byLogic;

        internal SBCommentPool(MasterVersion version, int cvisit) : base(version, cvisit) { }

        public short SetCId3Ncode(long Id3, long Ncode)
        {
            id3 = Id3;
            ncode = Ncode;
            byLogic = false;
            return 0;
        }

        public short SetCLogic(long Logic)
        {
            logic = Logic;
            byLogic = true;
            return 0;
        }

        internal override object Read(Table t, byte[] rec)
        {
            return new SBCommentRecord
            {
                kid = (int)t.Number(rec, "SB_KID"),
                Id3 = (int)t.Number(rec, "SB_ID3"),
                Ncode = (int)t.Number(rec, "SB_NCODE"),
                Sid3 = (short)t.Number(rec, "SB_SID3"),
                Sncode = (int)t.Number(rec, "SB_SNCODE"),
                Logic = (int)t.Number(rec, "SB_LOGIC"),
                Lid = (int)t.Number(rec, "SB_LID"),
                Bp = (short)t.Number(rec, "SB_BP"),
                Becl = (short)t.Number(rec, "SB_BECL"),
                Kigen = (int)(uint)t.Number(rec, "SB_KIGEN"),
                CombinedExpStr = t.Text(rec, "SB_EXP"),
                CombinedLogicStr = t.Text(rec, "SB_LGC"),
            };
        }

        internal override bool Meets(object record)
        {
            var r = (SBCommentRecord)record;
            return (byLogic ? r.Logic != 0 && r.Logic == logic : r.Id3 == id3 && r.Ncode == ncode) && InForce(r.Kigen);
        }
    }

    public class SBCommentRecord
    {
        public int kid { get; internal set; }
        public short Sid3 { get; internal set; }
        public int Sncode { get; internal set; }
        public int Lid { get; internal set; }
        public short Bp { get; internal set; }
        public short Becl { get; internal set; }
        public string CombinedExpStr { get; internal set; }
        public string CombinedLogicStr { get; internal set; }
        internal int Id3, Ncode, Logic, Kigen;
    }

    /// <summary>A pool of logic.dbf: the individual logics (LOGIC) of each bundle (TABANELC), in record order.</summary>
    public class LogicPool : Pool
    {
        internal LogicPool(MasterVersion version, int cvisit) : base(version, cvisit) { }

        /// <summary>Reads every logic into the buffer (-1 when there is none).</summary>
        public short Select()
        {
            buf.Clear();
            using (Table t = Open())
                foreach (var r in t.Rows())
                    buf.Add(new LogicRecord { Tabane = (int)t.Number(r.Value, "TABANELC"), Logic = (int)t.Number(r.Value, "LOGIC") });
            return (short)(buf.Count > 0 ? 0 : -1);
        }

        public short GetKobetuFromTabaneNum(long Tabane)
        {
            return (short)Kobetu(Tabane).Count;
        }

        public int GetKobetuFromTabaneSingle(long Tabane, long pos)
        {
            List<int> k = Kobetu(Tabane);
            return pos >= 0 && pos < k.Count ? k[(int)pos] : 0;
        }

        List<int> Kobetu(long tabane)
        {
            var k = new List<int>();
            using (Table t = Open())
                foreach (var r in t.Rows())
                    if (t.Number(r.Value, "TABANELC") == tabane) k.Add((int)t.Number(r.Value, "LOGIC"));
            return k;
        }
    }

    public class LogicRecord
    {
        public int Tabane { get; internal set; }
        public int Logic { get; internal set; }
    }
}
