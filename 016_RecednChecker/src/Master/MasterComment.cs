/*
 * Loads comment master rows into a dictionary keyed by three joined fields, either from a
 * Shift_JIS file or one CSV string at a time, removing leading and trailing double quotes from
 * each field first.
 */
using System;
using System.IO;
using System.Text;
using System.Collections.Generic;

namespace RecednChecker.Master
{
  public class MasterComment : IMaster
  {
    
    private Dictionary<string, string[]> org = new Dictionary<string, string[]>();
		
		public void Init(string path) {
			using (StreamReader reader = new StreamReader(path, Encoding.GetEncoding("shift_jis"))) {
			   string line;
			    while ((line = reader.ReadLine()) != null) {
			    	string[] ss = line.Split(',');
			    	for (int j = 0; j < ss.Length; j++) {
			    		ss[j] = ss[j].Trim(new char[] {'"'});
			    	}
          string key = "";
          key = ss[2] + ss[3] +ss[4];
					// Dictionary.Add throws on a repeated key, and a line with fewer than five
					// fields fails on the index; AddFromCsvString overwrites instead.
					org.Add(key, ss);
				}
			}
		}

    public void AddFromCsvString(string csvString)
    {
      // CSV文字列を直接マスタに追加
      string[] ss = csvString.Split(',');
      for (int j = 0; j < ss.Length; j++) {
        ss[j] = ss[j].Trim(new char[] {'"'});
      }

      // As in Init, rows added here are keyed by fields 2 to 4 joined.
      string key = ss[2] + ss[3] + ss[4];
      if (!org.ContainsKey(key)) {
        org.Add(key, ss);
      } else {
        org[key] = ss; // 重複する場合は上書き（DBの順序を尊重）
      }
    }
	}
}
