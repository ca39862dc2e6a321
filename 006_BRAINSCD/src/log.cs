/*
 * Appends lines to a log file kept per day and per PC under the home's LogDir. After a copy, it
 * moves that day's log into a subfolder named for the update version, adding the home key to the
 * file name when one is set.
 */
using System;
using System.Text;
using System.Windows.Forms;
using System.IO;

namespace BRAINSファイル更新CDコピー
    {
    class Log
        {
        /// <summary>
        /// Appends one line to today's per-PC log, named ProductName_yyyyMMdd_PCname.log under the
        /// home's LogDir, in Shift_JIS. With tm, the line gets an HH:mm:ss prefix. Errors while
        /// finding the folder, opening or writing the file are ignored (a home with no LogDir yet
        /// logs nothing).
        /// </summary>
        public static void Write(string msg, string subkey, bool tm = true)
            {
            try
                {
                EnvXml envXml = Env.ReadEnvXml(subkey);
                if (!Directory.Exists(envXml.LogDir))
                    {
                    Directory.CreateDirectory(envXml.LogDir);
                    }
                string fn = envXml.LogDir + @"\" + Application.ProductName + @"_" + DateTime.Now.ToString("yyyyMMdd") + @"_" + comfn.getPcName() + ".log";
                using (System.IO.StreamWriter writer = new System.IO.StreamWriter(fn, true, Encoding.GetEncoding("shift_jis")))
                    {
                    if (tm == true)
                        {
                        msg = "[" + DateTime.Now.ToString("HH:mm:ss") + @"] " + msg;
                        }
                    writer.WriteLine(msg);
                    }
                }
            catch (Exception)
                {
                }
            }

        /// <summary>
        /// Does nothing for an empty version; otherwise, e.g. with subkey A and version 1234,
        /// Name_yyyyMMdd_PC.log moves to LogDir\1234\Name_yyyyMMdd_PC_A.log.
        /// </summary>
        public static void move(string version, string subkey)
            {
            if (version == "")
                {
                return;
                }
            EnvXml envXml = Env.ReadEnvXml(subkey);
            // Builds the same name Write uses, so only the log written today on this PC is moved.
            string fnPath = envXml.LogDir + @"\" + Application.ProductName + @"_" + DateTime.Now.ToString("yyyyMMdd") + @"_" + comfn.getPcName() + ".log";
            string fnMoved = fnPath;
            if (subkey != "")
                {
                fnMoved = envXml.LogDir + @"\" + Path.GetFileNameWithoutExtension(fnPath) + @"_" + subkey + @".log";
                }
            try
                {
                string dirPath = envXml.LogDir;
                if (subkey != "")
                    {
                    dirPath = Env.ReadEnvXml(subkey).LogDir;
                    }
                string verFol = dirPath + @"\" + version;
                if (!Directory.Exists(verFol))
                    {
                    Directory.CreateDirectory(verFol);
                    }
                if (File.Exists(fnPath))
                    {
                    // An older file of that name is deleted first because File.Move does not
                    // overwrite; if the delete fails, the move throws and the outer catch leaves
                    // the log in place without a message.
                    if (File.Exists(verFol + @"\" + Path.GetFileName(fnMoved)))
                        {
                        try
                            {
                            File.Delete(verFol + @"\" + Path.GetFileName(fnMoved));
                            }
                        catch (Exception)
                            {
                            }
                        }
                    File.Move(fnPath, verFol + @"\" + Path.GetFileName(fnMoved));
                    }
                }
            catch (Exception)
                {
                }
            }
        }
    }
