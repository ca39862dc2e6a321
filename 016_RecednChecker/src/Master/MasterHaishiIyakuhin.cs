/*
 * Reads a Shift_JIS comma-separated file into a dictionary keyed by each row's sixth column,
 * keeping its second and fifth columns; Init must run before lookups.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;

namespace RecednChecker.Master
{
	public class MasterHaishiIyakuhin:IMaster
	{

		public void Init(string path)
		{
			using (StreamReader sr = new StreamReader(path, Encoding.GetEncoding("shift_jis"))) {
				string line;
				while ((line = sr.ReadLine()) != null) {
					string[] columns = line.Split(',');
					for (int i = 0; i < columns.Length; i++) {
						columns[i] = columns[i].Trim('"');
					}
					int dencd = int.Parse(columns[5]);

					// Add throws on a repeated key, and int.Parse throws on a non-numeric field
					// such as a header, so either aborts Init.
					org.Add(dencd, RecordHaishiIyakuhin.Make(columns));

				}
			}

		}



		internal RecordHaishiIyakuhin this[int dencd] {
			get {
				if (org.ContainsKey(dencd)) {
					return org[dencd];
				}
				else {
					// This is null for a class, so callers must check.
					return default(RecordHaishiIyakuhin);
				}
			}
		}
		// マスタデータ格納クラス
		private Dictionary<int, RecordHaishiIyakuhin> org = new Dictionary<int, RecordHaishiIyakuhin>();

	}

	class RecordHaishiIyakuhin
	{
		internal readonly string Name;

		internal readonly int YYYYMMDD;


		private RecordHaishiIyakuhin(string Name, int YYYYMMDD)
		{
			this.Name = Name;

			this.YYYYMMDD = YYYYMMDD;


		}

		internal static RecordHaishiIyakuhin Make(string[] columns)
		{
			return new RecordHaishiIyakuhin(
			  columns[1],
			  int.Parse(columns[4]));

		}


	}


}
