/*
 * Loads a Shift_JIS CSV into memory, mapping the text in each line's third column to that line's
 * whole column array, with double quotes trimmed from both ends of every column. Init fills the
 * map from a file, and AddFromCsvString merges one record later, replacing any row with the same
 * key.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;

namespace RecednChecker.Master
{
    public class MasterChouzaiKoui : IMaster
    {
        private Dictionary<string, string[]> org = new Dictionary<string, string[]>();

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

                    var key = columns[2];
                    // Dictionary.Add throws ArgumentException on a repeated key, so the load stops
                    // at the second row that shares a column-2 value. A line with fewer than three
                    // columns throws IndexOutOfRangeException at the line above.
                    this.org.Add(key, columns);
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

            var key = columns[2];
            if (!this.org.ContainsKey(key))
                this.org.Add(key, columns);
            else
                this.org[key] = columns;
        }

    }
}
