/*
 * Parses one MDCONT field into an object number and a hex payload, and writes it back out. The
 * number is stored as two hex bytes in swapped order, so both the parsing constructor and
 * OutString reverse them.
 */
using System;

namespace SCSchemaUpdate
{
    public class MdcontItem
    {
        int mdcontNo;
        int objectNo;
        string objectStr;

        public MdcontItem(int mdcontNo, ref string fields)
        {
            this.mdcontNo = mdcontNo;
            string findStr = "MDCONT" + (mdcontNo == 0 ? "" : mdcontNo.ToString());
            string mdcontStr = PantbObject.GetFieldValue(findStr, ref fields);
            // Characters 4–7 hold the object number, low byte first: "0xfd0100" gives "00"+"01",
            // which parses as 1. Everything from character 8 on is kept as the payload.
            string strObj = mdcontStr.Substring(6, 2) + mdcontStr.Substring(4, 2);
            objectNo = Convert.ToInt32(strObj, 16);
            objectStr = mdcontStr.Substring(8);
        }

        public MdcontItem(int mdcontNo, int objectNo, string objectStr)
        {
            this.mdcontNo = mdcontNo;
            this.objectNo = objectNo;
            this.objectStr = objectStr;
        }

        public int MdcontNo
        {
            get { return mdcontNo; }
        }

        public int ObjectNo
        {
            get { return objectNo; }
        }

        public string ObjectStr
        {
            get { return objectStr; }
        }

        public string OutString(int bytes)
        {
            string outStr = "0xfd";
            string outObjNo = String.Format("{0:x4}",objectNo);
            outStr += outObjNo.Substring(2,2) + outObjNo.Substring(0,2);
            outStr += objectStr;
            // Pads the whole string, prefix included, to (bytes - 3) * 2 hex characters. With
            // bytes 10 that is 14 characters.
            if (outStr.Length < (bytes - 3) * 2)
            {
                outStr = outStr.PadRight((bytes - 3) * 2, '0');
            }
            return outStr;
        }

        public string OutPantbString(int bytes)
        {
            string outStr = "MDCONT";
            if (mdcontNo != 0)
            {
                outStr += mdcontNo;
            }
            outStr += " " + OutString(bytes);
            return outStr;
        }
    }
}
