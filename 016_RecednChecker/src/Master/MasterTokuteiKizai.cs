/*
 * Builds an int-keyed table of RecordTokuteiKizai from a Shift_JIS CSV master keyed by its third
 * column, then optionally adds rows from a second CSV keyed by its first column and built through
 * MakeFromRousai. Lookups through the indexer yield null for unknown codes, and AddFromCsvString
 * inserts or replaces one main-layout row.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;

namespace RecednChecker.Master
{
    public class MasterTokuteiKizai: IMaster
    {
        Dictionary<int, RecordTokuteiKizai> org = new Dictionary<int, RecordTokuteiKizai>();
        /// <summary>
        /// 労災分のない特定器材マスタを読み込む
        /// </summary>
        public void Init(string path)
        {
            // A null second path skips the second file.
            Init(path, null);
        }
        public void Init(string smaster_path, string rmaster_path)
        {
            using (StreamReader sr = new StreamReader(smaster_path, Encoding.GetEncoding("shift_jis")))
            {
                string line;
                while ((line = sr.ReadLine()) != null)
                {
                    string[] columns = line.Split(',');
                    for (int i = 0; i < columns.Length; i++)
                        columns[i] = columns[i].Trim('\"');
                    // int.Parse throws on a non-numeric third column, so a header or blank line
                    // aborts the load, and a duplicate code makes org.Add throw.
                    int key = int.Parse(columns[2]);
                    org.Add(key, RecordTokuteiKizai.Make(columns));
                }
            }

            // A missing second file is skipped without notice, leaving only the main master.
            if (rmaster_path != null && File.Exists(rmaster_path))
            {
                using (StreamReader sr = new StreamReader(rmaster_path, Encoding.GetEncoding("shift_jis")))
                {
                    string line;
                    while ((line = sr.ReadLine()) != null)
                    {
                        string[] columns = line.Split(',');
                        for (int i = 0; i < columns.Length; i++)
                            columns[i] = columns[i].Trim('\"');
                        int key;
                        // Rows whose first column is not an integer, such as a header, are
                        // skipped.
                        if (int.TryParse(columns[0], out key))
                        {
                            try
                            {
                                // A code already loaded from the main file, or a row
                                // MakeFromRousai cannot parse, lands in the catch, which shows the
                                // key and row in a message box and moves on, so the main file's
                                // entry is kept.
                                org.Add(key, RecordTokuteiKizai.MakeFromRousai(columns));
                            }
                            catch
                            {
                                System.Windows.Forms.MessageBox.Show("key:" + key + Environment.NewLine + "columns:" + string.Join(",", columns));
                            }
                        }
                    }
                }
            }
        }

        public void AddFromCsvString(string csvString)
        {
            string[] columns = csvString.Split(',');
            for (int i = 0; i < columns.Length; i++)
                columns[i] = columns[i].Trim('\"');
            int key = int.Parse(columns[2]);
            if (!(org.ContainsKey(key)))
                org.Add(key, RecordTokuteiKizai.Make(columns));
            else
                org[key] = RecordTokuteiKizai.Make(columns);
        }

        /// <summary>
        /// Absent codes give null rather than an exception, so callers must null-check.
        /// </summary>
        public RecordTokuteiKizai this[int dencd]
        {
            get
            {
                if (org.ContainsKey(dencd))
                    return org[dencd];
                else
                    return null;
            }
        }
    }


    public class RecordTokuteiKizai
    {
        public readonly int TanniCode;
        public readonly int KingakuShubetsu;
        public readonly double Kingaku;
        public readonly string Name;
        public readonly string KeikaSochiNengappi;

        private RecordTokuteiKizai(int TanniCode, int KingakuShubetsu, double Kingaku, string Name, string KeikaSochiNengappi)
        {
            this.TanniCode = TanniCode;
            this.KingakuShubetsu = KingakuShubetsu;
            this.Kingaku = Kingaku;
            this.Name = Name;
            this.KeikaSochiNengappi = KeikaSochiNengappi;
        }

        static public RecordTokuteiKizai Make(string[] columns)
        {
            // Main-file layout, zero-based: unit code from column 7, amount kind from 10, amount
            // from 11, name from 4 and KeikaSochiNengappi from 28; a row with fewer than 29
            // columns throws.
            return new RecordTokuteiKizai(int.Parse(columns[7]), int.Parse(columns[10]), double.Parse(columns[11]),columns[4], columns[28]);
        }

        static public RecordTokuteiKizai MakeFromRousai(string[] columns)
        {
            // Second-file layout differs: unit code from column 3, amount kind from 2, name from
            // 1, with Kingaku fixed at 0 and KeikaSochiNengappi empty.
            return new RecordTokuteiKizai(int.Parse(columns[3]), int.Parse(columns[2]), 0d, columns[1], "");
        }

    }

}
