/*
 * Gathers HENRecord rows into one receipt whose Line is that of the record passed to the
 * constructor; Check writes nothing to the ErrorWriter.
 */
using System;
using System.Collections.Generic;

namespace RecednChecker
{
    /// <summary>
    /// 返戻レセプトであることを表すクラスです。
    /// </summary>
    public class HenreiReceipt : IReceipt, ICheckable
    {
        List<HENRecord> hen = new List<HENRecord>();

        int _line;
        public HenreiReceipt(HENRecord hr)
        {
            hen.Add(hr);
            this._line = hr.Line;
        }
        public void Add(PelsaliaRecord dr)
        {
            // Any other record type aborts with an exception that names its line, so callers must
            // send only HENRecord rows here.
            if (dr is HENRecord)
                hen.Add(dr as HENRecord);
            else
                throw new Exception(dr.Line + "行目の返戻レコード以外のレコードを返戻レセプトに追加しようとしています。");
        }

        public void Check(ErrorWriter ew)
        {

        }
        public int Line
        {
            get { return this._line; }
        }
    }
}
