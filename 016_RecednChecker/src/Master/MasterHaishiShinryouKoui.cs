/*
 * Loads a comma-separated Shift_JIS master file into a dictionary keyed by the integer in column
 * 5. Each entry keeps the name from column 1 and an integer date from column 4. Internal callers
 * look a code up through the indexer, which returns null when the code is absent. Init must run
 * before any lookup can succeed. A second Init adds to the same dictionary and throws on any key
 * that is already present.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;

namespace RecednChecker.Master
{
    /// <summary>
    /// 廃止診療行為（基本＋材料）
    /// </summary>
    public class MasterHaishiShinryouKoui : IMaster
    {
        /// <summary>
        /// 廃止診療行為
        /// </summary>
        /// <param name="path"></param>
        public void Init(string path)
        {
            // Decodes the file as Shift_JIS; each line is split on every comma, and surrounding
            // double quotes are trimmed from each piece.
            using (StreamReader sr = new StreamReader(path, Encoding.GetEncoding("shift_jis")))
            {
                string line;
                while ((line = sr.ReadLine()) != null)
                {
                    string[] columns = line.Split(new char[] { ',' });
                    for (int i = 0; i < columns.Length; i++)
                    {
                        columns[i] = columns[i].Trim(new char[] { '\"' });
                    }
                    // int.Parse throws FormatException if column 5 is not an integer, and
                    // Dictionary.Add throws ArgumentException if the same code appears twice.
                    // Either error ends the load with the entries read so far kept.
                    int key = int.Parse(columns[5]);
                    org.Add(key, RecordHaishiShinryouKoui.Make(columns));

                }
            }
        }

        /// <summary>
        /// Returns null rather than throwing when the code is not in the table, so callers must
        /// test for null.
        /// </summary>
        internal RecordHaishiShinryouKoui this[int dencd]
        {
            get
            {
                if (org.ContainsKey(dencd))
                {
                    return org[dencd];
                }
                else
                {
                    return null;
                }
            }
        }

        Dictionary<int, RecordHaishiShinryouKoui> org = new Dictionary<int, RecordHaishiShinryouKoui>();
    }

    /// <summary>
    /// 廃止診療行為レコードクラス
    /// </summary>
    class RecordHaishiShinryouKoui
    {
        internal readonly string Name;
        internal readonly int YYYYMMDD;

        RecordHaishiShinryouKoui(string Name,int YYYYMMDD)
        {
            this.Name = Name;
            this.YYYYMMDD = YYYYMMDD;
        }
                
        public static RecordHaishiShinryouKoui Make(string[] columns)
        {
            // Column 1 becomes Name and column 4 is parsed as the date, which throws if that
            // column is not an integer.
            return new RecordHaishiShinryouKoui(columns[1], int.Parse(columns[4]));
        }


    }
}
