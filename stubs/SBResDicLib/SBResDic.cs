// Stand-in for the maker's per-user result store of selectable comments (interop SBResDicLib), written from
// its caller 018 ResDicCS.cs: one item a key (item id3, item ncode, rule kid, user number) holding the user's
// choice as XML (CombinedSel, "<sbc><res><ky v=".."/><cm v=".."/></res></sbc>") and its display setting
// (Disp); the key (0, 0, 0, user) holds that user's "do not show the window" mark. LoadGetResDic gives the
// stored item (null when there is none), CreateGetResDic a new one, SaveToDB(true) stores it (over the
// key's record), DeleteResDic removes the key. The store is the DBF table sbresdic.dbf, found as the DBF
// engine finds tables (file.tbl of the working folder, the DRS win3 folder), made on the first store.
using System;
using System.Runtime.InteropServices;
using PantbLib;

namespace SBResDicLib
{
    public interface SBResDicCom
    {
        SBResDicItem LoadGetResDic(short id3, int ncode, int kid, int uid);
        SBResDicItem CreateGetResDic(short id3, int ncode, int kid, int uid);
        void DeleteResDic(short id3, int ncode, int kid, int uid);
    }

    [ComVisible(true)]
    public class SBResDicComClass : SBResDicCom
    {
        internal const string TableName = "sbresdic.dbf";
        const string Fields = "RD_ID3 N 4,RD_NCODE N 8,RD_KID N 8,RD_UID N 6,RD_DISP N 4,RD_SEL C 4000";

        public SBResDicItem LoadGetResDic(short id3, int ncode, int kid, int uid)
        {
            string path = new PantbEngine().GetFullPathFilename(TableName);
            if (!System.IO.File.Exists(path)) return null;
            DbfTable t = DbfTable.Open(path);
            try
            {
                int recno = Find(t, id3, ncode, kid, uid);
                if (recno == 0) return null;
                byte[] rec = t.Read(recno);
                return new SBResDicItem(id3, ncode, kid, uid)
                {
                    CombinedSel = t.Value(t.Field("RD_SEL"), rec).TrimEnd(),
                    Disp = (short)t.Number(t.Field("RD_DISP"), rec),
                };
            }
            finally
            {
                t.Release();
            }
        }

        public SBResDicItem CreateGetResDic(short id3, int ncode, int kid, int uid)
        {
            return new SBResDicItem(id3, ncode, kid, uid);
        }

        public void DeleteResDic(short id3, int ncode, int kid, int uid)
        {
            string path = new PantbEngine().GetFullPathFilename(TableName);
            if (!System.IO.File.Exists(path)) return;
            DbfTable t = DbfTable.Open(path);
            try
            {
                int recno;
                while ((recno = Find(t, id3, ncode, kid, uid)) != 0)
                {
                    byte[] rec = t.Read(recno);
                    rec[0] = (byte)'*';
                    t.Write(recno, rec);
                }
            }
            finally
            {
                t.Release();
            }
        }

        /// <summary>Writes the item over its key's record, or adds it.</summary>
        internal static void Store(SBResDicItem it)
        {
            string path = new PantbEngine().GetFullPathFilename(TableName);
            if (!System.IO.File.Exists(path)) DbfTable.Create(path, Fields);
            DbfTable t = DbfTable.Open(path);
            try
            {
                int recno = Find(t, it.id3, it.ncode, it.kid, it.uid);
                byte[] rec = recno == 0 ? t.Blank() : t.Read(recno);
                t.Put(t.Field("RD_ID3"), rec, it.id3.ToString(), false);
                t.Put(t.Field("RD_NCODE"), rec, it.ncode.ToString(), false);
                t.Put(t.Field("RD_KID"), rec, it.kid.ToString(), false);
                t.Put(t.Field("RD_UID"), rec, it.uid.ToString(), false);
                t.Put(t.Field("RD_DISP"), rec, it.Disp.ToString(), false);
                t.Put(t.Field("RD_SEL"), rec, it.CombinedSel ?? "", true);
                t.Write(recno, rec);
            }
            finally
            {
                t.Release();
            }
        }

        /// <summary>The live record of the key; 0 when there is none.</summary>
        static int Find(DbfTable t, short id3, int ncode, int kid, int uid)
        {
            for (int r = 1; r <= t.RecordCount; r++)
            {
                byte[] rec = t.Read(r);
                if (rec[0] == '*') continue;
                if (t.Number(t.Field("RD_ID3"), rec) == id3 && t.Number(t.Field("RD_NCODE"), rec) == ncode
                    && t.Number(t.Field("RD_KID"), rec) == kid && t.Number(t.Field("RD_UID"), rec) == uid)
                    return r;
            }
            return 0;
        }
    }

    /// <summary>One stored choice: the XML of the selection and the display setting.</summary>
    [ComVisible(true)]
    public class SBResDicItem
    {
        internal readonly short id3;
        internal readonly int ncode, kid, uid;

        internal SBResDicItem(short id3, int ncode, int kid, int uid)
        {
            this.id3 = id3;
            this.ncode = ncode;
            this.kid = kid;
            this.uid = uid;
            CombinedSel = "";
        }

        public string CombinedSel { get; set; }
        public short Disp { get; set; }

        /// <summary>true stores the item; false leaves the store as it is.</summary>
        public void SaveToDB(bool bSave)
        {
            if (bSave) SBResDicComClass.Store(this);
        }
    }
}
