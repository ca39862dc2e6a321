/*
 * Repacks the MDCONT items of a group of records into new records with a different item length.
 * ConvertFieldLen joins the payloads back into whole objects. It then feeds each object through
 * Mdeal1Rec.AddMdcont, opening a new record whenever one fills, and replaces the group's records
 * with the result.
 */
using System;
using System.Collections.Generic;

namespace SCSchemaUpdate
{
    class MdealSameKeyGroup
    {
        int midnum;
        int mvisit;
        Boolean bAfter50000;
        int mdcontNum;
        List<Mdeal1Rec> aMRec = new List<Mdeal1Rec>();

        public MdealSameKeyGroup(int midnum, int mvisit, Boolean bAfter50000, int mdcontNum)
        {
            this.midnum = midnum;
            this.mvisit = mvisit;
            this.mdcontNum = mdcontNum;
            this.bAfter50000 = bAfter50000;
        }

        public List<Mdeal1Rec> MdealRecs
        {
            get { return aMRec; }
        }

        public void ConvertFieldLen(int newFldLen)
        {
            List<string> aMdconts = new List<string>();
            string otherFields = "";
            string concanetedStr = null;
            for (int i = 0; i < aMRec.Count; i++)
            {
                Mdeal1Rec mRec = aMRec[i];
                otherFields = mRec.OtherFields;
                for (int j = 0; j < mRec.DContNum; j++)
                {
                    MdcontItem mItem = mRec.MDCont[j];
                    // An item numbered 0 starts a new object, so the text gathered so far is
                    // closed off. Items with other numbers extend the current object, even across
                    // records.
                    if (mItem.ObjectNo == 0 && concanetedStr != null)
                    {
                        aMdconts.Add(concanetedStr);
                        concanetedStr = null;
                    }
                    concanetedStr += mItem.ObjectStr;
                }
            }
            if (concanetedStr != null)
            {
                aMdconts.Add(concanetedStr);
            }
            aMRec.Clear();
            int mseq = 0;
            if (bAfter50000)
            {
                mseq = 50000;
            }
            // New records copy the last old record's other fields with MSEQ rewritten. MSEQ counts
            // up from 0, or from 50000 when bAfter50000 is set. With no records, otherFields is
            // empty and holds no MSEQ.
            Mdeal1Rec newMRec = new Mdeal1Rec(newFldLen, otherFields, mseq);

            for (int i = 0; i < aMdconts.Count; i++)
            {
                concanetedStr = aMdconts[i];
                int objNum = 0;
                string nextMdcont = newMRec.AddMdcont(concanetedStr, mdcontNum, ref objNum);
                while (nextMdcont != null)
                {
                    aMRec.Add(newMRec);
                    mseq++;
                    newMRec = new Mdeal1Rec(newFldLen, otherFields, mseq);
                    nextMdcont = newMRec.AddMdcont(nextMdcont, mdcontNum, ref objNum);
                }
                // A record that is exactly full is closed here, so the next object starts in a
                // fresh record. Otherwise the next object is packed after this one in the same
                // record, with its numbering restarting at 0.
                if (newMRec.DContNum == mdcontNum)
                {
                    aMRec.Add(newMRec);
                    mseq++;
                    newMRec = new Mdeal1Rec(newFldLen, otherFields, mseq);
                }
            }
            if (newMRec.DContNum != 0)
            {
                aMRec.Add(newMRec);
            }
        }
    }
}
