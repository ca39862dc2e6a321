/*
 * Wraps a table component through the early-bound PantbLib interop class and keeps a local copy of
 * the current record so single fields can be read by name. A successful OpenDB turns the field
 * list into an offset and a length per field and sizes the buffer. GetM16ReadBuf copies the raw
 * record from the address the component returns, and GetFldData and GetFldDataInt3 read from that
 * copy. The copy changes only on GetM16ReadBuf, so call it after moving to a record. The remaining
 * methods forward to the component unchanged.
 */
using System;
using System.Collections.Generic;
using PantbLib;

namespace SCSchemaUpdate
{
    public class PantbObjectAtl
    {
        private PantbAtlCtrl pantb = new PantbAtlCtrlClass();
        private Dictionary<string, int> dFldLen = new Dictionary<string, int>();
        private Dictionary<string, int> dFldPos = new Dictionary<string, int>();
        private byte[] buffer;
        private byte[] bbuf3 = new byte[4];


        public short OpenDB(string Tablename, string IndexNames)
        {
            short ret = pantb.OpenDB(Tablename, IndexNames);
            if (ret == 0)
            {
                SetFldInfos();
            }

            return ret;
        }

        /// <summary>
        /// Each entry gives a name up to its first space and a length after its last space. Offsets
        /// are running sums, so "A C 3,B N 10" puts A at 0 for 3 bytes and B at 3 for 10 bytes,
        /// with a 14-byte buffer. A repeated name makes Dictionary.Add throw.
        /// </summary>
        private void SetFldInfos()
        {
            dFldLen.Clear();
            dFldPos.Clear();

            string fldInfos = pantb.GetFieldInfo();
            string[] fldInfo = fldInfos.Split(',');
            int totalLen = 0;
            for (int i = 0; i < fldInfo.Length; i++)
            {
                string fl = fldInfo[i];

                int sp1 = fl.IndexOf(' ');
                int sp2 = fl.LastIndexOf(' ');
                string fldName = fl.Substring(0, sp1);
                int fldLen = int.Parse(fl.Substring(sp2 + 1));

                dFldLen.Add(fldName, fldLen);
                dFldPos.Add(fldName, totalLen);
                totalLen += fldLen;
            }
            buffer = new byte[totalLen + 1];
        }

        /// <summary>
        /// Treats the returned int as a native address and copies buffer.Length - 1 bytes, which is
        /// the record length, so the extra last byte stays zero. A successful OpenDB must come
        /// first.
        /// </summary>
        public unsafe int GetM16ReadBuf()
        {
            int ret = pantb.GetM16ReadBuf();
            IntPtr buf = (IntPtr)ret;
            fixed (byte* bP = buffer)
            {
                byte* targ = (byte*)buf.ToPointer();
                for (int i = 0; i < buffer.Length - 1; i++)
                {
                    bP[i] = targ[i];
                }
            }
            return ret;
        }

        /// <summary>
        /// retBuf must hold at least the field's length; an unknown name throws
        /// KeyNotFoundException.
        /// </summary>
        public void GetFldData(string fldName, ref byte[] retBuf)
        {
            int pos = dFldPos[fldName];
            int len = dFldLen[fldName];

            for (int i = 0; i < len; i++)
            {
                retBuf[i] = buffer[pos + i];
            }
        }

        /// <summary>
        /// Reads three bytes and adds a zero high byte, so the result runs from 0 to 16777215 and
        /// is never negative. BitConverter uses the machine's byte order, so on little-endian
        /// hardware the bytes 01 02 00 give 513.
        /// </summary>
        public int GetFldDataInt3(string fldName)
        {
            int pos = dFldPos[fldName];

            for (int i = 0; i < 3; i++)
            {
                bbuf3[i] = buffer[pos + i];
            }
            bbuf3[3] = 0;

            return BitConverter.ToInt32(bbuf3, 0);
        }

        /// <summary>
        /// Unlike the readers above, an unknown name gives 0 instead of throwing.
        /// </summary>
        public int GetFldLen(string fldName)
        {
            if (dFldLen.ContainsKey(fldName))
            {
                return dFldLen[fldName];
            }
            else
            {
                return 0;
            }
        }

        /// <summary>
        /// Leaves the field layout and buffer as they were.
        /// </summary>
        public short CloseDB()
        {
            return pantb.CloseDB();
        }
        public short Select(short mode)
        {
            return pantb.Select(mode);
        }
        public short MoveTop()
        {
            return pantb.MoveTop();
        }
        public short MoveNext()
        {
            return pantb.MoveNext();
        }
        public short GetDeleteMark()
        {
            return pantb.GetDeleteMark();
        }
        public short CreateIndexEx(string szNdxName, string szFieldNames, string command)
        {
            return pantb.CreateIndexEx(szNdxName, szFieldNames, command);
        }
        public short AttachIndex(string indexname)
        {
            return pantb.AttachIndex(indexname);
        }
        public short SetKeyValueAndKeyLength(string keyValue, short keyLength)
        {
            return pantb.SetKeyValueAndKeyLength(keyValue, keyLength);
        }

        public short SetDeleteMark(short inVal)
        {
            return pantb.SetDeleteMark(inVal);
        }

        public short StoreToDB(short mode)
        {
            return pantb.StoreToDB(mode);
        }

        public short Add()
        {
            return pantb.Add();
        }

        public short SetM16ReadBuf(int in_ptr)
        {
            return pantb.SetM16ReadBuf(in_ptr);
        }

        public short Zap()
        {
            return pantb.Zap();
        }

        public string GetFieldInfo()
        {
            return pantb.GetFieldInfo();
        }

        public int GetRecordNumInTable()
        {
            return pantb.GetRecordNumInTable();
        }

    }
}
