/*
 * Appends one comma-separated line per reported error to a file that the constructor deletes
 * first. Each call opens, appends and closes the file in the system default encoding.
 */
using System.Text;
using System.IO;

namespace RecednChecker
{
	class CsvErrorWriter : ErrorWriter
	{
		private string fileName;
		/// <summary>
		/// Sequence number written as the first column. It starts at 1 and goes up by one after
		/// each written line.
		/// </summary>
		private int counter = 1;

		internal CsvErrorWriter(string fileName)
		{
			this.fileName = fileName;

			if (File.Exists(fileName))
			{
				File.Delete(fileName);
			}
		}

		public void ErrorOut(ErrorID id, int ShinryoTsuki, int PaperID, int line, int pidnum, string pname, string RSikibetsu, int column, string errmsg, string handling)
		{
			using (StreamWriter outputFile = new StreamWriter(fileName, true, System.Text.Encoding.Default))
			{
				string str = string.Format("{0},{1},{2},{3},{4},{5},{6},{7},{8},{9},{10}",
					counter, ShinryoTsuki, PaperID, line, pidnum, pname, RSikibetsu, column, id, errmsg, handling);
				outputFile.WriteLine(str);
			}
			counter++;
		}
	}
}
