/*
 * Carries out several steps of a migration run against the DRS install under _DrsDir. These steps
 * rewrite position.ini and drs.ini in Shift_JIS, update the database schema, convert memo.dbf with
 * an external tool, run DBMAN /M, and copy update files before running a registry batch. The
 * schema update goes through SCSchemaUpdate.exe or through bundled SQL scripts run over OLE DB.
 * Each step method logs a separator and a numbered heading from _StepCounter and rethrows any
 * exception. Its finally block clears lblMsg and pumps messages, so the form stays responsive
 * between these blocking calls. The steps share _DrsDir, _AppPath, _BackupDir, _ConnectionString,
 * _Logger and the option controls, and they read the options at call time.
 */
using System;  
using System.Windows.Forms;
using System.IO;
using Microsoft.CSharp;
using System.CodeDom.Compiler;
using System.CodeDom;
using System.Diagnostics;
using System.Xml.Serialization;
using System.Data;
using System.Data.OleDb;
using System.Text;
using System.DirectoryServices;
using System.Management;
using System.Threading;
using Utility;

namespace Brains8sc移行ツール
{
    public partial class MainForm : Form
    {
        /// <summary>
        /// position.iniにファイル名を記述
        /// </summary>
        private bool addPositionIni()
        {
            // Returns true when position.ini already has both required lines and no stray
            // DefaultGamen line, or after the file is rewritten. Any I/O exception, including a
            // missing file, propagates to the caller.
            bool ret = false;
            try
            {
                _Logger.Info(new string('-', 100));
                _Logger.Info($"{_StepCounter}. [この端末] Position.ini書き換え");
                //-- Position.iniに記述
                string posIni = _DrsDir + @"\win3\position.ini";
                // These are the only two DefaultGamen lines allowed to remain. Every comparison
                // below is an exact, case-sensitive string match, including the spaces around
                // WHITE.
                string[] value = {
                    "DefaultGamen00=ｶﾙﾃ記入 ( WHITE )",
                    "DefaultGamenMV00=ｶﾙﾃ記入 ( WHITE )",
                };

                //-- Position設定(DefaultGamen)に想定外の値が記述されていたら書き換える
                bool mustSet = false;
                // First pass: sets mustSet as soon as any line containing the case-sensitive
                // substring DefaultGamen is not exactly one of the two accepted lines. For
                // example, "DefaultGamen00=ｶﾙﾃ記入 (karte)" or "DefaultGamen01=..." triggers a
                // rewrite.
                using (StreamReader sr = new StreamReader(posIni, Encoding.GetEncoding("Shift_JIS")))
                {
                    // Peek returns -1 at end of stream, so the loop reads every line.
                    while (sr.Peek() > -1)
                    {
                        var line = sr.ReadLine();
                        if (line.Contains("DefaultGamen"))
                        {
                            if (line != value[0] && line != value[1])
                            {
                                mustSet = true;
                                break;
                            }
                        }
                    }
                    sr.Close();
                }

                //-- value[]に値が存在するかチェック
                var all = "";
                bool add = false;
                // Second pass works on the whole text. add is set when either required line is
                // absent anywhere in the file, whatever section it would be in.
                using (StreamReader sr = new StreamReader(posIni, Encoding.GetEncoding("Shift_JIS")))
                {
                    all = sr.ReadToEnd();
                    if (!all.Contains(value[0])
                        || !all.Contains(value[1]))
                    {
                        add = true;
                    }
                    sr.Close();
                }
                // Early exit with nothing written keeps reruns idempotent. The finally block still
                // runs and clears lblMsg.
                if (!mustSet && !add)
                {
                    _Logger.Info("記述あり");
                    return true;
                }

                string buff = "";
                // Third pass rebuilds the file into buff, line by line, ending every line with
                // CRLF whatever the original line endings were.
                using (StreamReader sr = new StreamReader(posIni, Encoding.GetEncoding("Shift_JIS")))
                {
                    while (sr.Peek() > -1)
                    {
                        var line = sr.ReadLine();
                        // The section header match is case-insensitive and uses a substring test,
                        // so [NB1] and [nb1] both qualify. Missing lines go directly under every
                        // matching header. If the file has no such header, nothing is added, but
                        // stray DefaultGamen lines are still dropped.
                        if (line.ToLower().Contains("[nb1]"))
                        {
                            buff += line + "\r\n";
                            if (add)
                            {
                                //-- プログラムON設定
                                foreach (var v in value)
                                {
                                    // The check uses the original full text, so a required line
                                    // that already exists anywhere is not inserted a second time.
                                    if (!all.Contains(v))
                                    {
                                        buff += v + "\r\n";
                                        _Logger.Info($"追記: {v}");
                                    }
                                }
                            }
                        }
                        else if (line.Contains("DefaultGamen"))
                        {
                            // A DefaultGamen line that matches neither accepted value is discarded
                            // here. Replacing "DefaultGamen00=ｶﾙﾃ記入 (karte)" therefore works as
                            // delete-and-insert-under-[nb1].
                            if (line == value[0] || line == value[1])
                            {
                                buff += line + "\r\n";
                            }
                        }
                        else
                        {
                            buff += line + "\r\n";
                        }
                    }
                    sr.Close();
                }
                // Overwrites the whole file (append is false) with the rebuilt text, in the same
                // Shift_JIS encoding used for reading.
                using (StreamWriter sw = new StreamWriter(posIni, false, Encoding.GetEncoding("Shift_JIS")))
                {
                    sw.Write(buff);
                    sw.Close();
                }
                ret = true;
            }
            catch (Exception)
            {
                // A bare rethrow keeps the original stack trace for the caller, while the finally
                // block still resets the status label.
                throw;
            }
            finally
            {
                lblMsg.Text = "";
                Application.DoEvents();
            }
            return ret;
        }

        /// <summary>
        /// drs.iniにファイル名を記述
        /// </summary>
        private bool addDrsIni()
        {
            // Returns true only when every step finishes, including the drsini.xml keys. A missing
            // drsini.xml returns false after the earlier edits have already been saved.
            bool ret = false;
            try
            {
                _Logger.Info(new string('-', 100));
                _Logger.Info($"{_StepCounter}. [この端末] Drs.ini書き換え");

                //-- drs.iniにファイル名を記述
                string drsIni = _DrsDir + @"\win3\drs.ini";

                // 7SBの場合、ｶﾙﾃ記入の設定を置換
                var buff = "";
                // With the 7SB option selected, both spellings of the karte value are replaced by
                // the WHITE value. The file is written after each replacement that applies.
                if (opt7sb.Checked)
                {
                    using (StreamReader sr = new StreamReader(drsIni, Encoding.GetEncoding("Shift_JIS")))
                    {
                        buff = sr.ReadToEnd();
                        sr.Close();
                    }
                    // Both Contains checks run on the same buff. When the first replacement runs,
                    // its result is already in buff, so a second write keeps both replacements.
                    if (buff.Contains("DefaultGamen00=ｶﾙﾃ記入 (karte)"))
                    {
                        buff = buff.Replace("DefaultGamen00=ｶﾙﾃ記入 (karte)", "DefaultGamen00=ｶﾙﾃ記入 ( WHITE )");
                        _Logger.Info($@"[置換] DefaultGamen00=ｶﾙﾃ記入 (karte) → DefaultGamen00=ｶﾙﾃ記入 ( WHITE )");
                        using (StreamWriter sw = new StreamWriter(drsIni, false, Encoding.GetEncoding("Shift_JIS")))
                        {
                            sw.Write(buff);
                            sw.Close();
                        }
                    }
                    if (buff.Contains("DefaultGamen00=ｶﾙﾃ記入 ( karte )"))
                    {
                        buff = buff.Replace("DefaultGamen00=ｶﾙﾃ記入 ( karte )", "DefaultGamen00=ｶﾙﾃ記入 ( WHITE )");
                        _Logger.Info($@"[置換] DefaultGamen00=ｶﾙﾃ記入 ( karte ) → DefaultGamen00=ｶﾙﾃ記入 ( WHITE )");
                        using (StreamWriter sw = new StreamWriter(drsIni, false, Encoding.GetEncoding("Shift_JIS")))
                        {
                            sw.Write(buff);
                            sw.Close();
                        }
                    }
                }

                // The IniFile is built only after the raw text edits above have been written to
                // disk.
                IniFile ini = new IniFile(drsIni);

                // Oracleの場合、[scschemaupdate]設定(OdbcKbn=3,ExecExmdcont=1,ExmdcontSize=90)
                var sect = "";
                // Under the optOracle option, the [scschemaupdate] section receives OdbcKbn,
                // ExecExmdcont and ExmdcontSize. It is either inserted as raw text or updated key
                // by key, depending on whether the section already exists.
                if (optOracle.Checked)
                {
                    using (StreamReader sr = new StreamReader(drsIni, Encoding.GetEncoding("Shift_JIS")))
                    {
                        buff = sr.ReadToEnd();
                        sr.Close();
                    }
                    // The lowercase comparison means a header such as [SCSchemaUpdate] counts as
                    // present and goes to the key-writing branch.
                    if (!buff.ToLower().Contains("[scschemaupdate]"))
                    {
                        var buff2 = "";
                        using (StreamReader sr = new StreamReader(drsIni, Encoding.GetEncoding("Shift_JIS")))
                        {
                            while (sr.Peek() > -1)
                            {
                                var line = sr.ReadLine();
                                // The new section is inserted after each line containing
                                // DRSINI_START, in any case. With two such lines, the section
                                // appears twice. With none, the file is rewritten unchanged except
                                // that every line now ends in CRLF.
                                if (line.ToUpper().Contains("DRSINI_START"))
                                {
                                    buff2 += line + "\r\n";
                                    buff2 += "\r\n";
                                    buff2 += "[scschemaupdate]" + "\r\n";
                                    buff2 += "OdbcKbn=3" + "\r\n";
                                    buff2 += "ExecExmdcont=1" + "\r\n";
                                    buff2 += "ExmdcontSize=90" + "\r\n";
                                    _Logger.Info("[scschemaupdate]OdbcKbn=3");
                                    _Logger.Info("[scschemaupdate]ExecExmdcont=1");
                                    _Logger.Info("[scschemaupdate]ExmdcontSize=90");
                                }
                                else
                                {
                                    buff2 += line + "\r\n";
                                }
                            }
                            sr.Close();
                        }
                        using (StreamWriter sw = new StreamWriter(drsIni, false, Encoding.GetEncoding("Shift_JIS")))
                        {
                            sw.Write(buff2);
                            sw.Close();
                        }
                    }
                    else
                    {
                        // [scschemaupdate]セクションあり→キー書き込み
                        sect = "scschemaupdate";
                        _Logger.Info($@"[{sect}]OdbcKbn=3");
                        ini.WriteValue(sect, "OdbcKbn", "3");
                        _Logger.Info($@"[{sect}]ExecExmdcont=1");
                        ini.WriteValue(sect, "ExecExmdcont", "1");
                        _Logger.Info($@"[{sect}]ExmdcontSize=90");
                        ini.WriteValue(sect, "ExmdcontSize", "90");
                    }
                }

                // 未収:1
                if (ini.GetValue("nb1", "MishukinShuseiMode", "") == "")
                {
                    // MishukinShuseiMode is written only when reading it from nb1 returns the
                    // empty default, so an existing value, including 0, is left as is.
                    sect = "NB1";
                    _Logger.Info($@"[{sect}]MishukinShuseiMode=1");
                    ini.WriteValue(sect, "MishukinShuseiMode", "1");
                }

                // drsini.xml under the tool folder lists extra section/key/value settings that are
                // applied on every run.
                string drsini_path = _AppPath + @"\Tool\drsini.xml";
                
                if (!File.Exists(drsini_path))
                {
                    _Logger.Error($@"{drsini_path}が存在しませんでした。");
                    return ret;
                }

                // Each setting is logged and then written in the order drsiniWrite.Read returns
                // them.
                foreach (var v in Utility.drsiniWrite.Read(drsini_path).Settings)
                {
                    _Logger.Info($@"[{v.Section}]{v.Key}={v.Value}", "キー追加");
                    ini.WriteValue(v.Section, v.Key, v.Value);
                }
                ret = true;
            }
            catch (Exception)
            {
                throw;
            }
            finally
            {
                lblMsg.Text = "";
                Application.DoEvents();
            }
            return ret;
        }

        /// <summary>
        /// スキーマ更新
        /// </summary>
        /// <returns></returns>
        private bool execSCSchemaUpdate(bool UseSQL = false)
        {
            // UseSQL selects the path. With false, the bundled SCSchemaUpdate.exe runs with /auto.
            // With true, the .sql files under SchemaUpdate\sql run directly. Returns false when
            // the SQL path finds the schema already updated or when the SQL script phase fails,
            // and true otherwise.
            bool ret = false;
            try
            {
                _Logger.Info(new string('-', 100));
                var mode = "（SCSchemaUpdate.exe版）";
                if (UseSQL) mode = "（SQL版）";
                _Logger.Info($@"{_StepCounter}. [サーバ] スキーマアップデート{mode}");

                //-- 前提条件
                var schemaUpdate = _DrsDir + @"\win3\SCSchemaUpdate.exe";
                var updateLog = _DrsDir + @"\win3\SCSchemaUpdate.log";
                // Executable path only: the old log is deleted first, so the log dumped later
                // comes from this run. A failed delete is ignored. The bundled executable, when
                // present, replaces the installed one.
                if (!UseSQL)
                {
                    if (File.Exists(updateLog))
                    {
                        try
                        {
                            _Logger.Info($"{updateLog}", "delete");
                            File.Delete(updateLog);
                        }
                        catch { }
                    }

                    var src = _AppPath + @"\SchemaUpdate\win3\SCSchemaUpdate.exe";
                    if (File.Exists(src))
                    {
                        lblMsg.Text = $@"[copy]{src} → {schemaUpdate}";
                        Application.DoEvents();
                        _Logger.Info($@"[copy]{src} → {schemaUpdate}");
                        File.Copy(src, schemaUpdate, true);
                    }
                }

                //-- スキーマ更新が必要か
                bool comehIsAlreadyExists = false;
                bool personIsAlreadyExists = false;
                bool mdealIsAlreadyExists = false;
                bool m9_ymd_is_kubun = false;
                bool m9_shu_is_kubun = false;
                if (UseSQL)
                {
                    try
                    {
                        using (OleDbConnection cn = new OleDbConnection(_ConnectionString))
                        {
                            // データベースに接続
                            cn.Open();

                            //-- スキーマ更新済みチェック
                            StringBuilder sbSql = new StringBuilder();
                            // Four dictionary lookups in USER_TAB_COLUMNS. i=1, 2 and 3 check
                            // CNTNTUPT0B5 in COMEH_DBF, PERSON_DBF and MDEAL_DBF. i=4 checks
                            // MDATAFMT0B1 in MDEAL_DBF. A HasRows result means the column exists
                            // in the connected user's schema.
                            for (int i = 1; i <= 4; i++)
                            {
                                // Setting Length to 0 empties the builder, so each pass starts a
                                // fresh statement.
                                sbSql.Length = 0;
                                sbSql.Append("select * ");
                                sbSql.Append("from ");
                                sbSql.Append("  USER_TAB_COLUMNS ");
                                sbSql.Append("where ");

                                switch (i)
                                {
                                    case 1:
                                        sbSql.Append(" TABLE_NAME = 'COMEH_DBF' ");
                                        break;
                                    case 2:
                                        sbSql.Append(" TABLE_NAME = 'PERSON_DBF' ");
                                        break;
                                    case 3:
                                    case 4:
                                        sbSql.Append(" TABLE_NAME = 'MDEAL_DBF' ");
                                        break;
                                }
                                if (i != 4)
                                {
                                    sbSql.Append("and COLUMN_NAME = 'CNTNTUPT0B5' ");
                                }
                                else
                                {
                                    sbSql.Append("and COLUMN_NAME = 'MDATAFMT0B1' ");
                                }


                                using (OleDbCommand cmd = new OleDbCommand(sbSql.ToString()))
                                {
                                    cmd.Connection = cn;
                                    cmd.CommandType = CommandType.Text;
                                    _Logger.Info($@"[SQL] {sbSql.ToString()}");
                                    using (OleDbDataReader dr = cmd.ExecuteReader())
                                    {
                                        switch (i)
                                        {
                                            case 1:
                                                comehIsAlreadyExists = dr.HasRows;
                                                break;
                                            case 2:
                                                personIsAlreadyExists = dr.HasRows;
                                                break;
                                            case 3:
                                                mdealIsAlreadyExists = dr.HasRows;
                                                break;
                                            case 4:
                                                m9_ymd_is_kubun = dr.HasRows;
                                                break;
                                        }
                                        dr.Close();
                                    }
                                    cmd.Dispose();
                                }
                            }

                            cn.Close();
                        }
                    }
                    catch (Exception ex)
                    {
                        // A failed lookup is only logged. Flags not yet set stay false, so those
                        // tables are treated as not updated and their scripts still run.
                        _Logger.Info(ex.Message);
                    }
                    // MDEAL_DBF counts as fully updated only when both of its columns exist.
                    if (mdealIsAlreadyExists && m9_ymd_is_kubun)
                    {
                        m9_shu_is_kubun = true;
                    }
                    // All three tables must be updated to skip the step. For example, if COMEH_DBF
                    // and PERSON_DBF have CNTNTUPT0B5 but MDEAL_DBF lacks MDATAFMT0B1, processing
                    // continues and only the mdeal_dbf script runs.
                    if (comehIsAlreadyExists && personIsAlreadyExists && m9_shu_is_kubun)
                    {
                        // スキーマは更新済み
                        MessageBox.Show($"スキーマは更新済みです。処理を続行します。", "スキーマアップデート", MessageBoxButtons.OK, MessageBoxIcon.Information);
                        _Logger.Info($@"スキーマは更新済みです。");
                        // Returns false (ret is still false) after the user dismisses the modal
                        // message. No trigger has been dropped yet, so nothing needs restoring.
                        return ret;
                    }
                }

                //-- PERSON_INSERTトリガーの削除
                bool exists_person_insert = false;
                // Under optOracle, in either mode, PERSON_INSERT is dropped before the schema
                // change. exists_person_insert remembers the drop, so the trigger script near the
                // end recreates it only in that case.
                if (optOracle.Checked)
                {
                    try
                    {
                        using (OleDbConnection cn = new OleDbConnection(_ConnectionString))
                        {
                            // データベースに接続
                            cn.Open();

                            //-- PERSON_INSERTは存在するか
                            {
                                var q = "";
                                // ALL_TRIGGERS is filtered by name only, so a trigger with this
                                // name in any schema visible to the user counts as existing.
                                q = $@"select count(*) as cnt from ALL_TRIGGERS where TRIGGER_NAME = 'PERSON_INSERT'";
                                using (OleDbCommand cmd = new OleDbCommand(q.ToString()))
                                {
                                    cmd.Connection = cn;
                                    cmd.CommandType = CommandType.Text;
                                    _Logger.Info($@"[SQL] {q.ToString()}");
                                    using (OleDbDataReader dr = cmd.ExecuteReader())
                                    {
                                        if (dr.Read())
                                        {
                                            if (comfn.ToNumber(dr["cnt"].ToString()) != 0)
                                            {
                                                exists_person_insert = true;
                                                _Logger.Info($@"[PERSON_INSERT] あり");
                                            }
                                            else
                                            {
                                                _Logger.Info($@"[PERSON_INSERT] なし");
                                            }
                                        }
                                        dr.Close();
                                    }
                                    cmd.Dispose();
                                }
                            }
                            if (exists_person_insert)
                            {
                                var q = "DROP TRIGGER PERSON_INSERT";
                                using (OleDbCommand cmd = new OleDbCommand(q.ToString()))
                                {
                                    cmd.Connection = cn;
                                    cmd.CommandType = CommandType.Text;
                                    lblMsg.Text = $@"[SQL] {q}";
                                    Application.DoEvents();
                                    _Logger.Info($@"[SQL] {q.ToString()}");
                                    cmd.ExecuteNonQuery();
                                    cmd.Dispose();
                                }
                            }

                            cn.Close();
                        }
                    }
                    catch (Exception ex)
                    {
                        // If the check or the drop fails, the error is only logged.
                        // exists_person_insert then stays as set, and the trigger is recreated
                        // only if it was seen to exist.
                        _Logger.Info(ex.Message);
                    }

                    //-- person_dbf_recno.sql
                    try
                    {
                        using (OleDbConnection cn = new OleDbConnection(_ConnectionString))
                        {
                            // データベースに接続
                            cn.Open();

                            //-- person_dbf_recno.sql
                            {
                                // The script is split on '/', so statements in
                                // person_dbf_recno.sql must not contain that character. A missing
                                // file throws at the reader and lands in the catch below.
                                var sql_path = _AppPath + @"\SchemaUpdate\person_dbf_recno.sql";
                                string[] lines = null;
                                using (System.IO.StreamReader sr = new System.IO.StreamReader(sql_path, System.Text.Encoding.GetEncoding("shift_jis")))
                                {
                                    lines = sr.ReadToEnd().Split(new char[] { '/' });
                                    sr.Close();
                                }

                                foreach (var v in lines)
                                {
                                    var sql = v.Trim();
                                    if (sql == "") continue;
                                    lblMsg.Text = $@"[SQL] {sql}";
                                    Application.DoEvents();
                                    _Logger.Info($@"[SQL] {sql.ToString()}");
                                    OleDbCommand cmd = cn.CreateCommand();
                                    cmd.CommandText = sql.ToString();

                                    // Each statement's failure is logged and skipped, so the
                                    // remaining statements still run.
                                    try
                                    {
                                        cmd.ExecuteNonQuery();
                                    }
                                    catch (Exception ex)
                                    {
                                        _Logger.Info(ex.Message);
                                    }
                                    cmd.Dispose();
                                }
                            }

                            cn.Close();
                        }
                    }
                    catch (Exception ex)
                    {
                        _Logger.Info(ex.Message);
                    }
                }

                //-- メモ変換チェック
                if (optM16.Checked)
                {
                    // The boolean result is ignored, because exec_chgmemo reports its own errors
                    // with a message box.
                    exec_chgmemo();
                }

            //-- スキーマ更新
            if (!UseSQL)
            {
                // ExecDBMAN runs before the executable is launched, and DBMAN32 is killed after
                // the log is read.
                ExecDBMAN();

                //--
                lblMsg.Text = $@"{schemaUpdate} /auto";
                Application.DoEvents();
                _Logger.Info($@"{schemaUpdate} /auto", "起動");
                // The working directory changes to win3 for the launched process and stays changed
                // for the rest of this process.
                Environment.CurrentDirectory = _DrsDir + @"\win3\";
                // WaitForExit has no timeout, so the form blocks until SCSchemaUpdate.exe exits,
                // whatever its result.
                Process.Start(schemaUpdate, "/auto").WaitForExit();

                //-- SCSchemaUpdate.logを表示
                if (File.Exists(updateLog))
                {
                    // The update tool's own log is copied into this tool's log between marker
                    // lines, so the outcome can be checked there.
                    using (StreamReader sr = new StreamReader(updateLog, Encoding.GetEncoding("shift_jis")))
                    {
                        _Logger.Info($@"--  ↓{updateLog}  --------------------");
                        var line = sr.ReadToEnd();
                        _Logger.Info(line);
                        _Logger.Info($@"--  ↑{updateLog}  --------------------");
                        sr.Close();
                    }
                }

                //-- DBMANの強制終了
                comfn.killProcess("DBMAN32");
            }

            //-- SCSchemaUpdateUpdate.sql
            bool sqlFailed = false;
            // SQL path: every .sql file under SchemaUpdate\sql, subfolders included, is treated as
            // one table. The table name is the file name without its extension.
            if (UseSQL)
            {
                try
                {
                    using (OleDbConnection cn = new OleDbConnection(_ConnectionString))
                    {
                        // データベースに接続
                        cn.Open();

                        // ロールバック名の作成
                        StringBuilder sbSql = new StringBuilder();

                        foreach (var f in Directory.GetFiles(_AppPath + @"\SchemaUpdate\sql", "*.sql", SearchOption.AllDirectories))
                        {
                            // テーブル名
                            var tblname = Path.GetFileNameWithoutExtension(f);
                            _Logger.Info($@"【{tblname.ToUpper()}】");

                            // 更新済み除外
                            bool skip = false;
                            // Only three names can be skipped, using the flags computed above. Any
                            // other .sql file always runs.
                            switch (tblname.ToLower())
                            {
                                case "comeh_dbf":
                                    skip = comehIsAlreadyExists;
                                    break;
                                case "person_dbf":
                                    skip = personIsAlreadyExists;
                                    break;
                                case "mdeal_dbf":
                                    skip = mdealIsAlreadyExists && m9_shu_is_kubun;
                                    break;
                            }
                            if (skip)
                            {
                                _Logger.Info($@"更新済みのためスキップします。");
                                continue;
                            }

                            // ロールバック用テーブル作成
                            for (var i = 0; i <= 10; i++)
                            {
                                // The backup table name is the table name plus _ and today's date,
                                // with _01 to _10 appended on retries. For example, a second run
                                // on the same day fails on the plain name because that table
                                // exists, then creates the _01 name. After 11 failures there is no
                                // backup, but the script still runs.
                                var backupnum = "";
                                if (i != 0) backupnum = "_" + i.ToString("00");
                                sbSql.Length = 0;
                                sbSql.Append($@"create table {tblname}_{DateTime.Now.ToString("yyyyMMdd")}{backupnum}");
                                sbSql.Append(" as select * from " + tblname);
                                // Only rows with delflg <> '*' are copied. Under SQL comparison
                                // rules, rows with a null delflg are also left out of the backup.
                                sbSql.Append(" where delflg <> '*'");
                                using (OleDbCommand cmd = new OleDbCommand(sbSql.ToString()))
                                {
                                    cmd.Connection = cn;
                                    cmd.CommandType = CommandType.Text;
                                    lblMsg.Text = $@"[SQL] {sbSql}";
                                    Application.DoEvents();
                                    _Logger.Info($@"[SQL] {sbSql.ToString()}");
                                    try
                                    {
                                        cmd.ExecuteNonQuery();
                                        // The first successful create ends the retry loop.
                                        break;
                                    }
                                    catch (Exception ex)
                                    {
                                        _Logger.Info(ex.Message);
                                    }
                                }
                            }
                            using (StreamReader sr = new StreamReader(f, Encoding.GetEncoding("shift_jis")))
                            {
                                foreach (var v in sr.ReadToEnd().Split(new char[] { '/' }))
                                {
                                    // CRLFs are removed only after trimming, so any line breaks
                                    // inside a statement collapse. Unlike the other scripts, a
                                    // failing statement here aborts all the remaining files, and
                                    // that error is caught only by the outer handler. The
                                    // trigger is still restored, but the method returns false.
                                    var sql = v.Trim().Replace("\r\n", "");
                                    if (string.IsNullOrEmpty(sql)) continue;
                                    using (OleDbCommand cmd = new OleDbCommand(sql))
                                    {
                                        cmd.Connection = cn;
                                        cmd.CommandType = CommandType.Text;

                                        lblMsg.Text = $@"[SQL] {sql}";
                                        Application.DoEvents();
                                        _Logger.Info($@"[SQL] {sql}");
                                        cmd.ExecuteNonQuery();
                                    }
                                }
                            }
                            // Only after the mdeal_dbf script: DBMAN32 is stopped and restarted,
                            // each .txt under the sql folder is run through ExecM16Uti32, and then
                            // DBMAN32 is stopped again.
                            if (tblname.ToLower() == "mdeal_dbf")
                            {
                                //-- ★DBMAN/M実行時にあとから実行したチェック制約(Converted from MDEAL OBJNG...)が
                                //     作成できないので、DBMAN/M実行前に予め$*.txtを実行しておく

                                // DBMAN終了
                                comfn.killProcess("DBMAN32");

                                // A fixed five-second pause separates killing DBMAN32 from
                                // starting it again.
                                Thread.Sleep(1000 * 5);

                                ExecDBMAN();

                                foreach (var txtFile in Directory.GetFiles(_AppPath + @"\SchemaUpdate\sql", "*.txt", SearchOption.AllDirectories))
                                {
                                    var copyDst = _DrsDir + @"\win3\$" + Path.GetFileName(txtFile);
                                    lblMsg.Text = $"[copy] {txtFile} → {copyDst}";
                                    Application.DoEvents();
                                    _Logger.Info($@"{txtFile} → {copyDst}", "copy");
                                    File.Copy(txtFile, copyDst, true);

                                    // Each copied file runs right after it is copied, in the order
                                    // Directory.GetFiles returns them.
                                    ExecM16Uti32(copyDst, 0);
                                }

                                // DBMAN終了
                                comfn.killProcess("DBMAN32");

                                Thread.Sleep(1000 * 5);
                            }
                        }

                        cn.Close();

                    }
                }catch(Exception ex)
                {
                    // Any failure here ends the SQL phase, including a missing sql folder, a
                    // failed connection or a failed statement. sqlFailed makes the method return
                    // false, while the trigger restore below still runs.
                    _Logger.Info(ex.Message);
                    sqlFailed = true;
                }
            }


                //-- SCSchemaUpdateAfter.sql
                if (optOracle.Checked && !UseSQL)
                    {
                        // Executable mode under optOracle only. Unlike the blocks above, a failure
                        // to open the connection or read the file is not caught here. It
                        // propagates, and the trigger restore is skipped.
                        using (OleDbConnection cn = new OleDbConnection())
                        {
                            cn.ConnectionString = _ConnectionString;
                            cn.Open();

                            //-- SCSchemaUpdateAfter.sql
                            {
                                var sql_path = _AppPath + @"\SchemaUpdate\SCSchemaUpdateAfter.sql";
                                string[] lines = null;
                                using (System.IO.StreamReader sr = new System.IO.StreamReader(sql_path, System.Text.Encoding.GetEncoding("shift_jis")))
                                {
                                    lines = sr.ReadToEnd().Split(new char[] { '/' });
                                    sr.Close();
                                }

                                foreach (var v in lines)
                                {
                                    var sql = v.Trim();
                                    if (sql == "") continue;
                                    // yyyymmddシリアル番号置換
                                    if (sql.Contains("yyyymmdd"))
                                    {
                                        // Only the lowercase token yyyymmdd is replaced with
                                        // today's date as yyyyMMdd, so the script can refer to
                                        // date-stamped names created the same day.
                                        sql = sql.Replace("yyyymmdd", DateTime.Now.ToString("yyyyMMdd"));
                                    }
                                    lblMsg.Text = $@"[SQL] {sql}";
                                    Application.DoEvents();
                                    _Logger.Info($@"[SQL] {sql.ToString()}");
                                    OleDbCommand cmd = cn.CreateCommand();
                                    cmd.CommandText = sql.ToString();

                                    try
                                    {
                                        cmd.ExecuteNonQuery();
                                    }
                                    catch (Exception ex)
                                    {
                                        _Logger.Info(ex.Message);
                                    }
                                    cmd.Dispose();
                                }
                            }

                            cn.Close();
                        }
                    }
                if (optOracle.Checked)
                    {
                        if (exists_person_insert)
                        {
                            // PERSON_INSERT is recreated from
                            // SCSchemaUpdateAfter_persontrigger.sql, in either mode, only when it
                            // was dropped at the start. A failed statement is logged and skipped.
                            using (OleDbConnection cn = new OleDbConnection())
                            {
                                cn.ConnectionString = _ConnectionString;
                                cn.Open();

                                //-- SCSchemaUpdateAfter_persontrigger.sql
                                {
                                    var sql_path = _AppPath + @"\SchemaUpdate\SCSchemaUpdateAfter_persontrigger.sql";
                                    string[] lines = null;
                                    using (System.IO.StreamReader sr = new System.IO.StreamReader(sql_path, System.Text.Encoding.GetEncoding("shift_jis")))
                                    {
                                        lines = sr.ReadToEnd().Split(new char[] { '/' });
                                        sr.Close();
                                    }

                                    foreach (var v in lines)
                                    {
                                        var sql = v.Trim();
                                        if (sql == "") continue;
                                        lblMsg.Text = $@"[SQL] {sql}";
                                        Application.DoEvents();
                                        _Logger.Info($@"[SQL] {sql.ToString()}");
                                        OleDbCommand cmd = cn.CreateCommand();
                                        cmd.CommandText = sql.ToString();

                                        try
                                        {
                                            cmd.ExecuteNonQuery();
                                        }
                                        catch (Exception ex)
                                        {
                                            _Logger.Info(ex.Message);
                                        }
                                        cmd.Dispose();
                                    }
                                }

                                cn.Close();
                            }
                        }
                    }
                // In executable mode sqlFailed never changes, so the result is true whatever
                // SCSchemaUpdate.exe did.
                ret = !sqlFailed;
            }
            catch (Exception)
            {
                throw;
            }
            finally
            {
                lblMsg.Text = "";
                Application.DoEvents();
            }
            return ret;
        }

        private bool exec_chgmemo()
        {
            // Starts true and becomes false only when an exception reaches the catch. Errors are
            // shown to the user instead of being rethrown, unlike the step methods.
            bool ret = true;
            _Logger.Info($@"-----  ↓chgmemo.exe  -----");
            try
            {
                var chgmemo_path = _DrsDir + @"\dbf\chgmemo.exe";
                var memo_dbf_path = _DrsDir + @"\dbf\memo.dbf";
                var src = _AppPath + @"\SchemaUpdate\chgmemo.exe";
                var copyDst = _DrsDir + @"\dbf\chgmemo.exe";
                // The bundled chgmemo.exe is copied only when none is installed, so an existing
                // copy in dbf is never replaced.
                if (!File.Exists(copyDst))
                {
                    if (File.Exists(src))
                    {
                        lblMsg.Text = $@"[copy] {src} → {copyDst}";
                        Application.DoEvents();
                        _Logger.Info($@"{src} → {copyDst}", "copy");
                        File.Copy(src, copyDst, true);
                    }
                }
                // If chgmemo.exe is still absent, nothing runs and the method returns true.
                if (File.Exists(chgmemo_path))
                {
                    if (!Directory.Exists(_BackupDir + @"\drs\dbf"))
                    {
                        Directory.CreateDirectory(_BackupDir + @"\drs\dbf");
                    }

                    // バックアップ
                    var memo_dbf_backup_path = _BackupDir + @"\drs\dbf\memo.dbf";
                    // The backup of memo.dbf overwrites any earlier backup at the same path.
                    if (File.Exists(memo_dbf_path))
                    {
                        lblMsg.Text = $@"[退避] {memo_dbf_path} → {memo_dbf_backup_path}";
                        Application.DoEvents();
                        _Logger.Info($@"{ memo_dbf_path} → {memo_dbf_backup_path}", "退避");
                        File.Copy(memo_dbf_path, memo_dbf_backup_path, true);
                    }

                    // The write times before and after the run are the only signal that chgmemo
                    // changed memo.dbf. For a missing file, GetLastWriteTime returns a fixed
                    // value, so no change is reported.
                    DateTime beforeLastWriteTime = File.GetLastWriteTime(memo_dbf_path);

                    _Logger.Info($@"{chgmemo_path}", "実行");
                    Environment.CurrentDirectory = System.IO.Path.GetDirectoryName(chgmemo_path) + @"\";
                    // The wait is capped at 60 seconds. If the tool is still running then,
                    // execution continues and the timestamp check may not see its change yet.
                    Process.Start(chgmemo_path).WaitForExit(60 * 1000);
                    // The working directory is set to win3, not to the directory that was current
                    // before the call.
                    Environment.CurrentDirectory = _DrsDir + @"\win3\";

                    DateTime afterLastWriteTime = File.GetLastWriteTime(memo_dbf_path);
                    // On a detected change, $yndxmak_memo.txt runs through ExecM16Uti32. Its old
                    // log is deleted first, so only this run's log is dumped. Any exception in
                    // this block is swallowed, and the change is still logged.
                    if (beforeLastWriteTime != afterLastWriteTime)
                    {
                        try
                        {

                            var src2 = _AppPath + @"\SchemaUpdate\$yndxmak_memo.txt";
                            var copyDst2 = _DrsDir + @"\win3\$yndxmak_memo.txt";
                            if (File.Exists(src2))
                            {
                                lblMsg.Text = $@"[copy] {src2} → {copyDst2}";
                                Application.DoEvents();
                                _Logger.Info($@"{src2} → {copyDst2}", "copy");
                                File.Copy(src2, copyDst2, true);
                            }
                            var yndxmak_memo_log_path = _DrsDir + @"\win3\$yndxmak_memo.log";
                            if (File.Exists(yndxmak_memo_log_path))
                            {
                                try
                                {
                                    _Logger.Info($"{yndxmak_memo_log_path}", "delete");
                                    File.Delete(yndxmak_memo_log_path);
                                }
                                catch { }
                            }
                            lblMsg.Text = $@"[$yndxmak_memo] ";
                            Application.DoEvents();
                            // This runs even when the bundled script was not found, using whatever
                            // file is already at copyDst2.
                            ExecM16Uti32(copyDst2, 0);

                            lblMsg.Text = "";
                            Application.DoEvents();
                            if (File.Exists(yndxmak_memo_log_path))
                            {
                                using (StreamReader sr = new StreamReader(yndxmak_memo_log_path, Encoding.GetEncoding("shift_jis")))
                                {
                                    _Logger.Info($@"--  ↓{yndxmak_memo_log_path}  --------------------");
                                    var line = sr.ReadToEnd();
                                    _Logger.Info(line);
                                    _Logger.Info($@"--  ↑{yndxmak_memo_log_path}  --------------------");
                                    sr.Close();
                                }
                            }
                        }
                        catch { }
                        _Logger.Info($@"変更されました。{afterLastWriteTime.ToString()}", "結果");
                    }
                    else
                    {
                        _Logger.Info($@"変更されませんでした。", "結果");
                    }
                    }
            }
            catch (Exception ex)
            {
                ret = false;
                _Logger.Error(ex);
                MessageBox.Show(ex.Message, this.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                lblMsg.Text = "";
                Application.DoEvents();
            }
            finally
            {
                _Logger.Info($@"-----  ↑chgmemo.exe  -----");
            }
            return ret;
        }

        /// <summary>
        /// DBMAN /M実行
        /// </summary>
        /// <returns></returns>
        private bool execDbmanM()
        {
            // A logging wrapper: it writes the step heading and returns the result of execDBMAN_M
            // unchanged.
            bool ret = false;
            try
            {
                _Logger.Info(new string('-', 100));
                _Logger.Info($"{_StepCounter}. [サーバ] DBMAN /M");

                //-- DBMAN/M実行
                ret = execDBMAN_M();
            }
            catch (Exception)
            {
                throw;
            }
            finally
            {
                lblMsg.Text = "";
                Application.DoEvents();
            }
            return ret;
        }

        /// <summary>
        /// 更新対象フォルダからファイルをコピー
        /// </summary>
        private bool execUpdateFileCopy(string nb, PcList m = null)
        {
            // Copies the common drs\drs folder and then the drs\<nb> folder into _DrsDir, passing
            // _BackupDir to CopyDirectory. The folder for nb is applied second. Missing folders
            // are skipped.
            bool ret = false;
            try
            {
                _Logger.Info(new string('-', 100));
                _Logger.Info($@"{_StepCounter}. [この端末] 更新ファイルコピー");

                //-- 共通フォルダからコピー
                var src = _AppPath + @"\drs\drs";
                if (Directory.Exists(src))
                {
                    CopyDirectory(src, _DrsDir, _Logger, _BackupDir);
                }

                //-- プログラムIDのフォルダからコピー
                //-- nbフォルダがある場合のみ
                var nbFolderPath = _AppPath + @"\drs\" + nb;
                if (Directory.Exists(nbFolderPath))
                {
                    CopyDirectory(nbFolderPath, _DrsDir, _Logger, _BackupDir);
                }

                //-- belsadex_all_reg.bat
                var regBatSrc = _DrsDir + @"\win3\belsadex_all_reg.bat";
                // In local mode, or when the target PC's name equals this machine's name
                // (case-insensitive), the batch runs locally. Otherwise ExecBatFile2 receives the
                // PcList entry. Outside local mode, m must not be null.
                if (optModeLocal.Checked || (!optModeLocal.Checked && m.PC.ToLower() == comfn.getPcName().ToLower()))
                {
                    _Logger.Info($@"> レジストリバッチ実行 {regBatSrc}");
                    ExecBatFile(regBatSrc);
                }
                else
                {
                    ExecBatFile2(m, regBatSrc);
                }
                lblMsg.Text = "";
                Application.DoEvents();

                ret = true;
            }
            catch (Exception)
            {
                throw;
            }
            finally
            {
                lblMsg.Text = "";
                Application.DoEvents();
            }
            return ret;
        }
    }
}
