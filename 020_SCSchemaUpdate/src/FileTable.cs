/*
 * Loads a Shift_JIS table named file.tbl once, when the single shared instance is built, and uses
 * its "#define" lines to turn bare file names into full paths. The constructor works in order. It
 * loads the table first, because ReadHomeDat and the hoken.ini lookup both resolve their files
 * through GetPath. ReadHomeDat then keeps three values from home.dat for the read-only properties.
 * A read failure shows a warning box and construction carries on, so lookups fall back to bare
 * names and the values keep their defaults.
 */
using System;
using System.IO;
using System.Text;
using System.Windows.Forms;
using System.Collections.Specialized;

namespace SCSchemaUpdate
{
    public class FileTable
    {
        public string HokenIniPath
        {
            get
            {
                return hokenIniPath;
            }
        }
        public int KenBango
        {
            get
            {
                return kenBango;
            }
        }
        public int DBHNDL
        {
            get
            {
                return dbhndl;
            }
        }
        public string IryouKikanStr
        {
            get
            {
                return iryouKikan;
            }
        }

        /// <summary>
        /// Built by the static initializer, so the file reads and any warning boxes happen when the
        /// class is first used; GetInstance hands out this one object.
        /// </summary>
        private static FileTable fileTable = new FileTable();
        private string hokenIniPath;
        private int kenBango;
        private int dbhndl;
        private string iryouKikan;

        /// <summary>
        /// Raw lines of file.tbl in file order; GetPath scans them and takes the first line that
        /// matches.
        /// </summary>
        private StringCollection fileTblArr = new StringCollection();

        private FileTable()
        {
            try
            {
                using (StreamReader file = new StreamReader("file.tbl", Encoding.GetEncoding("Shift_JIS")))
                {
                    string line = file.ReadLine();
                    while (line != null)
                    {
                        fileTblArr.Add(line);
                        line = file.ReadLine();
                    }
                }
            }
            catch (Exception e)
            {
                if (e is FileNotFoundException)
                {
                    MessageBox.Show("file.tbl が見つかりません", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                }
                else
                {
                    MessageBox.Show(e.Message, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                }
            }

            ReadHomeDat();

            hokenIniPath = GetPath("hoken.ini");
        }

        public static FileTable GetInstance()
        {
            return fileTable;
        }

        /// <summary>
        /// Returns the first matching "#define" path, or fileName unchanged when nothing matches.
        /// The extension is everything after the first dot, or the whole name if there is no dot.
        /// Example: "home.dat" with "#define  D:\X\*.dat" gives "D:\X\*.dat" from RemoveDefine;
        /// cutting 2 + 3 characters leaves "D:\X\", and the result is "D:\X\home.dat".
        /// </summary>
        public string GetPath(string fileName)
        {
            string ext = fileName.Substring(fileName.IndexOf(".") + 1);

            foreach (string line in fileTblArr)
            {
                if (line.StartsWith("#define"))
                {
                    // A wildcard line names one directory for every file with this extension and
                    // is matched case-insensitively.
                    if (line.EndsWith(@"\*." + ext, StringComparison.CurrentCultureIgnoreCase))
                    {
                        string retStr = RemoveDefine(line);
                        retStr = retStr.Substring(0, retStr.Length - 2 - ext.Length);
                        retStr = retStr + fileName;

                        return retStr;
                    }
                    else if (line.EndsWith(fileName, StringComparison.CurrentCultureIgnoreCase))
                    {
                        return RemoveDefine(line);
                    }
                }
            }

            return fileName;
        }

        /// <summary>
        /// Strips the 7-character "#define" keyword, then any run of half-width or full-width
        /// (U+3000) spaces after it; other lines come back unchanged.
        /// </summary>
        private string RemoveDefine(string sLine)
        {
            if (!sLine.StartsWith("#define"))
            {
                return sLine;
            }

            int startPos = 7;
            while ((sLine[startPos] == ' ' || sLine[startPos] == '　') && startPos < sLine.Length)
            {
                startPos++;
            }

            return sLine.Substring(startPos);
        }

        /// <summary>
        /// Keys match by prefix, and the value is whatever follows the first "="; with no "=", the
        /// whole line is the value. A later line overrides an earlier one, and keys never found
        /// keep 0 or null.
        /// </summary>
        private void ReadHomeDat()
        {
            var file = new StringCollection();

            var homeDatPath = GetPath("home.dat");
            if (homeDatPath == null)
            {
                return;
            }

            try
            {
                using (StreamReader sr = new StreamReader(homeDatPath, Encoding.GetEncoding("Shift_JIS")))
                {
                    string line = sr.ReadLine();
                    while (line != null)
                    {
                        file.Add(line);
                        line = sr.ReadLine();
                    }
                }
            }
            catch (Exception e)
            {
                if (e is FileNotFoundException)
                {
                    MessageBox.Show("home.dat が見つかりません", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                }
                else
                {
                    MessageBox.Show(e.Message, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                }
            }

            // Runs even after a read failure, over whatever lines were collected before it.
            foreach (var line in file)
            {
                if (line.StartsWith("home_str9"))
                {
                    // An empty or non-numeric value is skipped and leaves the current value.
                    int parsed;
                    if (int.TryParse(line.Substring(line.IndexOf("=") + 1), out parsed))
                    {
                        kenBango = parsed;
                    }
                }
                else if (line.StartsWith("DRS_DBHNDL"))
                {
                    int parsed;
                    if (int.TryParse(line.Substring(line.IndexOf("=") + 1), out parsed))
                    {
                        dbhndl = parsed;
                    }
                }
                else if (line.StartsWith("home_str3"))
                {
                    // Stored as raw text, so an empty value gives an empty string, not null.
                    iryouKikan = line.Substring(line.IndexOf("=") + 1);
                }

            }
        }
    }
}
