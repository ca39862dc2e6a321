// Stand-in for the maker's deal document object (DrsDealObjectDll.Document, reached by ProgId from
// 018's DealObject): reads a patient's treatment (deal.dbf, dbfName 1) or test (mkensa.dbf,
// dbfName 5) records by a "0x<pidnum 8 hex><cvisit 6 hex>-0x..." key through the index named, on
// the same engine as pantb32. The properties read the current record's fields by the ending of
// their names: ID3 (ID), NCODE (ncode), VISIT (dvisit), CHANGE (changeFlag), KDATA (kdata), e.g.
// "DIDNUM B 4,DVISIT B 3,DID3 B 1,DNCODE I 2,DCHANGE B 1,DKDATA C 40" indexed on "DIDNUM DVISIT".
using System;
using System.Runtime.InteropServices;
using PantbLib;

namespace DrsDealObjectDll
{
    [ComVisible(true)]
    [ProgId("DrsDealObjectDll.Document")]
    public class Document
    {
        readonly PantbEngine engine = new PantbEngine();
        string[] fieldNames = new string[0];
        string rowsetIndex;
        bool open;

        public short dbfName { get; set; }
        public string ndxName { get; set; }
        /// <summary>Records fetched at a time (0: all).</summary>
        public short recnum { get; set; }
        public short expandDO { get; set; }
        public short TagMasterCacheMode { get; set; }

        public short CreateRowset(string indexname)
        {
            rowsetIndex = indexname;
            return 0;
        }

        public short OpenDbf()
        {
            if (open) return 0;
            string table = dbfName == 1 ? "deal.dbf" : dbfName == 5 ? "mkensa.dbf" : null;
            string index = string.IsNullOrEmpty(rowsetIndex) ? ndxName : rowsetIndex;
            if (table == null || engine.OpenDB(table, index) != 0) return -1;
            if (!string.IsNullOrEmpty(index) && engine.AttachIndex(index) != 0)
            {
                engine.CloseDB();
                return -1;
            }
            fieldNames = Array.ConvertAll(engine.GetFieldInfo().Split(','), f => f.Split(' ')[0]);
            open = true;
            return 0;
        }

        public short IsOpenDbf()
        {
            return open ? (short)1 : (short)0;
        }

        public short CloseDbf()
        {
            open = false;
            return engine.CloseDB();
        }

        /// <summary>Selects the records of the key (its bytes before the '-' are compared); returns how many the first fetch holds.</summary>
        public short ReadFromDB(string key)
        {
            if (!open) return -1;
            string low = (key ?? "").Split('-')[0].Trim();
            if (low.StartsWith("0x", StringComparison.OrdinalIgnoreCase)) low = low.Substring(2);
            engine.SetMaxRecordInBuf(recnum > 0 ? recnum : short.MaxValue);
            if (engine.SetKeyValueAndKeyLength(key, (short)((low.Length + 1) / 2)) != 0) return -1;
            return engine.Select(1);
        }

        public void MoveTop()
        {
            engine.MoveTop();
        }

        /// <summary>1 on the next record (fetching more when the fetch was full), 0 past the last.</summary>
        public short MoveNext()
        {
            if (engine.MoveNext() == 1) return 1;
            if (engine.isBufferFull() && engine.Select(2) > 0) return engine.MoveTop();
            return 0;
        }

        string Field(string ending)
        {
            foreach (string n in fieldNames)
                if (n.EndsWith(ending, StringComparison.OrdinalIgnoreCase)) return n;
            return null;
        }

        long Number(string ending)
        {
            string f = Field(ending);
            return f == null ? 0 : engine.GetFieldNumber(f);
        }

        public short ID { get { return (short)Number("ID3"); } }
        public int ncode { get { return (int)Number("NCODE"); } }
        public int dvisit { get { return (int)Number("VISIT"); } }
        public short changeFlag { get { return (short)Number("CHANGE"); } }
        public string kdata
        {
            get
            {
                string f = Field("KDATA");
                return f == null ? "" : engine.GetFieldValue(f) ?? "";
            }
        }
    }
}
