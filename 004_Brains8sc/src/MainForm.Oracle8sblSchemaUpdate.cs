/*
 * Updates an Oracle schema through OLE DB in stages and then rebuilds the MDEAL data through
 * external M16 utilities. A pre-check reads USER_TAB_COLUMNS into the flags comeh, person and
 * mdeal, and those flags decide which later stages run or skip. The stages run in a fixed order:
 * PERSON trigger handling, a dated backup table and script per table, an optional trigger script,
 * and then a utility stage. In the utility stage mdeal.dbf is converted, widened, dumped to CSV,
 * imported into MDEAL_DBF_EX and swapped in by script. Each stage opens its own connection from
 * _ConnectionString, and any stage failure is logged and ends the method with false. The two
 * button handlers only switch wizard tabs.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using System.DirectoryServices;
using System.Data;
using System.Data.OleDb;
using System.IO;
using System.Management;

namespace Brains8sc移行ツール
{
    public partial class MainForm : Form
    {
        /// <summary>
        /// 【Oracle】の移行をします。
        /// </summary>
        private bool exec8sblOracleSchemaUpdate()
        {
            // Stays false until the last step of the utility stage completes, so every early
            // return and every catch hands back false.
            bool blnRval = false;

            try
            {
                // comeh, person and mdeal mean that the new column already exists, so the matching
                // table is skipped later. person_insert_trigger is set only when a PERSON_INSERT
                // trigger was found and dropped, and it decides whether step 2 runs. mdeal_listcnt
                // and mdeal_datafmt only feed mdeal.
                bool comeh = false;
                bool person = false;
                bool mdeal = false;
                bool mdeal_listcnt = false;
                bool mdeal_datafmt = false;
                bool person_insert_trigger = false;

                #region "~事前チェック"
                try
                {
                    // The pre-check has its own connection, which is closed before any change is
                    // made, so a failure here leaves the database untouched.
                    using (System.Data.OleDb.OleDbConnection conn = new System.Data.OleDb.OleDbConnection(_ConnectionString))
                    {
                        conn.Open();
                        StringBuilder sbSQL = new StringBuilder();
                        // Four lookups into USER_TAB_COLUMNS: passes 1 to 3 look for CNTNTUPT0B5
                        // in COMEH_DBF, PERSON_DBF and MDEAL_DBF, and pass 4 looks for MDATAFMT0B1
                        // in MDEAL_DBF. Only the presence of a row matters.
                        for (int i = 1; i <= 4; i++)
                        {
                            // Setting Length to 0 empties the shared builder, so the clauses of
                            // the previous pass do not carry into the next query.
                            sbSQL.Length = 0;
                            sbSQL.Append("select * ");
                            sbSQL.Append("from ");
                            sbSQL.Append("  USER_TAB_COLUMNS ");
                            sbSQL.Append("where ");
                            // Cases 3 and 4 share the MDEAL_DBF table clause. The column clause
                            // that follows is the only difference between them.
                            switch (i)
                            {
                                case 1: sbSQL.Append(" TABLE_NAME = 'COMEH_DBF' "); break;
                                case 2: sbSQL.Append(" TABLE_NAME = 'PERSON_DBF' "); break;
                                case 3:
                                case 4: sbSQL.Append(" TABLE_NAME = 'MDEAL_DBF' "); break;
                            }
                            if (i != 4)
                            {
                                // The names are compared as literals, and Oracle's dictionary
                                // views store unquoted identifiers in upper case, so the
                                // upper-case spelling here is the one that matches.
                                sbSQL.Append("and COLUMN_NAME = 'CNTNTUPT0B5' ");
                            }
                            else
                            {
                                sbSQL.Append("and COLUMN_NAME = 'MDATAFMT0B1' ");
                            }

                            using (OleDbCommand objCommand = new OleDbCommand(sbSQL.ToString()))
                            {
                                objCommand.Connection = conn;
                                objCommand.CommandType = CommandType.Text;
                                // The query text is logged before it runs, so the log shows the
                                // last statement tried when an error follows.
                                _Logger.Info("[SQL] " + sbSQL.ToString());

                                using (OleDbDataReader dr = objCommand.ExecuteReader())
                                {
                                    switch (i)
                                    {
                                        // HasRows only says whether at least one row came back. No
                                        // column of the row is read, so a match counts the same
                                        // however many rows the view returns.
                                        case 1: comeh = dr.HasRows; break;
                                        case 2: person = dr.HasRows; break;
                                        case 3: mdeal_listcnt = dr.HasRows; break;
                                        case 4: mdeal_datafmt = dr.HasRows; break;
                                    }
                                    dr.Close();
                                }
                                objCommand.Dispose();
                            }
                        }
                        conn.Close();
                    }
                }
                catch (Exception ex)
                {
                    // A pre-check failure returns false before any DDL has run.
                    _Logger.Info(ex.Message);
                    return blnRval;
                }

                // MDEAL_DBF counts as updated only when both CNTNTUPT0B5 and MDATAFMT0B1 exist, so
                // a half-updated table is migrated again.
                if (mdeal_listcnt & mdeal_datafmt) { mdeal = true; ; }

                // When all three tables already hold the new columns, nothing is changed and false
                // is returned, the same value as a failure, so the caller cannot tell "already
                // done" from "failed" by the return value.
                if (comeh & person & mdeal)
                {
                    // The message box is modal, so the method waits here until the user dismisses
                    // it, and only then logs and returns.
                    MessageBox.Show("スキーマは更新済みです。処理を続行します。", "スキーマアップデート", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                    _Logger.Info("スキーマは更新済みです。");
                    return false;
                }
                
                // PERSONトリガ判定
                if(!person)
                {
                    // Runs only when PERSON_DBF lacks CNTNTUPT0B5. Any PERSON_INSERT trigger is
                    // dropped before person_dbf_recno.sql runs, and the flag set here brings the
                    // trigger script back in step 2.
                    try
                    {
                        using (System.Data.OleDb.OleDbConnection conn = new System.Data.OleDb.OleDbConnection(_ConnectionString))
                        {
                            conn.Open();
                            string strSQL = "";
                            // count(*) returns exactly one row whenever the query succeeds, so
                            // dr.Read() is true. The count's text goes through
                            // Utility.comfn.ToNumber, and any result other than 0 sets the flag.
                            // ALL_TRIGGERS lists every trigger the user can see, not only the
                            // user's own.
                            strSQL = "select count(*) as cnt from ALL_TRIGGERS where TRIGGER_NAME = 'PERSON_INSERT'";
                            using (OleDbCommand objCommand = new OleDbCommand(strSQL.ToString()))
                            {
                                objCommand.Connection = conn;
                                objCommand.CommandType = CommandType.Text;
                                _Logger.Info("[SQL] " + strSQL.ToString());

                                using (OleDbDataReader dr = objCommand.ExecuteReader())
                                {
                                    if (dr.Read())
                                    {
                                        if (Utility.comfn.ToNumber(dr["cnt"].ToString()) != 0)
                                        {
                                            person_insert_trigger = true;
                                            _Logger.Info("[PERSON_INSERT] あり");
                                        }
                                        else
                                        {
                                            _Logger.Info("[PERSON_INSERT] なし");
                                        }
                                    }
                                    dr.Close();
                                }
                                objCommand.Dispose();
                            }
                            // The drop reuses the connection after the reader is closed.
                            // person_insert_trigger stays true afterwards, and that value makes
                            // step 2 run SCSchemaUpdateAfter_persontrigger.sql.
                            if (person_insert_trigger)
                            {
                                strSQL = "DROP TRIGGER PERSON_INSERT";
                                using (OleDbCommand objCommand = new OleDbCommand(strSQL.ToString()))
                                {
                                    objCommand.Connection = conn;
                                    objCommand.CommandType = CommandType.Text;
                                    // Setting the label and calling Application.DoEvents lets the
                                    // form repaint and process queued messages before the blocking
                                    // ExecuteNonQuery on the UI thread. The same pair comes before
                                    // every statement below.
                                    lblMsg.Text = "[SQL] " + strSQL;
                                    Application.DoEvents();
                                    _Logger.Info("[SQL] " + strSQL.ToString());

                                    objCommand.ExecuteNonQuery();
                                    objCommand.Dispose();
                                }
                            }
                            conn.Close();
                        }
                    }
                    catch (Exception ex)
                    {
                        // If this catch is reached after the drop succeeded, the method returns
                        // before step 2, so the after-trigger script does not run in this call.
                        _Logger.Info(ex.Message);
                        return blnRval;
                    }

                    try
                    {
                        using (System.Data.OleDb.OleDbConnection conn = new System.Data.OleDb.OleDbConnection(_ConnectionString))
                        {
                            conn.Open();
                            // If the file is missing, the StreamReader constructor throws
                            // FileNotFoundException, which the catch below turns into a logged
                            // message and a false return.
                            string path = _AppPath + @"\SchemaUpdate\person_dbf_recno.sql";
                            string[] aryScript = null;
                            using (System.IO.StreamReader sr = new System.IO.StreamReader(path, Encoding.GetEncoding("shift_jis")))
                            {
                                // Statements in the script files are separated by '/' and split
                                // without regard to quotes, so a '/' inside a literal or a comment
                                // in the script would cut a statement in two.
                                aryScript = sr.ReadToEnd().Split('/');
                                sr.Close();
                            }
                            foreach (string s in aryScript)
                            {
                                string strSQL = s.Trim();
                                // Trimming and then skipping empty pieces drops the blank text
                                // after the final '/' and any gap between two separators.
                                if (strSQL != "")
                                {
                                    lblMsg.Text = "[SQL] " + strSQL;
                                    Application.DoEvents();
                                    _Logger.Info("[SQL] " + strSQL.ToString());
                                    // Unlike the per-table scripts in step 1, line breaks inside a
                                    // statement are kept here and the whole text is sent as one
                                    // command.
                                    OleDbCommand cmd = conn.CreateCommand();
                                    cmd.CommandText = strSQL.ToString();
                                    // Each statement's failure is only logged and the loop moves
                                    // on, so a script may hold statements that fail on a schema
                                    // where they were already applied.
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
                            // Errors from single statements never reach the outer catch of this
                            // block. Only a failure to open the connection or read the file does.
                            conn.Close();
                        }
                    }
                    catch (Exception ex)
                    {
                        _Logger.Info(ex.Message);
                        return blnRval;
                    }
                }
#endregion

                #region "1.	特定テーブルの退避テーブル作成"
                // A single connection serves the backups and scripts of every table file in this
                // step.
                try
                {
                    using (System.Data.OleDb.OleDbConnection conn = new System.Data.OleDb.OleDbConnection(_ConnectionString))
                    {
                        conn.Open();
                        StringBuilder sbSQL = new StringBuilder();
                        // Each .sql file under SchemaUpdate\sql is named after the table it
                        // alters. Its file name both picks the skip flag and names the table to
                        // back up, so a file whose name is not one of the three known tables is
                        // always backed up and run.
                        foreach (string fn in Directory.GetFiles(_AppPath + @"\SchemaUpdate\sql", "*.sql", SearchOption.AllDirectories))
                        {
                            // Only the file name decides the table, so sql\sub\comeh_dbf.sql in a
                            // subfolder gives "comeh_dbf" just as a top-level file does.
                            string strTableName = Path.GetFileNameWithoutExtension(fn);

                            _Logger.Info(string.Format("【{0}】", strTableName.ToUpper()));

                            bool skip = false;
                            // ToLower makes the match case-insensitive, so COMEH_DBF.sql and
                            // comeh_dbf.sql both pick up comeh. A true flag means the pre-check
                            // found the new column.
                            switch (strTableName.ToLower())
                            {
                                case "comeh_dbf": skip = comeh; break;
                                case "person_dbf": skip = person; break;
                                case "mdeal_dbf": skip = mdeal; break;
                            }
                            if (skip)
                            {
                                _Logger.Info("更新済みのためスキップします。");
                            }
                            else
                            {
                                // With CSV import only checked, MDEAL_DBF is neither backed up nor
                                // altered here; its data is replaced later through MDEAL_DBF_EX.
                                if (chkMdealCsvImportOnly.Checked && strTableName.ToLower() == "mdeal_dbf")
                                {
                                    // This continue is reached only when mdeal is false, because
                                    // an updated MDEAL_DBF was already skipped above. It skips the
                                    // backup as well as the script.
                                    continue;
                                }

                                // The backup table is named with today's date, and a suffix is
                                // added when that name is taken: TABLE_yyyyMMdd first, then _01 up
                                // to _10. That makes 11 tries, and if all of them fail the code
                                // goes on without a backup.
                                int backup_cnt = 0;
                                // backupnum stays empty on the first pass, which gives the bare
                                // TABLE_yyyyMMdd name.
                                string backupnum = "";
                                while (backup_cnt <= 10)
                                {
                                    // The "00" format pads to two digits, so pass 1 gives "_01"
                                    // and pass 10 gives "_10".
                                    if (backup_cnt != 0) { backupnum = "_" + backup_cnt.ToString("00"); }

                                    sbSQL.Length = 0;
                                    // The table name is used as it appears in the file name.
                                    // DateTime.Now is read on every pass, so all the retries
                                    // normally share one date part.
                                    sbSQL.Append("create table " + strTableName + "_" + DateTime.Now.ToString("yyyyMMdd") + backupnum);
                                    // In Oracle, CREATE TABLE AS SELECT copies the column data but
                                    // not the indexes, triggers or most constraints, so the backup
                                    // holds rows only.
                                    sbSQL.Append(" as select * from " + strTableName);
                                    // Only rows whose delflg is not '*' are copied. In Oracle a
                                    // NULL delflg also fails the comparison, so those rows are
                                    // left out as well.
                                    sbSQL.Append(" where delflg <> '*'");
                                    using (OleDbCommand objCommand = new OleDbCommand(sbSQL.ToString()))
                                    {
                                        objCommand.Connection = conn;
                                        objCommand.CommandType = CommandType.Text;
                                        lblMsg.Text = "[SQL] " + sbSQL;
                                        Application.DoEvents();
                                        _Logger.Info("[SQL] " + sbSQL.ToString());

                                        try
                                        {
                                            // Oracle commits DDL implicitly, so a created backup
                                            // table stays even if a later step fails.
                                            objCommand.ExecuteNonQuery();
                                            // The first CREATE that succeeds ends the retry loop;
                                            // any failure, not just a name clash, moves on to the
                                            // next suffix.
                                            break;
                                        }
                                        catch (Exception ex)
                                        {
                                            _Logger.Info(ex.Message);
                                        }
                                    }
                                    // Reached only after a failed CREATE, since success leaves the
                                    // loop through break. When backup_cnt reaches 11, the while
                                    // condition ends the retries.
                                    backup_cnt++;
                                }

                                // MDEAL_DBF gets only the backup here; its structure change comes
                                // from mdeal_dbf_ex.sql and mdeal_dbf.sql in step 3-5.
                                if (strTableName.ToLower() != "mdeal_dbf")
                                {
                                    // The script is read as Shift_JIS and split on '/' in the same
                                    // way as person_dbf_recno.sql.
                                    using (System.IO.StreamReader sr = new System.IO.StreamReader(fn, Encoding.GetEncoding("shift_jis")))
                                    {
                                        foreach (string s in sr.ReadToEnd().Split('/'))
                                        {
                                            // Line breaks are removed, so each statement is sent
                                            // as one line. Unlike the other script loops, an error
                                            // here is not caught per statement, so the first
                                            // failing statement ends the migration.
                                            string strSQL = s.Trim().Replace("\r\n", "");
                                            if (!string.IsNullOrEmpty(strSQL))
                                            {
                                                using (OleDbCommand objCommand = new OleDbCommand(strSQL))
                                                {
                                                    objCommand.Connection = conn;
                                                    objCommand.CommandType = CommandType.Text;
                                                    lblMsg.Text = "[SQL] " + strSQL;
                                                    Application.DoEvents();
                                                    _Logger.Info("[SQL] " + strSQL);

                                                    // An exception here leaves both loops and reaches
                                                    // the catch of this step. Tables already handled in
                                                    // this loop keep their backups and changes.
                                                    objCommand.ExecuteNonQuery();
                                                }
                                            }
                                        }
                                    }
                                }
                            }
                        }
                        conn.Close();
                    }
                }
                catch (Exception ex)
                {
                    // A failure in this step returns false before step 2 and before the utility
                    // stage, so ExecDBMAN is not called.
                    _Logger.Info(ex.Message);
                    return blnRval;
                }
                #endregion

                #region "2.	スキーマ変更"
                // Step 2 acts only when PERSON_DBF was not updated and a PERSON_INSERT trigger was
                // dropped earlier in this call.
                if (!person)
                {
                    if (person_insert_trigger)
                    {
                        // No local try surrounds this block. A failure to open the connection or
                        // read the script goes to the outermost catch, which returns false before
                        // the utility stage starts.
                        using (OleDbConnection conn = new OleDbConnection())
                        {
                            conn.ConnectionString = _ConnectionString;
                            conn.Open();
                            // This script is read from the SchemaUpdate folder itself, not from
                            // the sql folder that step 1 scans.
                            string path = _AppPath + @"\SchemaUpdate\SCSchemaUpdateAfter_persontrigger.sql";
                            string[] aryScript = null;
                            using (System.IO.StreamReader sr = new System.IO.StreamReader(path, Encoding.GetEncoding("shift_jis")))
                            {
                                aryScript = sr.ReadToEnd().Split('/');
                                sr.Close();
                            }
                            foreach (string s in aryScript)
                            {
                                string strSQL = s.Trim();
                                if (strSQL != "")
                                {
                                    lblMsg.Text = "[SQL] " + strSQL;
                                    Application.DoEvents();
                                    _Logger.Info("[SQL] " + strSQL.ToString());
                                    OleDbCommand cmd = conn.CreateCommand();
                                    cmd.CommandText = strSQL.ToString();
                                    // Each statement's error is logged and skipped, the same rule
                                    // as in the PERSON script loop.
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
                            conn.Close();
                        }
                    }
                }
                #endregion

                #region "3.	m16関連ツールの実行"
                // A line of 100 tildes marks the start of the utility stage in the log. A matching
                // line closes it after the last utility step.
                _Logger.Info(new string('~', 100));
                // ExecDBMAN is started before the M16 utilities run, and the finally block below
                // always kills DBMAN32 and then waits 5 seconds.
                ExecDBMAN();
                try
                {
                #region "3-1.	dbcpyでM16化"
                    // With CSV import only checked, steps 3-1 to 3-4 are skipped, so the import
                    // reads whatever mdeal.csv is already in sc_temp.
                    if (!chkMdealCsvImportOnly.Checked)
                    {
                    _Logger.Info("1. dbcpyでM16化", "mdeal");

                    // sc_temp under _DrsDir\dbf is the working folder for mdeal.dbf, mdeal.ndx,
                    // mdeal.scm, mdeal.csv and mdealex.dbf through steps 3-1 to 3-4. Step 3-5
                    // reads mdeal.csv from this same folder.
                    string strScTemp = _DrsDir + @"\dbf\sc_temp";
                    if (!Directory.Exists(strScTemp))
                    {
                        _Logger.Info(strScTemp, "フォルダ作成");
                        Directory.CreateDirectory(strScTemp);
                    }

                    string mdeal_dbcpy = _DrsDir + @"\win3\$mdeal_dbcpy.txt";
                    // append is false, so a command file from an earlier run is replaced rather
                    // than extended. The file is written as Shift_JIS.
                    using (StreamWriter sw = new StreamWriter(mdeal_dbcpy, false, System.Text.Encoding.GetEncoding("shift_jis")))
                    {
                        StringBuilder sbCommand = new StringBuilder();
                        sbCommand.Append("setlog $mdeal_dbcpy.log").Append("\r\n");
                        // The source is a bare file name, while the destination is the full
                        // sc_temp path. Which mdeal.dbf is copied therefore depends on how the
                        // utility resolves that name.
                        sbCommand.Append("dbcpy mdeal.dbf ").Append(strScTemp + @"\mdeal.dbf").Append("\r\n");
                        sbCommand.Append("exit");
                        sw.Write(sbCommand);
                    }
                    lblMsg.Text = "[M16UTIL] dbcpyでmdeal.dbfをM16化中...";
                    Application.DoEvents();
                    // Each utility step writes a command file into win3 that starts with setlog
                    // and ends with exit, and passes that file to ExecM16Uti32. Files of the same
                    // name are overwritten.
                    ExecM16Uti32(mdeal_dbcpy);

                    string mdeal_dbcpy_index = _DrsDir + @"\win3\$mdeal_dbcpy_index.txt";
                    using (StreamWriter sw = new StreamWriter(mdeal_dbcpy_index, false, System.Text.Encoding.GetEncoding("shift_jis")))
                    {
                        StringBuilder sbCommand = new StringBuilder();
                        sbCommand.Append("setlog $mdeal_dbcpy_index.log").Append("\r\n");
                        // yndxmak gets the data file, the index file and then the key fields
                        // MIDNUM MVISIT MSEQ. The same command is written again each time
                        // mdeal.dbf is replaced in sc_temp.
                        sbCommand.Append("yndxmak ").Append(strScTemp + @"\mdeal.dbf ").Append(strScTemp + @"\mdeal.ndx MIDNUM MVISIT MSEQ").Append("\r\n");
                        sbCommand.Append("exit");
                        sw.Write(sbCommand);
                    }
                    lblMsg.Text = "[M16UTIL] mdeal.dbfのインデックス作成中...";
                    Application.DoEvents();
                    ExecM16Uti32(mdeal_dbcpy_index);
                    #endregion

                #region "3-2.	MDCONTの拡張(3→21)"
                    _Logger.Info("2. chgmdcontでMDCONTを21個に", "mdeal");

                    int intMdContCount = 0;
                    string mdeal_splist = _DrsDir + @"\win3\$mdeal_splist.txt";
                    using (StreamWriter sw = new StreamWriter(mdeal_splist, false, System.Text.Encoding.GetEncoding("shift_jis")))
                    {
                        StringBuilder sbCommand = new StringBuilder();
                        sbCommand.Append("setlog $mdeal_splist.log").Append("\r\n");
                        // sp_list -d writes mdeal.scm and mdeal.csv from mdeal.dbf. Only the .scm
                        // listing is read in this step, and the .csv is written again in step 3-4.
                        sbCommand.Append("sp_list -d ").Append(strScTemp + @"\mdeal.dbf ").Append(strScTemp + @"\mdeal.scm ").Append(strScTemp + @"\mdeal.csv ").Append("\r\n");
                        sbCommand.Append("exit");
                        sw.Write(sbCommand);
                    }
                    lblMsg.Text = "[M16UTIL] mdeal.dbfをsp_list中...";
                    Application.DoEvents();
                    ExecM16Uti32(mdeal_splist);

                    string f = strScTemp + @"\mdeal.scm";
                    if (File.Exists(f))
                    {
                        using (StreamReader sr = new StreamReader(f))
                        {
                            // The number of MDCONT lines in the schema listing decides the
                            // expansion. Exactly 3 means the old layout, which is expanded to 21;
                            // any other count, including 0 when mdeal.scm is missing, skips the
                            // expansion.
                            while (sr.Peek() > -1)
                            {
                                string line = sr.ReadLine();
                                // Any line that contains "mdcont" anywhere counts once, whatever
                                // its case. A listing with the three lines MDCONT1, MDCONT2 and
                                // MDCONT3 gives 3 and starts the expansion.
                                if (line.ToLower().Contains("mdcont"))
                                {
                                    intMdContCount += 1;
                                }
                            }
                            sr.Close();
                        }
                        _Logger.Info("mdcont = " + intMdContCount.ToString(), "mdeal");
                    }

                    if (intMdContCount != 3)
                    {
                        _Logger.Info("※MDEAL拡張は不要です。", "mdeal");
                    }
                    else
                    {
                        _Logger.Info("MDCONT拡張を開始します", "mdeal");
                        // The folder is created once and then reused. File.Copy below is given
                        // overwrite true, so a rerun replaces the earlier pre-expansion copies.
                        if (!Directory.Exists(strScTemp + @"\mdeal拡張前"))
                        {
                            Directory.CreateDirectory(strScTemp + @"\mdeal拡張前");
                        }
                        // mdeal.dbf, mdeal.ndx and mdeal.csv are copied aside before chgmdcont, so
                        // the pre-expansion files survive in the "mdeal拡張前" folder.
                        foreach (string s in new string[]{@"mdeal.dbf",@"mdeal.ndx", @"mdeal.csv"})
                        {
                            // moto is the working file and saki its copy in the mdeal拡張前 folder. A
                            // file that does not exist is passed over without error.
                            string moto = strScTemp + @"\" + s;
                            string saki = strScTemp + @"\mdeal拡張前\" + s;
                            if (File.Exists(moto))
                            {
                                lblMsg.Text = "[退避] " + moto + " → " + saki;
                                Application.DoEvents();
                                _Logger.Info(moto + " → " + saki, "退避", "mdeal");
                                File.Copy(moto, saki, true);
                            }
                        }
                        string chgmdcont = _DrsDir + @"\win3\$chgmdcont.txt";
                        using (StreamWriter sw = new StreamWriter(chgmdcont, false, System.Text.Encoding.GetEncoding("shift_jis")))
                        {
                            StringBuilder sbCommand = new StringBuilder();
                            sbCommand.Append("setlog $chgmdcont.log").Append("\r\n");
                            // chgmdcont gets the data file, the index and the output mdealex.dbf,
                            // followed by 3 and 21, the same pair as the MDCONT count test and the
                            // region title.
                            sbCommand.Append("chgmdcont ").Append(strScTemp + @"\mdeal.dbf ").Append(strScTemp + @"\mdeal.ndx ").Append(strScTemp + @"\mdealex.dbf 3 21 ").Append("\r\n");
                            sbCommand.Append("exit");
                            sw.Write(sbCommand);
                        }
                        lblMsg.Text = "[M16UTIL] mdeal.dbfをchgmdcont中...";
                        Application.DoEvents();
                        ExecM16Uti32(chgmdcont);

                        //しっかりリネームが失敗していないことをチェック
                        string movePath = strScTemp + @"\mdeal.dbf";
                        string newPath = strScTemp + @"\mdealex.dbf";
                        // mdeal.dbf is replaced and reindexed only when chgmdcont produced
                        // mdealex.dbf; otherwise the unexpanded file goes on to step 3-3.
                        if (File.Exists(newPath))
                        {
                            if (File.Exists(movePath))
                            {
                                _Logger.Info(movePath, "delete", "mdeal");
                                // File.Move throws when its target exists, so the old mdeal.dbf is
                                // deleted before mdealex.dbf takes its name.
                                File.Delete(movePath);
                            }
                            _Logger.Info(newPath + " → " + movePath, "move", "mdeal");
                            File.Move(newPath, movePath);

                            string mdeal_index = _DrsDir + @"\win3\$mdeal_index.txt";
                            using (StreamWriter sw = new StreamWriter(mdeal_index, false, System.Text.Encoding.GetEncoding("shift_jis")))
                            {
                                StringBuilder sbCommand = new StringBuilder();
                                sbCommand.Append("setlog $mdeal_index.log").Append("\r\n");
                                sbCommand.Append("yndxmak ").Append(strScTemp + @"\mdeal.dbf ").Append(strScTemp + @"\mdeal.ndx MIDNUM MVISIT MSEQ").Append("\r\n");
                                sbCommand.Append("exit");
                                sw.Write(sbCommand);
                            }
                            lblMsg.Text = "[M16UTIL] mdeal.dbfのインデックス作成中...";
                            Application.DoEvents();
                            // The index is rebuilt because the old mdeal.ndx was built on the file
                            // that has just been replaced.
                            ExecM16Uti32(mdeal_index);
                        }
                        _Logger.Info("MDEAL拡張が終了しました", "mdeal");
                    }
                    #endregion

                #region "3-3.	exmdcontでmdealexに拡張"
                    // Step 3-3 runs whether or not step 3-2 expanded MDCONT, so exmdcont always
                    // starts from the current mdeal.dbf and mdeal.ndx.
                    _Logger.Info("3. exmdcontでmdealexに拡張", "mdeal");

                    string exmdcont = _DrsDir + @"\win3\$mdeal_exmdcont.txt";
                    using (StreamWriter sw = new StreamWriter(exmdcont, false, System.Text.Encoding.GetEncoding("shift_jis")))
                    {
                        StringBuilder sbCommand = new StringBuilder();
                        sbCommand.Append("setlog $mdeal_exmdcont.log").Append("\r\n");
                        // exmdcont writes to mdealex.dbf, the same name chgmdcont used above. It
                        // already moved that file onto mdeal.dbf, so the name is free again here.
                        sbCommand.Append("exmdcont ").Append(strScTemp + @"\mdeal.dbf ").Append(strScTemp + @"\mdeal.ndx ").Append(strScTemp + @"\mdealex.dbf 90").Append("\r\n");
                        sbCommand.Append("exit");
                        sw.Write(sbCommand);
                    }
                    lblMsg.Text = "[M16UTIL] mdeal.dbfをexmdcontで拡張中...";
                    Application.DoEvents();
                    // The code then assumes exmdcont produced mdealex.dbf. If it did not, the
                    // rename below throws after mdeal.dbf and mdeal.ndx have already become .bak
                    // files, and the outer handler returns false.
                    ExecM16Uti32(exmdcont);

                    string old_dbf = strScTemp + @"\mdeal.dbf";
                    string bak_dbf = strScTemp + @"\mdeal.dbf.bak";
                    _Logger.Info(old_dbf + " → " + bak_dbf, "退避");
                    // File.Move throws when the target exists, so a .bak left from an earlier run
                    // stops the migration here.
                    File.Move(old_dbf, bak_dbf);
                    string old_ndx = strScTemp + @"\mdeal.ndx";
                    string bak_ndx = strScTemp + @"\mdeal.ndx.bak";
                    _Logger.Info(old_ndx + " → " + bak_ndx, "退避");
                    // mdeal.ndx.bak follows the same rule: a leftover file of that name makes
                    // File.Move throw.
                    File.Move(old_ndx, bak_ndx);

                    string mdealex_dbf = strScTemp + @"\mdealex.dbf";
                    string rename_dbf = strScTemp + @"\mdeal.dbf";
                    _Logger.Info(mdealex_dbf + " → " + rename_dbf, "リネーム");
                    // After this move, mdeal.dbf holds the exmdcont output and has no index until
                    // the yndxmak run below.
                    File.Move(mdealex_dbf, rename_dbf);

                    // The file name and log name are the same as in step 3-1, so that earlier
                    // command file is overwritten with the same yndxmak line.
                    string mdeal_dbcpy_index2 = _DrsDir + @"\win3\$mdeal_dbcpy_index.txt";
                    using (StreamWriter sw = new StreamWriter(mdeal_dbcpy_index2, false, System.Text.Encoding.GetEncoding("shift_jis")))
                    {
                        StringBuilder sbCommand = new StringBuilder();
                        sbCommand.Append("setlog $mdeal_dbcpy_index.log").Append("\r\n");
                        sbCommand.Append("yndxmak ").Append(strScTemp + @"\mdeal.dbf ").Append(strScTemp + @"\mdeal.ndx MIDNUM MVISIT MSEQ").Append("\r\n");
                        sbCommand.Append("exit");
                        sw.Write(sbCommand);
                    }
                    lblMsg.Text = "[M16UTIL] mdeal.dbfのインデックス作成中...";
                    Application.DoEvents();
                    ExecM16Uti32(mdeal_dbcpy_index2);
                    #endregion

                #region "3-4.	csvによるmdealの移行作業"
                    // Step 3-4 writes mdeal.scm and mdeal.csv again, this time from the widened
                    // mdeal.dbf. That CSV is the input of the import in step 3-5.b.
                    _Logger.Info("4. sp_listでcsv化", "mdeal");

                    string mdeal_splist2 = _DrsDir + @"\win3\$mdeal_splist.txt";
                    using (StreamWriter sw = new StreamWriter(mdeal_splist2, false, System.Text.Encoding.GetEncoding("shift_jis")))
                    {
                        StringBuilder sbCommand = new StringBuilder();
                        sbCommand.Append("setlog $mdeal_splist.log").Append("\r\n");
                        sbCommand.Append("sp_list -d ").Append(strScTemp + @"\mdeal.dbf ").Append(strScTemp + @"\mdeal.scm ").Append(strScTemp + @"\mdeal.csv ").Append("\r\n");
                        sbCommand.Append("exit");
                        sw.Write(sbCommand);
                    }
                    lblMsg.Text = "[M16UTIL] mdeal.dbfをsp_list中...";
                    Application.DoEvents();
                    ExecM16Uti32(mdeal_splist2);
                    }
                    #endregion
                    
                #region "3-5.	csvデータをインポートする"
                    // From here on the code runs in both modes, whether or not the CSV import only
                    // box is checked.
                    _Logger.Info("5. csvインポート", "mdeal");

                    #region "3-5.a	mdeal_dbf_exという名前でテーブルを作成"
                // A missing script returns false from inside the utility try block, so the finally
                // below still kills DBMAN32 and sleeps.
                string ex_sql = _AppPath + @"\SchemaUpdate\8sbl\mdeal_dbf_ex.sql";
                if (!File.Exists(ex_sql))
                {
                    _Logger.Info(ex_sql, "ファイルなし");
                    return blnRval;
                }
                    try
                    {
                        using (OleDbConnection conn = new OleDbConnection())
                        {
                            conn.ConnectionString = _ConnectionString;
                            conn.Open();

                            // An MDEAL_DBF_EX left over from an earlier run is dropped so that
                            // mdeal_dbf_ex.sql can create it fresh.
                            if (isExistsTable(_ConnectionString, "mdeal_dbf_ex"))
                            {
                                OleDbCommand cmd2 = conn.CreateCommand();
                                cmd2.CommandText = "drop table mdeal_dbf_ex";
                                lblMsg.Text = "[SQL] " + cmd2.CommandText;
                                Application.DoEvents();
                                _Logger.Info("[SQL] " + cmd2.CommandText);
                                try
                                {
                                    // A failed drop is only logged, and mdeal_dbf_ex.sql then runs
                                    // against whatever table remains.
                                    cmd2.ExecuteNonQuery();
                                }
                                catch (Exception ex)
                                {
                                    _Logger.Info(ex.Message);
                                }
                                cmd2.Dispose();
                            }

                            string[] aryScript2;
                            using (System.IO.StreamReader sr = new System.IO.StreamReader(ex_sql, Encoding.GetEncoding("shift_jis")))
                            {
                                // This is the same '/' split as the other script files, with each
                                // statement's error logged and skipped below.
                                aryScript2 = sr.ReadToEnd().Split('/');
                                sr.Close();
                            }
                            foreach (string s in aryScript2)
                            {
                                string strSQL = s.Trim();
                                if (strSQL != "")
                                {
                                    lblMsg.Text = "[SQL] " + strSQL;
                                    Application.DoEvents();
                                    _Logger.Info("[SQL] " + strSQL.ToString());
                                    OleDbCommand cmd = conn.CreateCommand();
                                    cmd.CommandText = strSQL.ToString();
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
                            conn.Close();
                        }
                    }
                    catch (Exception ex)
                    {
                        _Logger.Info(ex.Message);
                        return blnRval;
                    }
                    #endregion

                    #region "3-5.b	csvファイルを開く→mdeal_dbf_exに対してinsert文で登録する"
                    // The label is cleared so the import counter below starts on an empty status
                    // line.
                    lblMsg.Text = "";
                    Application.DoEvents();

                    // strScTemp is declared inside the if block above and is not in scope here, so
                    // the sc_temp path is written out again.
                    string f_csv = _DrsDir + @"\dbf\sc_temp\mdeal.csv";
                    if (!File.Exists(f_csv))
                    {
                        _Logger.Info(f_csv, "ファイルなし");
                        return blnRval;
                    }
                    try
                    {
                        using (OleDbConnection conn = new OleDbConnection())
                        {
                            conn.ConnectionString = _ConnectionString;
                            conn.Open();

                            // The CSV is read as Shift_JIS, the same encoding the utility command
                            // files are written in.
                            using (StreamReader sr = new StreamReader(f_csv, Encoding.GetEncoding("shift_jis")))
                            {
                                StringBuilder sbSQL = new StringBuilder();

                                // i counts every line read. It serves as both the row number
                                // inserted and the total logged after the loop.
                                int i = 0;
                                while (0 <= sr.Peek())
                                {
                                    i++;
                                    // Lines are split on every comma with no quote handling. The
                                    // code reads indexes 0 to 27, so a line with fewer than 28
                                    // fields throws and ends the import.
                                    string[] csvDatas = sr.ReadLine().Split(',');
                                    // values collects the 28 parameter values in the order their
                                    // '?' marks are appended.
                                    List<string> values = new List<string>();

                                    sbSQL.Length = 0;
                                    sbSQL.Append("insert into MDEAL_DBF_EX ");
                                    sbSQL.Append("values (");
                                    // The first column is the 1-based line number, so the third
                                    // CSV line gets 3. The second column is a single space and the
                                    // last is '0000000000'; in between come 28 parameters.
                                    sbSQL.Append(i.ToString()).Append(",");
                                    sbSQL.Append("' '").Append(",");
                                    // intH runs from 0 to 20 inclusive, which gives 21
                                    // placeholders, and seven more follow for fields 21 to 27.
                                    // Because the INSERT names no columns, Oracle matches the 31
                                    // values to the table's columns in their defined order.
                                    for (int intH = 0; intH <= 20; intH++)
                                    {
                                        sbSQL.Append("?").Append(",");
                                        // Fields 0 to 20, the 21 MDCONT values, plus fields 24, 25
                                        // and 27 have "0x" removed and are trimmed. Fields 21, 22,
                                        // 23 and 26 are passed unchanged.
                                        values.Add(csvDatas[intH].Replace("0x", "").Trim());
                                    }
                                    sbSQL.Append("?").Append(",");
                                    values.Add(csvDatas[21]);
                                    sbSQL.Append("?").Append(",");
                                    values.Add(csvDatas[22]);
                                    sbSQL.Append("?").Append(",");
                                    values.Add(csvDatas[23]);
                                    sbSQL.Append("?").Append(",");
                                    // Replace removes every "0x" in the field, not only a leading
                                    // one, so " 0x00FF " becomes "00FF" after Trim.
                                    values.Add(csvDatas[24].Replace("0x", "").Trim());
                                    sbSQL.Append("?").Append(",");
                                    values.Add(csvDatas[25].Replace("0x", "").Trim());
                                    sbSQL.Append("?").Append(",");
                                    values.Add(csvDatas[26]);
                                    sbSQL.Append("?").Append(",");
                                    values.Add(csvDatas[27].Replace("0x", "").Trim());
                                    // The '?' before this literal already appended its comma, so
                                    // '0000000000' is the final value and is followed only by the
                                    // closing parenthesis.
                                    sbSQL.Append("'0000000000'").Append(")");

                                    // The format inserts thousands separators and keeps the 件
                                    // character as a literal, so i = 1234 shows "1,234件".
                                    lblMsg.Text = "csvよりインポート中... " + i.ToString("#,##0件");
                                    Application.DoEvents();
                                    // A new command with fresh parameters is built for every line,
                                    // and the command text changes only in the leading row number.
                                    OleDbCommand cmd = conn.CreateCommand();
                                    cmd.CommandText = sbSQL.ToString();
                                    foreach (string value in values)
                                    {
                                        // OLE DB parameters are positional, so values must be
                                        // added in the same order as the '?' marks above.
                                        cmd.Parameters.AddWithValue("?", value);
                                    }
                                    try
                                    {
                                        // No transaction is opened here, so rows inserted before a
                                        // failing row are not rolled back by this code.
                                        cmd.ExecuteNonQuery();
                                    }
                                    catch (Exception ex)
                                    {
                                        // Unlike the script loops, the first failing insert ends
                                        // the whole method with false. The MDEAL_DBF_EX to
                                        // MDEAL_DBF step is then never reached.
                                        _Logger.Info(ex.Message);
                                        cmd.Dispose();
                                        return blnRval;
                                    }
                                    cmd.Dispose();
                                }
                                // The count is logged only when the loop finishes. An early return
                                // or exception leaves no total in the log.
                                _Logger.Info(i.ToString("#,##0") + "件登録しました。");
                            }
                            conn.Close();
                        }
                    }
                    catch (Exception ex)
                    {
                        _Logger.Info(ex.Message);
                        return blnRval;
                    }
                    #endregion

                    #region "3-5.c	MDEAL_DBF_EXをMDEAL_DBFにリネーム"
                    // This step runs only after every CSV line was inserted without error.
                    _Logger.Info("6. MDEAL_DBF_EXをMDEAL_DBFにリネーム", "mdeal");

                    // This step runs whatever statements mdeal_dbf.sql holds; the code itself
                    // never names MDEAL_DBF or MDEAL_DBF_EX here. A missing file returns false
                    // through the utility finally.
                    string dbf_sql = _AppPath + @"\SchemaUpdate\8sbl\mdeal_dbf.sql";
                    if (!File.Exists(dbf_sql))
                    {
                        _Logger.Info(dbf_sql, "ファイルなし");
                        return blnRval;
                    }
                    // Unlike the other stages, a failure to open this connection or read
                    // mdeal_dbf.sql is not caught here; it falls to the outer handler, which still
                    // runs the DBMAN32 cleanup.
                    using (OleDbConnection conn = new OleDbConnection())
                    {
                        conn.ConnectionString = _ConnectionString;
                        conn.Open();
                        string[] aryScript3;
                        using (System.IO.StreamReader sr = new System.IO.StreamReader(dbf_sql, Encoding.GetEncoding("shift_jis")))
                        {
                            aryScript3 = sr.ReadToEnd().Split('/');
                            sr.Close();
                        }
                        foreach (string s in aryScript3)
                        {
                            string strSQL = s.Trim();
                            if (strSQL != "")
                            {
                                lblMsg.Text = "[SQL] " + strSQL;
                                Application.DoEvents();
                                _Logger.Info("[SQL] " + strSQL.ToString());
                                OleDbCommand cmd = conn.CreateCommand();
                                cmd.CommandText = strSQL.ToString();
                                try
                                {
                                    // Each statement's error is logged and the loop goes on, so
                                    // the method can still return true when a statement of this
                                    // script failed.
                                    cmd.ExecuteNonQuery();
                                }
                                catch (Exception ex)
                                {
                                    _Logger.Info(ex.Message);
                                }
                                cmd.Dispose();
                            }
                        }
                        conn.Close();
                    }

                    // Every .txt under SchemaUpdate\sql is copied into win3 with a '$' prefix and
                    // run as an M16 command file, in the order Directory.GetFiles returns them.
                    foreach (string fn in Directory.GetFiles(_AppPath + @"\SchemaUpdate\sql", "*.txt", SearchOption.AllDirectories))
                    {
                        // The '$' prefix matches the other command files in win3. Path.GetFileName
                        // drops any subfolder, so two .txt files with the same name in different
                        // subfolders collide, and the later copy overwrites the earlier.
                        string copy_path = _DrsDir + @"\win3\$" + Path.GetFileName(fn);
                        lblMsg.Text = "[copy] " + fn + " → " + copy_path;
                        Application.DoEvents();
                        _Logger.Info(fn + " → " + copy_path, "copy");
                        // overwrite is true, so a copy from an earlier run is replaced.
                        File.Copy(fn, copy_path, true);
                        ExecM16Uti32(copy_path);
                    }

                    #endregion

                #endregion

                    #endregion

                    // Closes the tilde-marked utility section in the log, on the path where no
                    // step has thrown.
                    _Logger.Info(new string('~',100));
                }
                catch (Exception ex)
                {
                    // Any exception in the utility stage, including a File.Move or File.Copy
                    // failure, is logged here and returns false. The finally still runs after
                    // that.
                    _Logger.Info(ex.Message);
                    return blnRval;
                }
                finally
                {
                    // This runs on success and on failure, so DBMAN32 never outlives the utility
                    // stage. The 5-second sleep blocks the UI thread.
                    Utility.comfn.killProcess("DBMAN32");
                    System.Threading.Thread.Sleep(5000);
                }
                
                // Reached only when every stage has finished or been skipped by its flags. The
                // already-updated case returned false much earlier.
                blnRval = true;
                return blnRval;
            }
            catch (Exception ex)
            {
                // Catches failures that no inner handler covers, such as step 2 opening its
                // connection or reading its script, and returns false.
                _Logger.Info(ex.Message);
                return blnRval;
            }
            finally
            {
                // The status label is cleared on every exit path, including the early returns.
                lblMsg.Text = "";
                Application.DoEvents();
            }
        }

        /// <summary>
        /// Back button of this page: it only selects tabPageStart and does not check or undo any
        /// work done by the update.
        /// </summary>
        private void btnPrev03_4_Click(object sender, EventArgs e)
        {
            TabControl1.SelectedTab = tabPageStart;
        }

        /// <summary>
        /// Next button: it selects tabPageClientUpdate without checking whether the schema update
        /// succeeded.
        /// </summary>
        private void btnNext03_4_Click(object sender, EventArgs e)
        {
            TabControl1.SelectedTab = tabPageClientUpdate;
        }

    }
}
