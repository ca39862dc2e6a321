/*
 * Reads the file.tbl under DrsDir\win3 as Shift-JIS text to find the folder that holds the Kh*.DBF
 * files. It first looks for a line naming kh*.dbf, then falls back to the first line naming a
 * \*.dbf outside the odbc folder, strips "#define" and the file mask, and swaps \drs for DrsDir.
 * If the result is a network path naming the server from the server's drs.ini, and DrsDir is not
 * already the server folder from Env.Read, the lookup repeats against that folder. Exceptions are
 * reported through comfn.MessageBoxShow, and whatever was found so far is returned.
 */
using System;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using System.IO;

namespace gardalio {
    class DrsFileTable {
        public static string getFiletblKHdir(string DrsDir) {
            string dirkh = "";
            string filetbl = DrsDir + "\\win3\\file.tbl";
            // A missing table gives the same empty result as a table with no matching line.
            if (File.Exists(filetbl) == false) {
                return "";
            }

            try {
                // Kh*.DBFが指定されている行を探す
                using (StreamReader reader = new StreamReader(filetbl, Encoding.GetEncoding("Shift-JIS"))) {
                    // Peek returns -1 at the end of the stream, so lines are read until then or
                    // until a match breaks out.
                    while (-1 < reader.Peek()) {
                        string s = reader.ReadLine();
                        if (s.ToLower().Contains("kh*.dbf")) {
                            // Example: "#define \drs\data\kh*.dbf" is lower-cased, loses "#define"
                            // and "\kh*.dbf", and trims to "\drs\data".
                            dirkh = s.ToLower().Replace("#define", "").Replace(@"\kh*.dbf", "").Trim();
                            // ドライブ文字列に置き換える
                            if (dirkh.ToLower().StartsWith(@"\drs", StringComparison.Ordinal)) {
                                // Replace swaps every \drs in the lower-cased path, so with DrsDir
                                // "C:\DRS" the example becomes "C:\DRS\data".
                                dirkh = dirkh.ToLower().Replace(@"\drs", DrsDir);
                            }
                            break;
                        }
                    }
                }

                // Kh*.DBFの指定行が見つからない場合
                if (dirkh == "") {
                    // *.DBFが指定されている行を探す
                    using (StreamReader reader = new StreamReader(filetbl, Encoding.GetEncoding("Shift-JIS"))) {
                        while (-1 < reader.Peek()) {
                            string s = reader.ReadLine();
                            // Lines for the odbc folder are skipped, so the first other \*.dbf
                            // line is used.
                            if (s.ToLower().Contains(@"\*.dbf") && !s.ToLower().Contains(@"\odbc\*.dbf")) {
                                dirkh = s.ToLower().Replace("#define", "").Replace(@"\*.dbf", "").Trim();
                                // ドライブ文字列に置き換える
                                if (dirkh.ToLower().StartsWith(@"\drs", StringComparison.Ordinal)) {
                                    dirkh = dirkh.ToLower().Replace(@"\drs", DrsDir);
                                }
                                break;
                            }
                        }
                    }
                }

                // ネットワーク上の自サーバーを指す場合はサーバー側のfile.tblから取得
                EnvXml env = Env.Read();
                if (env != null) {
                    if (dirkh.StartsWith(@"\\\", StringComparison.Ordinal)) {
                        string netNameIni = env.ServerDrsDir + @"\win3\drs.ini";
                        if (System.IO.File.Exists(netNameIni)) {
                            IniFile kini = new IniFile(netNameIni);
                            // With no NetName the key is empty, so any path with the
                            // three-backslash prefix passes the name check below.
                            string netkeyname = kini.GetValue("dbman", "NetName", "").Trim();
                            if (dirkh.ToLower().Contains(@"\\\" + netkeyname.ToLower())
                                && !string.Equals(DrsDir, env.ServerDrsDir, StringComparison.OrdinalIgnoreCase)) {
                                // When the name matches this server, the server's own file table
                                // is read instead. If the server's table again points at this
                                // server, the path found there is returned as it is.
                                dirkh = DrsFileTable.getFiletblKHdir(env.ServerDrsDir);
                            }
                        }
                    }
                }

            } catch (Exception e) {
                // The error is not rethrown, so dirkh keeps any value found before the failure.
                comfn.MessageBoxShow(e.Message, "DrsFileTable.getFiletblKHdir()");
            }
            return dirkh;
        }
    }
}
