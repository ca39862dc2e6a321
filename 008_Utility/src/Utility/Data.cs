/*
 * Reads comment master data from one Access database through the Jet OLE DB provider and keeps
 * used comments in a second database named after the application. Master lookups narrow step by
 * step, each limited to rows valid on a yyyyMMdd integer date, with 終了日 = 0 meaning no end:
 * category letter and name pairs, then 診療行為 values, then comments for one 診療行為.
 * addUsedCommentLists copies a comment's 診療区分 and date range into 使用したコメント, and
 * getUsedCommentLists repeats that copy for each used comment before listing them. Every method
 * opens its own connections; only the static connection strings are shared.
 */
using System.Data;

namespace Utility {
    using System;
    using System.Text;
    using System.Windows.Forms;
    using System.Data.OleDb;

    /// <summary>
    /// データベース取得等を行います
    /// </summary>
    class Data {
        /// <summary>
        /// The paths come from comfn.AppPath and comfn.AppName when the class is first initialized
        /// and stay fixed after that, whereas AlterColumn rebuilds its connection strings on each
        /// call.
        /// </summary>
        private static string _mdbMaster = comfn.AppPath + @"\belsadex_pelsaliaComment.mdb";            //マスター
        /// <summary>
        /// The data source is wrapped in double quotes inside the connection string so a path
        /// containing spaces or semicolons stays one value.
        /// </summary>
        private static string _connMaster = @"provider=microsoft.jet.oledb.4.0;data source=""" + _mdbMaster + @""";";
        /// <summary>
        /// This is the database whose 使用したコメント table addUsedCommentLists and getUsedCommentLists
        /// read and write.
        /// </summary>
        private static string _mdbClient = comfn.AppPath + @"\" + comfn.AppName + ".mdb";          //患者情報
        private static string _connClient = @"provider=microsoft.jet.oledb.4.0;data source=""" + _mdbClient + @""";";

        /// <summary>
        /// Row holder shared by several queries, each filling a different subset: getCommentLists
        /// sets Comment and shinryoKbn, getCommentShiryoKbn sets shinryoKbn, StartYmd and EndYmd
        /// but leaves Comment null, and getUsedCommentLists sets all four. Dates stay as the text
        /// form of the stored numbers.
        /// </summary>
        public class CommentLists {
            public string Comment;
            public string shinryoKbn;
            public string StartYmd;
            public string EndYmd;
        }

        /// <summary>
        /// 診療区分リスト
        /// </summary>
        /// <param name="ymd"></param>
        /// <returns></returns>
        public static string[] getShinryoKbnLists(string ymd) {
            // Stays null when the query returns no rows, so callers get null rather than an empty
            // array.
            string[] lists = null;
            int i = 0;
            try {
                using (OleDbConnection cn = new OleDbConnection()) {
                    cn.ConnectionString = _connMaster;
                    cn.Open();
                    OleDbCommand cm = new OleDbCommand();
                    cm = cn.CreateCommand();

                    StringBuilder strSql = new StringBuilder();
                    strSql.Length = 0;
                    // Grouping on the first character of 診療区分 together with 診療区分分類名 yields one
                    // entry per distinct pair; for example codes A1 and A2 sharing one name give
                    // the single entry "A: name".
                    strSql.Append("select left(診療区分, 1) as 記号, 診療区分分類名 ");
                    strSql.Append("from コメント ");
                    // OLE DB text commands bind ? placeholders by position, not by the @names, so
                    // each parameter must be added in the same order its ? appears in the SQL.
                    strSql.Append("where (開始日 <= ?");
                    // int.Parse throws for an empty or non-numeric ymd; a yyyyMMdd string becomes
                    // an eight-digit number, so comparing the integers compares the dates in
                    // order.
                    cm.Parameters.Add("@ymdStart", OleDbType.Integer).Value = int.Parse(ymd);
                    // A 終了日 of 0 marks a row with no end date, so it passes for any ymd on or
                    // after 開始日.
                    strSql.Append("  and (終了日 = 0 or 終了日 >= ?").Append(")) ");
                    cm.Parameters.Add("@ymdEnd", OleDbType.Integer).Value = int.Parse(ymd);
                    strSql.Append(" group by left(診療区分, 1), 診療区分分類名 ");
                    strSql.Append(" order by left(診療区分, 1), 診療区分分類名 ");
                    cm.CommandText = strSql.ToString();

                    OleDbDataReader dr = cm.ExecuteReader();
                    while (dr.Read()) {
                        // Array.Resize creates the array on the first row and then grows it by one
                        // per row, copying the existing entries each time.
                        Array.Resize(ref lists, i + 1);
                        lists[i] = dr["記号"] + ": " + dr["診療区分分類名"];
                        i++;
                    }
                    dr.Close(); cm.Dispose(); cn.Close();
                }
            } catch (Exception ex) {
                // throw; rethrows with the original stack trace, so the caller sees the OLE DB
                // error unchanged.
                throw;
            }
            return lists;
        }

        /// <summary>
        /// 診療行為リスト
        /// </summary>
        /// <param name="ymd"></param>
        /// <param name="shinryoKbn"></param>
        /// <returns></returns>
        public static string[] getShinryoKouiLists(string ymd, string shinryoKbn = "") {
            string[] lists = null;
            int i = 0;
            try {
                using (OleDbConnection cn = new OleDbConnection()) {
                    cn.ConnectionString = _connMaster;
                    cn.Open();
                    OleDbCommand cm = new OleDbCommand();
                    cm = cn.CreateCommand();

                    StringBuilder strSql = new StringBuilder();
                    strSql.Length = 0;
                    strSql.Append("select 診療行為 ");
                    strSql.Append("from コメント ");
                    strSql.Append("where (開始日 <= ?");
                    cm.Parameters.Add("@ymdStart", OleDbType.Integer).Value = int.Parse(ymd);
                    strSql.Append("  and (終了日 = 0 or 終了日 >= ?").Append(")) ");
                    cm.Parameters.Add("@ymdEnd", OleDbType.Integer).Value = int.Parse(ymd);
                    // An empty shinryoKbn drops the category filter; null differs from the empty
                    // string, so it keeps the filter and the ?? compares against an empty string.
                    // The filter matches 診療区分分類名, the name alone, not the "letter: name" text that
                    // getShinryoKbnLists returns.
                    if (shinryoKbn != "") {
                        strSql.Append(" and 診療区分分類名 = ?");
                        cm.Parameters.AddWithValue("@shinryoKbn", shinryoKbn ?? "");
                    }
                    // Grouping on 診療行為 alone returns each value once even when many comment rows
                    // share it.
                    strSql.Append(" group by 診療行為");
                    strSql.Append(" order by 診療行為");
                    cm.CommandText = strSql.ToString();

                    OleDbDataReader dr = cm.ExecuteReader();
                    while (dr.Read()) {
                        Array.Resize(ref lists, i + 1);
                        lists[i] = dr["診療行為"].ToString();
                        i++;
                    }
                    dr.Close(); cm.Dispose(); cn.Close();
                }
            } catch (Exception ex) {
                throw;
            }
            return lists;
        }

        /// <summary>
        /// コメントリスト
        /// </summary>
        /// <param name="ymd"></param>
        /// <param name="shinryoKoui"></param>
        /// <param name="shinryoKbn"></param>
        /// <returns></returns>
        public static CommentLists[] getCommentLists(string ymd, string shinryoKoui, string shinryoKbn = "") {
            CommentLists[] lists = null;
            int i = 0;
            try {
                using (OleDbConnection cn = new OleDbConnection()) {
                    cn.ConnectionString = _connMaster;
                    cn.Open();
                    OleDbCommand cm = new OleDbCommand();
                    cm = cn.CreateCommand();

                    StringBuilder strSql = new StringBuilder();
                    strSql.Length = 0;
                    strSql.Append("select コメント, 診療区分 ");
                    strSql.Append("from コメント ");
                    strSql.Append("where (開始日 <= ?");
                    cm.Parameters.Add("@ymdStart", OleDbType.Integer).Value = int.Parse(ymd);
                    strSql.Append("  and (終了日 = 0 or 終了日 >= ?").Append(")) ");
                    cm.Parameters.Add("@ymdEnd", OleDbType.Integer).Value = int.Parse(ymd);
                    // Parameters follow the ? order: the two dates, then the optional category
                    // name, then 診療行為.
                    if(shinryoKbn != "") {
                        strSql.Append(" and 診療区分分類名 = ?");
                        cm.Parameters.AddWithValue("@shinryoKbn", shinryoKbn ?? "");
                    }
                    // The 診療行為 filter is always applied, so an empty or null shinryoKoui matches
                    // only rows whose 診療行為 is an empty string.
                    strSql.Append(" and 診療行為 = ?");
                    cm.Parameters.AddWithValue("@shinryoKoui", shinryoKoui ?? "");
                    strSql.Append(" group by コメント, 診療区分");
                    strSql.Append(" order by コメント, 診療区分");
                    cm.CommandText = strSql.ToString();

                    // Logs the SQL text with its ? placeholders; the bound values are not part of
                    // it.
                    comfn.Logger.Debug(strSql.ToString(), "sql", "", "");

                    OleDbDataReader dr = cm.ExecuteReader();
                    while (dr.Read()) {
                        comfn.Logger.Debug(dr["コメント"].ToString().Trim(), "コメント", "", "");
                        Array.Resize(ref lists, i + 1);
                        lists[i] = new CommentLists();
                        // Values are trimmed, and StartYmd and EndYmd stay null in these rows.
                        lists[i].Comment = dr["コメント"].ToString().Trim();
                        lists[i].shinryoKbn = dr["診療区分"].ToString().Trim();
                        i++;
                    }
                    dr.Close(); cm.Dispose(); cn.Close();
                }
            } catch (Exception ex) {
                throw;
            }
            return lists;
        }

        /// <summary>
        /// コメント情報
        /// </summary>
        /// <param name="Comment"></param>
        /// <returns></returns>
        public static CommentLists getCommentShiryoKbn(string Comment) {
            // Returns null when no master row has this exact comment text.
            CommentLists row = null;
            try {
                using (OleDbConnection cn = new OleDbConnection()) {
                    cn.ConnectionString = _connMaster;
                    cn.Open();
                    OleDbCommand cm = new OleDbCommand();
                    cm = cn.CreateCommand();

                    StringBuilder strSql = new StringBuilder();
                    strSql.Length = 0;
                    strSql.Append("select * ");
                    strSql.Append("from コメント ");
                    // No date filter is applied here, so a comment is found whatever its validity
                    // range.
                    strSql.Append("where コメント = ?");
                    cm.Parameters.AddWithValue("@Comment", Comment ?? "");
                    cm.CommandText = strSql.ToString();

                    OleDbDataReader dr = cm.ExecuteReader();
                    // Only the first row is read; if several rows carry the same comment, which
                    // comes first is up to the database because no order is given.
                    if (dr.Read()) {
                        row = new CommentLists();
                        row.shinryoKbn = dr["診療区分"].ToString();
                        // DBNull converts to an empty string; otherwise the dates arrive as
                        // numeric text that addUsedCommentLists writes directly into its SQL.
                        row.StartYmd = dr["開始日"].ToString();
                        row.EndYmd = dr["終了日"].ToString();
                    }
                    dr.Close(); cm.Dispose(); cn.Close();
                }
            } catch (Exception ex) {
                throw;
            }
            return row;
        }

        /// <summary>
        /// 使用したリストに追加情報
        /// </summary>
        /// <param name="Comment"></param>
        public static void addUsedCommentLists(string Comment) {
            try {
                // The master lookup comes first, so a comment absent from the master leaves the
                // used list untouched.
                CommentLists obj = getCommentShiryoKbn(Comment);
                if (obj == null) {
                    return;
                }

                using (OleDbConnection cn = new OleDbConnection()) {
                    cn.ConnectionString = _connClient;
                    cn.Open();

                    bool HasFlags = false;
                    OleDbCommand cm = new OleDbCommand();
                    cm = cn.CreateCommand();

                    StringBuilder strSql = new StringBuilder();
                    strSql.Length = 0;
                    strSql.Append("select * ");
                    strSql.Append("from 使用したコメント ");
                    strSql.Append("where コメント = ?");
                    cm.Parameters.AddWithValue("@Comment", Comment ?? "");
                    cm.CommandText = strSql.ToString();

                    OleDbDataReader dr = cm.ExecuteReader();
                    // HasRows decides between updating the existing entry and inserting a new one;
                    // the reader is closed before the next command runs on the same connection.
                    HasFlags = dr.HasRows;
                    dr.Close(); cm.Dispose();
                    if (HasFlags) {
                        cm = cn.CreateCommand();
                        strSql.Length = 0;
                        strSql.Append("update 使用したコメント set ");
                        // Stamps 使用日 with the current date as a Jet #...# date literal.
                        strSql.Append(" 使用日 = ").Append("#").Append(System.DateTime.Now.ToString("yyyy/MM/dd")).Append("#");
                        strSql.Append(",診療区分 = ?");
                        cm.Parameters.AddWithValue("@shinryoKbn", obj.shinryoKbn ?? "");
                        // StartYmd and EndYmd go into the statement as raw text, so they must hold
                        // numbers for it to parse.
                        strSql.Append(",開始日 = ").Append(obj.StartYmd);
                        strSql.Append(",終了日 = ").Append(obj.EndYmd);
                        // Every row with this comment text is updated, refreshing 使用日 and copying
                        // 診療区分 and both dates from the master row.
                        strSql.Append(" where コメント = ?");
                        cm.Parameters.AddWithValue("@Comment", Comment ?? "");
                        cm.CommandText = strSql.ToString();
                        cm.ExecuteNonQuery();
                        cm.Dispose();
                    } else {
                        cm = cn.CreateCommand();
                        strSql.Length = 0;
                        strSql.Append("insert into 使用したコメント ");
                        strSql.Append("(コメント, 使用日, 診療区分, 開始日, 終了日) values ( ");
                        // The two ? placeholders are the first and third values, matching the
                        // order in which Comment and then shinryoKbn are added; the date and both
                        // numbers are written inline.
                        strSql.Append("?").Append(", ");
                        cm.Parameters.AddWithValue("@Comment", Comment ?? "");
                        strSql.Append("#").Append(System.DateTime.Now.ToString("yyyy/MM/dd")).Append("#").Append(", ");
                        strSql.Append("?").Append(", ");
                        cm.Parameters.AddWithValue("@shinryoKbn", obj.shinryoKbn ?? "");
                        strSql.Append(obj.StartYmd).Append(", ");
                        strSql.Append(obj.EndYmd).Append(")");
                        cm.CommandText = strSql.ToString();
                        cm.ExecuteNonQuery();
                        cm.Dispose();
                    }
                    cn.Close();
                }
            } catch (Exception ex) {
                throw;
            }
        }

        /// <summary>
        /// 使用したコメントセット
        /// </summary>
        /// <param name="shinryokbn"></param>
        public static CommentLists[] getUsedCommentLists(string shinryokbn = "", string ymd = "") {
            CommentLists[] lists = null;
            int i = 0;
            try {
                // An empty ymd defaults to today in yyyyMMdd form, the shape the integer
                // comparisons below expect.
                if (ymd == "") {
                    ymd = System.DateTime.Now.ToString("yyyyMMdd");
                }
                // One builder serves both passes and is cleared with Length = 0 before each.
                StringBuilder strSql = new StringBuilder();

                //補完ルーチン
                using (OleDbConnection cn = new OleDbConnection()) {
                    // First pass: for each used comment in range, addUsedCommentLists reloads 診療区分
                    // and dates from the master and sets 使用日 to today, opening its own connections
                    // while this reader is still open.
                    cn.ConnectionString = _connClient;
                    cn.Open();
                    OleDbCommand cm = new OleDbCommand();
                    cm = cn.CreateCommand();

                    strSql.Length = 0;
                    strSql.Append("select * ");
                    strSql.Append("from 使用したコメント ");
                    // Unlike the master queries, a 開始日 of 0 here also counts as no start limit.
                    strSql.Append("where ((開始日 = 0 or 開始日 <= ?").Append(") ");
                    cm.Parameters.Add("@ymdStart", OleDbType.Integer).Value = int.Parse(ymd);
                    strSql.Append("  and (終了日 = 0 or 終了日 >= ?").Append(")) ");
                    cm.Parameters.Add("@ymdEnd", OleDbType.Integer).Value = int.Parse(ymd);
                    if (shinryokbn != "") {
                        // Matches the first character of 診療区分, the same letter that
                        // getShinryoKbnLists puts before the colon.
                        strSql.Append(" and left(診療区分, 1) = ?");
                        cm.Parameters.AddWithValue("@shinryokbn", shinryokbn ?? "");
                    }
                    strSql.Append(" order by 診療区分, 使用日, コメント");
                    cm.CommandText = strSql.ToString();

                    OleDbDataReader dr = cm.ExecuteReader();
                    while (dr.Read()) {
                        // A comment no longer in the master is skipped by addUsedCommentLists and
                        // keeps its stored values.
                        addUsedCommentLists(dr["コメント"].ToString().Trim());
                    }
                    dr.Close(); cm.Dispose(); cn.Close();
                }

                //一覧ルーチン
                using (OleDbConnection cn = new OleDbConnection()) {
                    // Second pass repeats the same query after the refresh, so a row whose master
                    // dates moved out of range no longer appears and the listed values are the
                    // refreshed ones.
                    cn.ConnectionString = _connClient;
                    cn.Open();
                    OleDbCommand cm = new OleDbCommand();
                    cm = cn.CreateCommand();

                    strSql.Length = 0;
                    strSql.Append("select * ");
                    strSql.Append("from 使用したコメント ");
                    strSql.Append("where ((開始日 = 0 or 開始日 <= ?").Append(") ");
                    cm.Parameters.Add("@ymdStart", OleDbType.Integer).Value = int.Parse(ymd);
                    strSql.Append("  and (終了日 = 0 or 終了日 >= ?").Append(")) ");
                    cm.Parameters.Add("@ymdEnd", OleDbType.Integer).Value = int.Parse(ymd);
                    if (shinryokbn != "") {
                        strSql.Append(" and left(診療区分, 1) = ?");
                        cm.Parameters.AddWithValue("@shinryokbn", shinryokbn ?? "");
                    }
                    strSql.Append(" order by 診療区分, 使用日, コメント");
                    cm.CommandText = strSql.ToString();

                    OleDbDataReader dr = cm.ExecuteReader();
                    while (dr.Read()) {
                        // Stays null when no used comment matches.
                        Array.Resize(ref lists, i + 1);
                        lists[i] = new CommentLists();
                        lists[i].Comment = dr["コメント"].ToString().Trim();
                        lists[i].shinryoKbn = dr["診療区分"].ToString().Trim();
                        lists[i].StartYmd = dr["開始日"].ToString().Trim();
                        lists[i].EndYmd = dr["終了日"].ToString().Trim();
                        i++;
                    }
                    dr.Close(); cm.Dispose(); cn.Close();
                }
            } catch (Exception ex) {
                throw;
            }
            return lists;
        }

        /// <summary>
        /// 使用したコメント：キー項目名修正
        /// </summary>
        public static void AlterColumn() {
            // mdb標準
            try {
                using (OleDbConnection cn = new OleDbConnection()) {
                    // Same file as the client connection string, built again here on each call.
                    cn.ConnectionString = @"Provider=Microsoft.Jet.OLEDB.4.0;Data Source=""" 
                                        + comfn.AppPath + @"\" + comfn.AppName + @".mdb"";";
                    cn.Open();

                    //値確認
                    DataTable dt = new DataTable();
                    // The adapter opens its own connection from the string and loads the whole
                    // table only so its column names can be checked.
                    OleDbDataAdapter dad = new OleDbDataAdapter("select * from 使用したコメント", cn.ConnectionString);
                    dad.Fill(dt);

                    //診療区分の修正
                    OleDbCommand cmd;
                    string strSql;
                    bool HasFlag = false;
                    foreach (DataColumn dc in dt.Columns) {
                        // Column names are compared exactly, so a column spelled with different
                        // case counts as missing.
                        if (dc.ColumnName == "診療区分") {
                            HasFlag = true;
                            break;
                        }
                    }
                    //列の作成
                    if(!HasFlag) {
                        cmd = cn.CreateCommand();
                        // Adds 診療区分, which addUsedCommentLists writes and getUsedCommentLists
                        // filters on.
                        strSql = "ALTER TABLE 使用したコメント ADD COLUMN 診療区分 TEXT(255) NULL";
                        cmd.CommandText = strSql;
                        cmd.ExecuteNonQuery();
                        cmd.Dispose();
                    }
                    dad.Dispose(); dt.Dispose();

                    cn.Close();
                }
                using (OleDbConnection cn = new OleDbConnection()) {
                    // Same file as the master connection string.
                    cn.ConnectionString = @"Provider=Microsoft.Jet.OLEDB.4.0;Data Source=""" 
                                        + comfn.AppPath + @"\belsadex_pelsaliaComment.mdb"";";
                    cn.Open();

                    //値確認
                    DataTable dt = new DataTable();
                    OleDbDataAdapter dad = new OleDbDataAdapter("select * from コメント", cn.ConnectionString);
                    dad.Fill(dt);

                    OleDbCommand cmd;
                    string strSql;
                    bool HasFlag = false;
                    foreach (DataColumn dc in dt.Columns) {
                        // Only ID is checked: when it is missing both ID and 終了日 are added, and
                        // when it exists nothing is changed, even if 終了日 is absent.
                        if(dc.ColumnName == "ID") {
                            HasFlag = true;
                            break;
                        }
                    }

                    //列の作成
                    if(!HasFlag) {
                        //IDフィールド
                        cmd = cn.CreateCommand();
                        // Counter(1, 1) is a Jet autonumber starting at 1 and stepping by 1, made
                        // the primary key.
                        strSql = "ALTER TABLE コメント ADD COLUMN ID Counter(1, 1) CONSTRAINT PK_コメント PRIMARY KEY";
                        cmd.CommandText = strSql;
                        cmd.ExecuteNonQuery();
                        cmd.Dispose();

                        //終了フィールド
                        cmd = cn.CreateCommand();
                        strSql = "ALTER TABLE コメント ADD COLUMN 終了日 Long DEFAULT 0";
                        cmd.CommandText = strSql;
                        cmd.ExecuteNonQuery();
                        cmd.Dispose();
                        cmd = cn.CreateCommand();
                        // Sets 終了日 to 0 on every existing row, which the date filters treat as no
                        // end date.
                        strSql = "UPDATE コメント SET 終了日 = 0";
                        cmd.CommandText = strSql;
                        cmd.ExecuteNonQuery();
                        cmd.Dispose();
                    }
                    dad.Dispose(); dt.Dispose();

                    cn.Close();
                }
                using (OleDbConnection cn = new OleDbConnection()) {
                    // A third database that no other method in this class reads.
                    cn.ConnectionString = @"Provider=Microsoft.Jet.OLEDB.4.0;Data Source=""" 
                                        + comfn.AppPath + @"\belsadex_pelsaliaComment_Generator.mdb"";";
                    cn.Open();

                    //値確認
                    DataTable dt = new DataTable();
                    OleDbDataAdapter dad = new OleDbDataAdapter("select * from 使用したコメント", cn.ConnectionString);
                    dad.Fill(dt);

                    OleDbCommand cmd;
                    string strSql;
                    bool HasFlag = false;
                    foreach (DataColumn dc in dt.Columns) {
                        // Only 開始日 is checked, and when it is missing both 開始日 and 終了日 are added.
                        if(dc.ColumnName == "開始日") {
                            HasFlag = true;
                            break;
                        }
                    }

                    //列の作成
                    if(!HasFlag) {
                        cmd = cn.CreateCommand();
                        strSql = "ALTER TABLE 使用したコメント ADD COLUMN 開始日 Long DEFAULT 0";
                        cmd.CommandText = strSql;
                        cmd.ExecuteNonQuery();
                        cmd.Dispose();
                        cmd = cn.CreateCommand();
                        strSql = "ALTER TABLE 使用したコメント ADD COLUMN 終了日 Long DEFAULT 0";
                        cmd.CommandText = strSql;
                        cmd.ExecuteNonQuery();
                        cmd.Dispose();
                        cmd = cn.CreateCommand();
                        // Existing rows get 0 for both dates, the value the date filters in this
                        // class treat as no limit.
                        strSql = "UPDATE 使用したコメント SET 開始日 = 0, 終了日 = 0";
                        cmd.CommandText = strSql;
                        cmd.ExecuteNonQuery();
                        cmd.Dispose();
                    }
                    dad.Dispose(); dt.Dispose();

                    cn.Close();
                }
            } catch (Exception ex) {
                throw;
            }
        }
    }
}
