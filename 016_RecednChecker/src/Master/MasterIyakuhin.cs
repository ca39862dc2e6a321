/*
 * Loads a Shift_JIS CSV into a map from the integer in each line's third column to a
 * RecordIyakuhin built from columns 4, 10, 11 and 30, and serves lookups by that integer. Init
 * throws on a repeated key, while AddFromCsvString replaces an existing entry. The indexer returns
 * null for a key that is not loaded.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;

namespace RecednChecker.Master
{
    public class MasterIyakuhin : IMaster
    {
        private Dictionary<int, RecordIyakuhin> org = new Dictionary<int, RecordIyakuhin>();

        public void Init(string path)
        {
            using (var sr = new StreamReader(path, Encoding.GetEncoding("shift_jis")))
            {
                string line;
                while ((line = sr.ReadLine()) != null)
                {
                    string[] columns = line.Split(',');
                    for (int i = 0; i < columns.Length; i++)
                        columns[i] = columns[i].Trim('"');

                    // Int32.Parse throws FormatException on a non-numeric column, so a header line
                    // would stop the load. Leading zeros are dropped, so "0012" and "12" both give
                    // the key 12.
                    int dencd = Int32.Parse(columns[2]);
                    this.org.Add(dencd, RecordIyakuhin.Make(columns));
                }
            }
        }

        /// <summary>
        /// CSVレコード（文字列）からデータを上書きする
        /// </summary>
        /// <param name="csvString"></param>
        public void AddFromCsvString(string csvString)
        {
            string[] columns = csvString.Split(',');
            for (int i = 0; i < columns.Length; i++)
                columns[i] = columns[i].Trim('"');

            int dencd = Int32.Parse(columns[2]);
            if (!this.org.ContainsKey(dencd))
                this.org.Add(dencd, RecordIyakuhin.Make(columns));
            else
                this.org[dencd] = RecordIyakuhin.Make(columns);
        }

        /// <summary>
        /// 医薬品レコードを返す。存在しない医薬品コードの場合はnullを返す。
        /// </summary>
        /// <param name="dencd"></param>
        /// <returns></returns>
        public RecordIyakuhin this[int dencd]
        {
            get
            {
                // An unknown code gives null rather than an exception, so callers must test the
                // result before reading its fields.
                if (this.org.ContainsKey(dencd))
                    return this.org[dencd];
                else
                    return null;
            }
        }
    }

    public class RecordIyakuhin
    {
        public readonly string Name;
        public readonly int KingakuShubetsu;
        public readonly double Kingaku;
        public readonly int HaishiNengappi;

        private RecordIyakuhin(string Name, int KingakuShubetsu, double Kingaku, int HaishiNengappi)
        {
            this.Name = Name;
            this.KingakuShubetsu = KingakuShubetsu;
            this.Kingaku = Kingaku;
            this.HaishiNengappi = HaishiNengappi;
        }

        /// <summary>
        /// The row needs at least 31 columns, or an IndexOutOfRangeException is thrown. Columns 10
        /// and 30 must parse as Int32 and column 11 as a double, or Make throws. Double.Parse
        /// follows the current culture's decimal separator.
        /// </summary>
        public static RecordIyakuhin Make(string[] columns)
        {
            return new RecordIyakuhin(
                columns[4],
                Int32.Parse(columns[10]),
                Double.Parse(columns[11]),
                Int32.Parse(columns[30])
                );
        }
    }
}
