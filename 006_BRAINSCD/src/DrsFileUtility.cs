/*
 * Reads the settings returned by Env.ReadEnvXml to find and parse text files in the DRS
 * installation. File.tbl yields a UNC share path, and home.dat yields a numbered home string.
 * UPDAGENT<version>.log is looked up in that share or in the DRS folder, and copyLogfile copies a
 * log into a per-version folder under a name tagged with the host name. Every method swallows
 * exceptions and returns an empty string or false, so a missing registry entry or file looks the
 * same as "no result". getFiletblCommonName feeds checkUpdateAgent; the other methods stand alone.
 */
using System;
using System.Text;
using System.IO;
using System.Windows.Forms;
using Microsoft.Win32;



namespace BRAINSファイル更新CDコピー
{
    #region DRS関連
    class DrsFileUtility
    {
        #region File.tblの中からドライブ以下の最後のディレクトリ名を取得する
        /// <summary>
        /// Scans every line of File.tbl and keeps the trimmed path from the last line that has a
        /// double backslash but no triple backslash. When that path contains drs in any case, it is
        /// cut back to the folder whose name holds drs, e.g. \\srv\drs01\data becomes \\srv\drs01.
        /// </summary>
        public static string getFiletblCommonName(string DrsDir = "")
        {
            string gRet = "";
            try
            {
                // An empty argument means the DRS folder from the registry settings; if ReadEnvXml
                // returns null, this throws and the method returns an empty string.
                if (DrsDir == "")
                {
                    EnvXml envItem = Env.ReadEnvXml();
                    DrsDir = envItem.DrsDir;
                }

                string res = "";
                string line = "";
                using (StreamReader sr = new StreamReader(DrsDir + "\\win3\\File.tbl", System.Text.Encoding.GetEncoding("Shift-JIS")))
                {
                    while (sr.Peek() > -1)
                    {
                        line = sr.ReadLine();
                        if (line.IndexOf(@"\\") >= 0 && line.IndexOf(@"\\\") < 0)
                        {
                            res = line.Substring(line.IndexOf(@"\\"));
                            res = res.Trim();
                            if (res.ToLower().IndexOf("drs") >= 0)
                            {
                                string drsd;
                                string chdd;
                                // res starts with the double backslash, so its first backslash is
                                // at index 0, and this takes everything up to and including drs.
                                drsd = res.Substring(res.IndexOf(@"\"), res.ToLower().IndexOf("drs") + 3);
                                res = res.Substring(res.ToLower().IndexOf("drs") + 3);
                                // Keeps the part after drs up to the next backslash; if no
                                // backslash follows, Substring throws and the method returns an
                                // empty string.
                                chdd = res.Substring(0, res.ToLower().IndexOf(@"\"));
                                res = drsd + chdd;
                            }
                        }
                    }
                    sr.Close();
                    sr.Dispose();
                }
                gRet = res;
            }
            catch (Exception)
            {
            }
            return gRet;
        }
        #endregion

        #region UPDATEAGENT.LOGの存在チェック
        /// <summary>
        /// Looks for UPDAGENT&lt;version&gt;.log in the folder named by File.tbl or, when File.tbl
        /// gives nothing, in the DRS folder.
        /// </summary>
        public static bool checkUpdateAgent(string version)
        {
            bool gRet = false;
            EnvXml envItem = Env.ReadEnvXml();
            try
            {
                string chq = DrsFileUtility.getFiletblCommonName();
                string targetfile = "UPDAGENT" + version + ".log";
                // When File.tbl gives a path that does not exist as a directory, the bare file
                // name is kept, so File.Exists checks it relative to the current working
                // directory.
                if (chq == "" || Directory.Exists(chq))
                {
                    if (chq == "")
                    {
                        targetfile = envItem.DrsDir + "\\" + targetfile;
                    }
                    else
                    {
                        targetfile = chq + "\\" + targetfile;
                    }
                }
                gRet = System.IO.File.Exists(targetfile);
            }
            catch (Exception)
            {
            }
            return gRet;
        }
        #endregion

        #region LogFileをログフォルダ\バージョン\にコピー
        public static void copyLogfile(string sourcefile, string version)
        {
            EnvXml envItem = Env.ReadEnvXml();
            try
            {
                string logdir = envItem.LogDir + "\\" + version;
                if (!Directory.Exists(logdir))
                {
                    System.IO.Directory.CreateDirectory(logdir);
                }
                // The copy is named <source name>_<host name>.log and replaces any earlier copy,
                // e.g. UPDAGENT5.log from host PC01 becomes UPDAGENT5_PC01.log; a missing source
                // is skipped without notice.
                string dst = logdir + "\\" + System.IO.Path.GetFileNameWithoutExtension(sourcefile) + "_" + comfn.getPcName() + ".log";
                if (System.IO.File.Exists(sourcefile))
                {
                    System.IO.File.Copy(sourcefile, dst, true);
                }
            }
            catch (Exception)
            {
            }
        }
        #endregion

        #region Home取得
        //FromServer true サーバーからファイルの更新
        public static string getHome(int num = 1, bool fromServer = false)
        {
            string gRet = "";
            try
            {
                EnvXml envItem = Env.ReadEnvXml();
                string homefilepath = envItem.DrsDir + "\\exe\\home.dat";
                // With fromServer the path comes from FileDir, upper-cased and with the product
                // folder literal removed, e.g. D:\share\<that folder> gives D:\SHARE\ followed by
                // \exe\home.dat.
                if (fromServer) { homefilepath = envItem.FileDir.ToUpper().Replace("BRAINSファイル更新", "") + "\\exe\\home.dat"; }
                if (File.Exists(homefilepath))
                {
                    string cHome = "home_str" + num.ToString() + "=";
                    using (StreamReader sr = new StreamReader(homefilepath, System.Text.Encoding.GetEncoding("shift_jis")))
                    {
                        while (sr.Peek() > -1)
                        {
                            string line1 = sr.ReadLine().Trim();
                            // Blank lines and lines starting with ; are skipped. The first line
                            // containing home_strN= anywhere is returned with every occurrence of
                            // that key removed, e.g. num 2 and home_str2=ABC give ABC.
                            if (line1 != "" && line1.Substring(0, 1) != ";")
                            {
                                if (line1.IndexOf(cHome) >= 0)
                                {
                                    gRet = line1.Replace(cHome, "");
                                    break;
                                }
                            }
                        }
                    }
                }
            }
            catch (Exception)
            {
            }
            return gRet;
        }
        #endregion
    }
    #endregion
}
