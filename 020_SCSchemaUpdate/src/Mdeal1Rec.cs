/*
 * Holds one record's MDCONT items plus the rest of its fields. It is built either by parsing a
 * field string, or empty with a given item length and MSEQ value. AddMdcont fills the empty form
 * by cutting a hex string into fixed-size items and hands back what does not fit, so a caller can
 * chain records. OutputPantbRec writes the items and then the other fields as one comma-separated
 * line.
 */
using System;
using System.Collections.Generic;

namespace SCSchemaUpdate
{
    public class Mdeal1Rec
    {
        string otherFields;
        int mdcontLen;
        List<MdcontItem> aMi = new List<MdcontItem>();

        public Mdeal1Rec(ref string fields,int numMdcont)
        {
            int i;
            string findStr, mdcontStr;
            for (i = 0; i < numMdcont; i++)
            {
                findStr = "MDCONT" + (i == 0 ? "" : i.ToString());
                mdcontStr = PantbObject.GetFieldValue(findStr, ref fields);
                // Reading stops at the first MDCONT whose value starts with "0x00", so later items
                // are not read even if numMdcont allows more.
                if (mdcontStr.StartsWith("0x00"))
                {
                    break;
                }
                aMi.Add(new MdcontItem(i,ref fields));
            }
            otherFields = fields.Substring(fields.IndexOf("MIDNUM"));
            PantbObject.MakeStringForSetFields(ref otherFields, ref otherFields);
            int mdcontPos = fields.IndexOf("MDCONT");
            int spacePos = fields.IndexOf(" ", mdcontPos);
            int spacePos2 = fields.IndexOf(" ", spacePos + 1);
            int spacePos3 = fields.IndexOf(" ", spacePos2 + 1);
            // The item length is the third space-separated token after the first "MDCONT", that
            // is, the text between the second and third spaces.
            mdcontLen = int.Parse(fields.Substring(spacePos2 + 1, spacePos3 - spacePos2 - 1));
        }

        public Mdeal1Rec(int mdcontLen, string otherFields,int mseq)
        {
            this.mdcontLen = mdcontLen;
            this.otherFields = otherFields;
            ChangeMseq(mseq);
        }

        public string AddMdcont(string mdcontStr, int maxDContNum, ref int objNum)
        {
            string newMdcontStr = mdcontStr;
            while (aMi.Count < maxDContNum)
            {
                // Each item holds (mdcontLen - 3) * 2 hex characters. With mdcontLen 10 and a
                // maximum of 3 items, a 30-character string gives items numbered 0 and 1 and a
                // padded item 2, and the method returns null. With a maximum of 2, the last 2
                // characters are returned and objNum is left at 2, so the next record continues
                // the numbering.
                if (newMdcontStr.Length < (mdcontLen - 3) * 2)
                {
                    newMdcontStr = newMdcontStr.PadRight((mdcontLen - 3) * 2, '0');
                    aMi.Add(new MdcontItem(aMi.Count, objNum, newMdcontStr));
                    newMdcontStr = null;
                    break;
                }
                aMi.Add(new MdcontItem(aMi.Count, objNum, newMdcontStr.Substring(0, (mdcontLen - 3) * 2)));
                newMdcontStr = newMdcontStr.Substring((mdcontLen - 3) * 2);
                if (newMdcontStr == "")
                {
                    break;
                }
                
                objNum++;
            }
            if ((newMdcontStr != null) && (newMdcontStr != ""))
            {
                return newMdcontStr;
            }
            return null;
        }

        public string OutputPantbRec()
        {
            string outstr = "";
            for (int i = 0; i < aMi.Count; i++)
            {
                if (i != 0)
                {
                    outstr += ",";
                }
                outstr += aMi[i].OutPantbString(mdcontLen);
            }
            outstr += "," + otherFields;
            return outstr;
        }

        public string OtherFields
        {
            get { return otherFields; }
        }

        public int DContNum
        {
            get { return aMi.Count; }
        }

        public void ChangeMseq(int mseq)
        {
            int mseqPos = otherFields.IndexOf("MSEQ");
            int spacePos = otherFields.IndexOf(" ", mseqPos);
            int commaPos = otherFields.IndexOf(",", spacePos);
            // A comma must follow the MSEQ value. For example, "MSEQ 12,X" with mseq 5 becomes
            // "MSEQ 5,X".
            otherFields = otherFields.Substring(0, spacePos+1) + mseq.ToString() + otherFields.Substring(commaPos);
        }

        public List<MdcontItem> MDCont
        {
            get { return aMi; }
        }
    }
}
