/*
 * Loads a Shift_JIS CSV master into a dictionary that maps each row's third column to all of that
 * row's columns with their double quotes stripped, and lets single CSV rows be merged in
 * afterwards.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;

namespace RecednChecker.Master
{

    public class MasterShushokugo : IMaster
    {
        Dictionary<string, string[]> org = new Dictionary<string, string[]>();
        public void Init(string path)
        {
            using (StreamReader sr = new StreamReader(path, Encoding.GetEncoding("shift_jis")))
            {
                string line;
                while ((line = sr.ReadLine()) != null)
                {
                    string[] columns = line.Split(',');
                    for (int i = 0; i < columns.Length; i++)
                        columns[i] = columns[i].Trim('\"');
                    string key = columns[2];
                    // Dictionary.Add throws on a repeated key, so two rows sharing the third
                    // column stop the load.
                    org.Add(key, columns);
                }
            }
        }

        public void AddFromCsvString(string csvString)
        {
            string[] columns = csvString.Split(',');
            for (int i = 0; i < columns.Length; i++)
                columns[i] = columns[i].Trim('\"');
            string key = columns[2];
            // Unlike Init, a row whose key already exists overwrites the stored columns instead of
            // failing.
            if (!(org.ContainsKey(key)))
                org.Add(key, columns);
            else
                org[key] = columns;
        }
    }

}
