/*
 * Loads a comma-separated Shift_JIS master into a dictionary keyed by the text of column 2,
 * keeping every trimmed column as the value. Init adds lines from a file. AddFromCsvString adds or
 * replaces a single line, so a later AddFromCsvString wins over a file entry with the same key.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;

namespace RecednChecker.Master
{
    /// <summary>
    /// 傷病名マスター
    /// </summary>
    public class MasterShoubyoumei : IMaster
    {
        public void Init(string path)
        {
            // Each line is split on every comma, and surrounding double quotes are trimmed from
            // each piece.
            using (StreamReader sr = new System.IO.StreamReader(path, System.Text.Encoding.GetEncoding("shift_jis")))
            {
                string s;

                while ((s = sr.ReadLine()) != null)
                {
                    string[] columns = s.Split(new char[] { ',' });
                    for (int i = 0; i < columns.Length; i++)
                    {
                        columns[i] = columns[i].Trim(new char[] { '\"' });

                    }
                    //数値ではないので、Parseは行わず
                    string key = columns[2];
                    // Add throws ArgumentException if two lines of the file share the same column
                    // 2. A line with fewer than three columns throws when its key is read.
                    org.Add(key, columns);
                }
            }
        }

        public void AddFromCsvString(string csvString)
        {
            string[] columns = csvString.Split(new char[] { ',' });
            for (int i = 0; i < columns.Length; i++)
            {
                columns[i] = columns[i].Trim(new char[] { '\"' });

            }
            //数値ではないので、Parseは行わず
            string key = columns[2];
            // Unlike Init, a repeated key here replaces the stored columns instead of throwing.
            if (!org.ContainsKey(key))
            {
                org.Add(key, columns);
            }
            else
            {
                org[key] = columns;
            }

        }


        Dictionary<string, string[]> org = new Dictionary<string, string[]>();
    }
}
