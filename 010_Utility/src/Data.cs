/*
 * Parses a Shift-JIS, comma-separated UKE receipt file into a Jet (Access) work database and
 * rewrites its comment records against a master comment database. deleteTable empties the work
 * tables, then insertUke walks the file line by line. RE records become PatientInfo rows.
 * SI/IY/TO/CO records that pass the filters are looked up in the master (getTargetStartYmd,
 * isExistShinryoCode, getData, getShinryokouiName), converted by changeComments and
 * changeHizukeWide, and written both as read (uke) and converted (uke_edit). showData,
 * getPatientInfo and getTempData read the work tables back, and UpdateEditTable saves changes to
 * one uke_edit row. Apart from _ds, the class keeps no state between calls beyond the two database
 * files, and the look-ahead helpers reopen the UKE file on each call.
 */
using System;
using System.Data;
using System.Data.OleDb;
using System.Text;
using System.IO;
using C1.Win.C1FlexGrid;
using System.Windows.Forms;
using Microsoft.VisualBasic;

namespace Utility
{
    /// <summary>
    /// Every field and method is static. Each database method opens and closes its own
    /// OleDbConnection, so calls do not depend on each other except for the clear-then-load order
    /// used with deleteTable and insertUke.
    /// </summary>
    class Data
    {
        /// <summary>
        /// Master database holding the コメント, コメントマスタ and 診療行為マスタ tables that the lookup methods
        /// query; the path is built from Const.AppPath when the type is initialized.
        /// </summary>
        private static readonly string _mdbMaster = Const.AppPath + @"\belsadex_pelsaliaComment.mdb";
        /// <summary>
        /// Jet 4.0 OLE DB connection string. The file path is wrapped in double quotes so that an
        /// application path containing spaces still parses as one value.
        /// </summary>
        private static readonly string _connMaster = "provider=microsoft.jet.oledb.4.0;data source=\"" + _mdbMaster + "\";";
        /// <summary>
        /// Work database named after Const.AppName, holding the PatientInfo, uke and uke_edit
        /// tables that deleteTable clears, insertUke fills and the grid and edit methods read or
        /// update.
        /// </summary>
        private static readonly string _mdbTemp = Const.AppPath + @"\" + Const.AppName + ".mdb";
        private static readonly string _connTemp = "provider=microsoft.jet.oledb.4.0;data source=\"" + _mdbTemp + "\";";
        /// <summary>
        /// DataSet from the most recent showData call; each call replaces it with a new instance.
        /// </summary>
        private static DataSet _ds = null;

        /// <summary>
        /// Indexed by the numeric sex field of an RE record: 0 gives "", 1 gives 男, 2 gives 女. Any
        /// other value throws IndexOutOfRangeException, which ends the whole insertUke run.
        /// </summary>
        private static readonly string[] SexLists = new string[] { "", "男", "女" };

        #region クラス定義
        /// <summary>
        /// One parsed SI/IY/TO/CO record. CommentCode1/CommentString1 hold the comment as read from
        /// the file, or from a work table in getTempData. Edit_CommentCode1/Edit_CommentString1
        /// hold the changeComments result written to uke_edit. Id plus Recno (the 1-based row in
        /// the file) identify the same record in both uke and uke_edit.
        /// </summary>
        public class uke
        {
            //患者番号
            public double Id;
            //行番号
            public int Recno;
            //状態
            public string Status;
            //識別
            public string RecType;
            //診療識別
            public string ShinType;
            //コード
            public string Code;
            //名称
            public string Name;
            //KU_DENCD
            public string KU_DENCD;
            //パターン
            public string Pattern;
            //コメント
            public string Comment;

            //コメントコード１
            public string CommentCode1;
            //コメント文字データ１
            public string CommentString1;
            //EDIT コメントコード
            public string Edit_CommentCode1;
            //EDIT コメント文字データ
            public string Edit_CommentString1;


        }

        /// <summary>
        /// Fields of one RE record, written to PatientInfo. insertUke keeps the current instance so
        /// that each following detail record can take its patient number from it.
        /// </summary>
        private class PatientInfo
        {
            //レセプト番号
            public double ReceiptNo;
            //患者番号
            public double Id;
            //氏名
            public string Name;
            //性別
            public string Sex;
            //生年月日
            public string Birthday;
            //氏名カナ
            public string Kana;
        }

        /// <summary>
        /// Field-only record grouping a comment with its classification, KU_DENCD, the practice it
        /// belongs to and a start date.
        /// </summary>
        private class CommentList
        {
            //コメント
            public string Comment;
            //分類
            public string Bunrui;
            //KU_DENCD
            public string KU_DENCD;

            //診療識別
            public string shinryoKbn;
            //診療コード
            public string shinryoCode;
            //診療行為
            public string shinryoKoui;

            //開始日
            public int StartYmd;


            //診療識別・分類
            public string shinryoKbnBunrui;
        }
        #endregion

        /// <summary>
        /// OLE DB ignores parameter names and binds each "?" placeholder by position. Callers must
        /// therefore add values in exactly the order the placeholders appear in the final SQL text.
        /// A null value is sent as an empty string, so every placeholder receives a value.
        /// </summary>
        private static void addParameter(OleDbCommand cmd, string value)
        {
            cmd.Parameters.AddWithValue("?", value ?? "");
        }

        /// <summary>
        /// Returns the latest 開始日 in コメント that is not after ymd, i.e. the start of the master
        /// revision in force on that date. Example: with revisions starting 20201001 and 20220401,
        /// ymd 20230515 gives 20220401 and ymd 20210101 gives 20201001. A result that converts to 0
        /// falls back to 20201001. The lookup methods below call this first and then keep rows with
        /// 開始日 at or after the returned value.
        /// </summary>
        public static int getTargetStartYmd(int ymd)
        {
            int targetStartYmd = 20201001;

            try
            {
                StringBuilder sbSql = new StringBuilder();

                using (OleDbConnection conn = new OleDbConnection())
                {
                    conn.ConnectionString = _connMaster;
                    conn.Open();

                    OleDbCommand cmd = new OleDbCommand();
                    cmd = conn.CreateCommand();

                    //キー（患者番号／行番号）を取得
                    sbSql.Length = 0;
                    sbSql.Append("select max(開始日) as MAX_開始日 ");
                    sbSql.Append("from コメント ");
                    // ymd is an int, so it is appended directly as digits rather than bound as a
                    // parameter.
                    sbSql.Append("where 開始日 <= ").Append(ymd.ToString());

                    cmd.CommandText = sbSql.ToString();

                    OleDbDataReader dr = cmd.ExecuteReader();
                    // An aggregate without GROUP BY yields one row even when no 開始日 qualifies,
                    // with a null MAX_開始日, so that case reaches the zero check below instead of
                    // skipping this block.
                    if (dr.Read())
                    {
                        targetStartYmd = (int)comfn.ToNumber(dr["MAX_開始日"].ToString());

                        if (targetStartYmd == 0)
                        {
                            targetStartYmd = 20201001;
                        }
                    }

                    dr.Close();

                    cmd.Dispose();
                    conn.Close();
                }
            }
            catch (Exception ex)
            {
                throw;
            }

            return targetStartYmd;
        }

        /// <summary>
        /// Empties PatientInfo, uke and uke_edit in the work database, one command each on a single
        /// connection, so a following insertUke starts from empty tables. If one delete fails, the
        /// exception propagates and the tables after it are left as they were.
        /// </summary>
        public static void deleteTable()
        {
            try
            {
                StringBuilder sbSql = new StringBuilder();

                using (OleDbConnection conn = new OleDbConnection())
                {
                    conn.ConnectionString = _connTemp;
                    conn.Open();

                    OleDbCommand cmd = new OleDbCommand();
                    cmd = conn.CreateCommand();

                    sbSql.Length = 0;
                    sbSql.Append("delete from PatientInfo ");
                    cmd.CommandText = sbSql.ToString();
                    cmd.ExecuteNonQuery();
                    cmd.Dispose();

                    cmd = conn.CreateCommand();
                    sbSql.Length = 0;
                    sbSql.Append("delete from uke ");
                    cmd.CommandText = sbSql.ToString();
                    cmd.ExecuteNonQuery();
                    cmd.Dispose();

                    cmd = conn.CreateCommand();
                    sbSql.Length = 0;
                    sbSql.Append("delete from uke_edit ");
                    cmd.CommandText = sbSql.ToString();
                    cmd.ExecuteNonQuery();
                    cmd.Dispose();

                    conn.Close();
                }
            }
            catch (Exception ex)
            {
                throw;
            }
        }

        /// <summary>
        /// Loads the UKE file at path uke in two passes: the first counts lines for the "n/total"
        /// progress text in lblMsg, the second handles each line by record type. IR sets the month
        /// used for master lookups. RE writes a PatientInfo row and starts a new patient.
        /// SI/IY/TO/CO records that survive the filters are looked up, converted and inserted into
        /// uke and uke_edit with Recno set to their 1-based row in the file. Rows are only added
        /// here; removing an earlier load is done by deleteTable.
        /// </summary>
        public static void insertUke(string uke, Label lblMsg)
        {
            // Default lookup date is the first day of the current month, formatted yyyyMM01, e.g.
            // a run in May 2023 gives 20230501. An IR record with a non-zero billing month
            // replaces it.
            int targetStartYmd = (int)comfn.ToNumber(DateTime.Now.ToString("yyyyMM01"));

            try
            {
                StringBuilder sbSql = new StringBuilder();

                using (OleDbConnection conn = new OleDbConnection())
                {
                    conn.ConnectionString = _connTemp;
                    conn.Open();

                    OleDbCommand cmd = new OleDbCommand();
                    
                    // State carried from line to line: PI is the current patient, saveShinType the
                    // last non-blank 診療識別 column, and saveShinryokoui/saveCommentCode the practice
                    // code that a CO comment attaches to. RE resets the two code holders but
                    // leaves saveShinType as it was.
                    PatientInfo PI = null;
                    //直近の修飾コードを保持する
                    string saveShinryokoui = "";
                    //直近のコメントコードを保持する
                    string saveCommentCode = "";
                    //直近の診療識別を保持する
                    string saveShinType = "";

                    // Era names indexed by the first digit of a 7-character birthday; that digit
                    // is 1-based, so it is reduced by one before indexing.
                    string[] gengoList = comfn.getGengoLists(false);

                    // The first pass only counts lines for the progress text. Because the file is
                    // opened twice, it must not change between the two passes.
                    int recCount = 0;
                    using (StreamReader sr = new StreamReader(uke, Encoding.GetEncoding("Shift-JIS")))
                    {
                        while (sr.Peek() > -1)
                        {
                            recCount++;
                            sr.ReadLine();
                        }
                        sr.Close();
                        sr.Dispose();
                    }

                    // gyo is the 1-based row of the current line. It is stored as Recno and passed
                    // to the look-ahead helpers, which count rows the same way.
                    int gyo = 0;
                    using (StreamReader sr = new StreamReader(uke, Encoding.GetEncoding("Shift-JIS")))
                    {
                        while (sr.Peek() > -1)
                        {
                            gyo++;

                            if (gyo == 374)
                            {
                                Console.Write("");
                            }
                            // DoEvents after each label update lets the form repaint during the
                            // long loop.
                            lblMsg.Text = "UKEを解析中...  " + gyo.ToString() + "/" + recCount.ToString() + "行";
                            Application.DoEvents();

                            // Lines are split on plain commas with no quote handling, and field
                            // positions come from Const. A line with fewer fields than an index
                            // used below throws IndexOutOfRangeException and aborts the load.
                            string[] TD = sr.ReadLine().Split(',');

                            switch (TD[Const.UKE_RecType].ToUpper())
                            {
                                case "IR":
                                    // A zero or blank billing month leaves targetStartYmd as it
                                    // was; continue moves on to the next line.
                                    if (comfn.ToNumber(TD[Const.UKE_IR_SeiYM]) == 0)
                                    {
                                        continue;
                                    }
                                    // e.g. billing month 202305 becomes 20230501, which is then
                                    // used for every following lookup.
                                    targetStartYmd = (int)comfn.ToNumber(TD[Const.UKE_IR_SeiYM] + "01");
                                    break;

                                case "RE":
                                    //修飾コードを初期化
                                    saveShinryokoui = "";
                                    //コメントコードを初期化
                                    saveCommentCode = "";

                                    // A new patient begins here; the previous PatientInfo object
                                    // is dropped, since its row is already written.
                                    PI = new PatientInfo();
                                    PI.ReceiptNo = comfn.ToNumber(TD[Const.UKE_RE_ReceiptNo]);
                                    PI.Id = comfn.ToNumber(TD[Const.UKE_RE_Id]);
                                    PI.Name = TD[Const.UKE_RE_Name];
                                    PI.Sex = SexLists[(int)comfn.ToNumber(TD[Const.UKE_RE_Sex])];
                                    // An 8-digit Gregorian birthday such as 19800512 is formatted
                                    // as "1980/05/12" and converted by ChangeWareki. For any other
                                    // length this result is replaced just below.
                                    string birthday = comfn.ChangeWareki(comfn.ToNumber(TD[Const.UKE_RE_Birthday]).ToString("0000/00/00"), false);
                                    if (TD[Const.UKE_RE_Birthday].Length != 8)
                                    {
                                        // Other lengths are read as era digit + 2-digit year +
                                        // month + day. Example: "3550512" gives gengoList[2] +
                                        // "55年5月12日", with ToNumber dropping the leading zero of
                                        // the month. A bad era digit or a string too short for the
                                        // substrings falls back to the raw field.
                                        try
                                        {
                                            int ea = (int)comfn.ToNumber(TD[Const.UKE_RE_Birthday].Substring(0, 1));
                                            string neng = gengoList[ea - 1];
                                            string yy = comfn.ToNumber(TD[Const.UKE_RE_Birthday].Substring(1, 2)).ToString();
                                            string mm = comfn.ToNumber(TD[Const.UKE_RE_Birthday].Substring(3, 2)).ToString();
                                            string dd = comfn.ToNumber(TD[Const.UKE_RE_Birthday].Substring(5, 2)).ToString();
                                            birthday = neng + yy + "年" + mm + "月" + dd + "日";
                                        }
                                        catch
                                        {
                                            birthday = TD[Const.UKE_RE_Birthday];
                                        }
                                    }
                                    PI.Birthday = birthday;
                                    PI.Kana = TD[Const.UKE_RE_Kana];

                                    // Receipt number and patient number are inlined as numbers;
                                    // name, sex, birthday and kana are bound in the order of the
                                    // column list.
                                    cmd = conn.CreateCommand();
                                    sbSql.Length = 0;
                                    sbSql.Append("insert into PatientInfo (");
                                    sbSql.Append("レセプト番号,");
                                    sbSql.Append("患者番号,");
                                    sbSql.Append("氏名,");
                                    sbSql.Append("性別,");
                                    sbSql.Append("生年月日,");
                                    sbSql.Append("カナ氏名) ");
                                    sbSql.Append("values ( ");
                                    sbSql.Append(PI.ReceiptNo.ToString()).Append(",");
                                    sbSql.Append(PI.Id.ToString()).Append(",");
                                    sbSql.Append("?").Append(",");
                                    sbSql.Append("?").Append(",");
                                    sbSql.Append("?").Append(",");
                                    sbSql.Append("?");
                                    sbSql.Append(")");
                                    cmd.CommandText = sbSql.ToString();
                                    addParameter(cmd, PI.Name);
                                    addParameter(cmd, PI.Sex);
                                    addParameter(cmd, PI.Birthday);
                                    addParameter(cmd, PI.Kana);
                                    cmd.ExecuteNonQuery();
                                    cmd.Dispose();
                                    break;

                                case "SI":
                                case "IY":
                                case "TO":
                                case "CO":
                                    // Column 1 holds the 診療識別. When it is blank the record belongs
                                    // to the same group as the one before, so the last non-blank
                                    // value is carried forward.
                                    if (TD[1] != "")
                                    {
                                        saveShinType = TD[1];
                                    }

                                    // An SI code becomes the attach point for following CO
                                    // records; outside 識別 70, a CO gets the last SI code since the
                                    // RE, or "" if there was none. The code is also kept in
                                    // saveCommentCode when the comment master lists it for the
                                    // current period, and that is the fallback used for CO records
                                    // under 識別 70.
                                    if (TD[Const.UKE_RecType].ToUpper() == "SI") 
                                    {
                                        saveShinryokoui = TD[Const.UKE_Code];
                                        //データが有る場合は、直近のコードとして保持
                                        if (isExistShinryoCode(saveShinryokoui, targetStartYmd))
                                        {
                                            saveCommentCode = saveShinryokoui;
                                        }
                                    }
                                    // For a CO under 識別 70, the practice code is searched forward
                                    // starting at the row after this one. getShinryokouiCodeCo70
                                    // returns the first SI found before the group ends.
                                    if (TD[Const.UKE_RecType].ToUpper() == "CO" && saveShinType == "70")
                                    {
                                        //修飾コードを探しに行く
                                        saveShinryokoui = getShinryokouiCodeCo70(uke, gyo + 1);
                                        if (saveShinryokoui == "")
                                        {
                                            //見つからない場合は、コメントもしくは、CO７０の直近の診療コードを退避した内容を採用する
                                            saveShinryokoui = saveCommentCode;
                                        }
                                    }

                                    // u.Id comes from PI, so a detail record before any RE record
                                    // throws NullReferenceException.
                                    uke u = new uke();
                                    u.Id = PI.Id;
                                    u.Recno = gyo;
                                    u.Status = "";
                                    u.RecType = TD[Const.UKE_RecType];
                                    // CO records carry no practice code of their own and are
                                    // stored under the attach code worked out above. The comment
                                    // columns sit at different positions per record type, hence
                                    // the separate Const indexes.
                                    switch (TD[Const.UKE_RecType].ToUpper())
                                    {
                                        case "SI":
                                            u.ShinType = saveShinType;
                                            u.Code = TD[Const.UKE_Code];
                                            u.CommentCode1 = TD[Const.UKE_SI_CommentCode1];
                                            u.CommentString1 = TD[Const.UKE_SI_CommentString1];
                                            break;
                                        case "IY":
                                            u.ShinType = saveShinType;
                                            u.Code = TD[Const.UKE_Code];
                                            u.CommentCode1 = TD[Const.UKE_IY_CommentCode1];
                                            u.CommentString1 = TD[Const.UKE_IY_CommentString1];
                                            break;
                                        case "TO":
                                            u.ShinType = saveShinType;
                                            u.Code = TD[Const.UKE_Code];
                                            u.CommentCode1 = TD[Const.UKE_TO_CommentCode1];
                                            u.CommentString1 = TD[Const.UKE_TO_CommentString1];
                                            break;
                                        case "CO":
                                            u.ShinType = saveShinType;
                                            u.Code = saveShinryokoui;
                                            u.CommentCode1 = TD[Const.UKE_CO_CommentCode1];
                                            u.CommentString1 = TD[Const.UKE_CO_CommentString1];
                                            break;
                                    }

                                    // Filters: inside this switch, continue applies to the
                                    // enclosing while loop, so a skipped record writes nothing. An
                                    // SI is kept only when the master lists its code and no
                                    // neighbouring CO covers it. It is dropped when the row before
                                    // is a CO under 識別 70, or when CO rows with a blank 識別 follow
                                    // it. Other record types are dropped when both comment fields
                                    // are empty.
                                    switch (TD[Const.UKE_RecType].ToUpper())
                                    {
                                        case "SI":
                                            //修飾コードが存在する場合
                                            if (isExistShinryoCode(u.Code, targetStartYmd))
                                            {
                                                if (checkCO70(uke, gyo - 1))
                                                {
                                                    continue;
                                                }
                                                //修飾コードの下行が修飾コマンド指定ならば、ここでは無視
                                                if (checkCommentSI(uke, gyo + 1))
                                                {
                                                    continue;
                                                }
                                            }
                                            else
                                            {
                                                continue;
                                            }
                                            break;
                                        default:
                                            if ((u.CommentCode1 == "") && (u.CommentString1 == ""))
                                            {
                                                continue;
                                            }
                                            break;
                                    }

                                    // Records whose 診療識別 converts to 99 pass the filters but are
                                    // never written.
                                    if (comfn.ToNumber(u.ShinType) != 99)
                                    {
                                        if (u.Code == "190201770")
                                        {
                                            Console.Write("");
                                        }
                                        //バイラル判定検査は除外
                                        if (u.CommentCode1 == "810000001")
                                        {
                                            // For comment code 810000001, getData runs only when
                                            // the practice code has at most one 分類 in the current
                                            // period. Otherwise Name, KU_DENCD, Pattern and
                                            // Comment stay null and changeComments works without
                                            // master data.
                                            if (getCount351Comment(u.Code, targetStartYmd) <= 1)
                                            {
                                                getData(ref u, targetStartYmd);
                                            }
                                        }
                                        else
                                        {
                                            // getData also matches on CommentCode1 when that code
                                            // is set and is not 810000001.
                                            getData(ref u, targetStartYmd);
                                        }

                                        // Overwrites any name getData set with the short name from
                                        // 診療行為マスタ, or with "" when no current row exists, so Name
                                        // is never null when changeComments reads it.
                                        u.Name = getShinryokouiName(u.Code, targetStartYmd);

                                        // Fills Edit_CommentCode1/Edit_CommentString1 and may set
                                        // Status, Pattern and KU_DENCD before both inserts read
                                        // them.
                                        changeComments(ref u, targetStartYmd);

                                        cmd = conn.CreateCommand();
                                        sbSql.Length = 0;
                                        // uke receives the record as read. 状態 is reduced to '*'
                                        // when changeComments set any status and to '' otherwise,
                                        // as an inlined literal; the six text fields are bound in
                                        // column order.
                                        sbSql.Append("insert into uke (");
                                        sbSql.Append("患者番号,");
                                        sbSql.Append("行番号,");
                                        sbSql.Append("状態,");
                                        sbSql.Append("識別,");
                                        sbSql.Append("診療識別,");
                                        sbSql.Append("コード,");
                                        sbSql.Append("名称,");
                                        sbSql.Append("コメントコード1, コメント文字データ1) ");
                                        sbSql.Append("values ( ");
                                        sbSql.Append(u.Id.ToString()).Append(",");
                                        sbSql.Append(u.Recno.ToString()).Append(",");
                                        if (u.Status.ToString() != "")
                                        {
                                            sbSql.Append("'").Append("*").Append("'").Append(",");
                                        }
                                        else
                                        {
                                            sbSql.Append("'").Append("").Append("'").Append(",");
                                        }
                                        sbSql.Append("?").Append(",");
                                        sbSql.Append("?").Append(",");
                                        sbSql.Append("?").Append(",");
                                        sbSql.Append("?").Append(",");
                                        sbSql.Append("?").Append(",");
                                        sbSql.Append("?");
                                        sbSql.Append(")");
                                        cmd.CommandText = sbSql.ToString();
                                        addParameter(cmd, u.RecType);
                                        addParameter(cmd, u.ShinType);
                                        addParameter(cmd, u.Code);
                                        addParameter(cmd, u.Name);
                                        addParameter(cmd, u.CommentCode1);
                                        addParameter(cmd, u.CommentString1);
                                        cmd.ExecuteNonQuery();
                                        cmd.Dispose();

                                        //Editテーブルへ保存
                                        cmd = conn.CreateCommand();
                                        sbSql.Length = 0;
                                        // uke_edit receives the full status text plus the
                                        // converted comment, Pattern and KU_DENCD, with nine
                                        // placeholders bound in the order of the column list. A
                                        // null Pattern or KU_DENCD, left when getData found no
                                        // row, is stored as ''.
                                        sbSql.Append("insert into uke_edit (");
                                        sbSql.Append("患者番号,");
                                        sbSql.Append("行番号,");
                                        sbSql.Append("状態,");
                                        sbSql.Append("識別,");
                                        sbSql.Append("診療識別,");
                                        sbSql.Append("コード,");
                                        sbSql.Append("名称,");
                                        sbSql.Append("パターン,");
                                        sbSql.Append("KU_DENCD, ");
                                        sbSql.Append("コメントコード1, コメント文字データ1) ");
                                        sbSql.Append("values ( ");
                                        sbSql.Append(u.Id.ToString()).Append(",");
                                        sbSql.Append(u.Recno.ToString()).Append(",");
                                        sbSql.Append("?").Append(",");
                                        sbSql.Append("?").Append(",");
                                        sbSql.Append("?").Append(",");
                                        sbSql.Append("?").Append(",");
                                        sbSql.Append("?").Append(",");
                                        sbSql.Append("?").Append(",");
                                        sbSql.Append("?").Append(",");
                                        sbSql.Append("?").Append(",");
                                        sbSql.Append("?");
                                        sbSql.Append(")");
                                        cmd.CommandText = sbSql.ToString();
                                        addParameter(cmd, u.Status.ToString());
                                        addParameter(cmd, u.RecType);
                                        addParameter(cmd, u.ShinType);
                                        addParameter(cmd, u.Code);
                                        addParameter(cmd, u.Name);
                                        addParameter(cmd, u.Pattern);
                                        addParameter(cmd, u.KU_DENCD);
                                        addParameter(cmd, u.Edit_CommentCode1);
                                        addParameter(cmd, u.Edit_CommentString1);
                                        cmd.ExecuteNonQuery();
                                        cmd.Dispose();
                                    }
                                    break;
                            }
                        }
                        sr.Close();
                        sr.Dispose();
                    }

                    conn.Close();

                }

                return;
            }
            catch (Exception ex)
            {
                throw;
            }
            finally
            {
                // Runs on success and on failure, so the progress text never stays on screen after
                // the load ends.
                lblMsg.Text = "";
                Application.DoEvents();
            }

        }

        /// <summary>
        /// Searches forward from row targetGno (1-based, inclusive) for the practice code that a CO
        /// under 識別 70 attaches to. The scan ends with "" at an RE row or at any row whose column 1
        /// is non-blank. It returns the code of the first SI reached before that. Example: a CO on
        /// row 10 followed by row 11 (CO, blank column 1) and row 12 (SI, blank column 1) gives row
        /// 12's code; a non-blank column 1 on row 11 gives "". Each call rereads the file from the
        /// start.
        /// </summary>
        private static string getShinryokouiCodeCo70(string uke, int targetGno)
        {
            string retData = "";

            int readGyo = 0;
            
            try
            {
                using (StreamReader sr = new StreamReader(uke, Encoding.GetEncoding("Shift-JIS")))
                {
                    while (sr.Peek() > -1)
                    {
                        //データ行を取得
                        string line = sr.ReadLine();
                        readGyo++;
                        // Rows before targetGno are read and discarded, because a StreamReader
                        // cannot move to a given line directly.
                        if (readGyo >= targetGno)
                        {
                            //CSVに分割
                            string[] s = line.Split(new char[] { ',' });

                            //レコード識別が"RE"
                            if (s[Const.UKE_RecType].ToUpper() == "RE" || s[1].ToUpper() != "")
                            {
                                break;
                            }
                            if (s[Const.UKE_RecType].ToUpper() == "SI")
                            {
                                retData = s[Const.UKE_Code];
                                break;
                            }
                        }
                    }
                }

            }
            catch (Exception ex)
            {
                throw;
            }
            return retData;
        }

        /// <summary>
        /// Reports whether any CO with a blank column 1 appears from row targetGno onward, until
        /// the scan stops at an RE row or at a row whose column 1 is non-blank and not "70". A
        /// match does not end the scan. Example: an SI on row 20, a blank-column CO on row 21 and
        /// column 1 "80" on row 22 give true; a row with "70" does not end the scan.
        /// </summary>
        private static bool checkCommentSI(string uke, int targetGno)
        {
            bool retData = false;
            int readGyo = 0;
            try
            {
                using (StreamReader sr = new StreamReader(uke, Encoding.GetEncoding("Shift-JIS")))
                {
                    while (sr.Peek() > -1)
                    {
                        //データ行を取得
                        string line = sr.ReadLine();
                        readGyo++;
                        if (readGyo >= targetGno)
                        {
                            //CSVに分割
                            string[] s = line.Split(new char[] { ',' });

                            //レコード識別が"RE"
                            if ((s[Const.UKE_RecType].ToUpper() == "RE") || (s[1].ToUpper() != "" && s[1].ToUpper() != "70"))
                            {
                                break;
                            }
                            if (s[Const.UKE_RecType].ToUpper() == "CO" && s[1] == "")
                            {
                                retData = true;
                            }
                        }
                    }
                }

            }
            catch (Exception ex)
            {
                throw;
            }
            return retData;
        }


        /// <summary>
        /// Returns whether row targetGno is a CO whose effective 診療識別 is 70. The effective value is
        /// the last non-blank column 1 on or before that row, taken from rows of every record type.
        /// A targetGno of 0 or past the end reads the whole file and returns false; the call for an
        /// SI on row 1 passes 0.
        /// </summary>
        private static bool checkCO70(string uke, int targetGno)
        {
            bool retData = false;
            int readGyo = 0;
            string saveShinType = "";

            try
            {
                using (StreamReader sr = new StreamReader(uke, Encoding.GetEncoding("Shift-JIS")))
                {
                    while (sr.Peek() > -1)
                    {
                        //データ行を取得
                        string line = sr.ReadLine();
                        readGyo++;

                        //CSVに分割
                        string[] s = line.Split(new char[] { ',' });
                        // Column 1 is read for every row, so a row without a comma throws
                        // IndexOutOfRangeException.
                        if (s[1] != "")
                        {
                            saveShinType = s[1];
                        }

                        if (readGyo == targetGno)
                        {
                            if (s[Const.UKE_RecType].ToUpper() == "CO" && saveShinType == "70")
                            {
                                retData = true;
                            }
                            break;
                        }
                    }
                }

            }
            catch (Exception ex)
            {
                throw;
            }
            return retData;
        }

        /// <summary>
        /// Loads uke for the grid named "fg" and uke_edit for any other grid, ordered by patient
        /// number and row, then binds the grid to the result. The adapter opens and closes the
        /// connection itself. The grid shows a snapshot, so later UpdateEditTable writes appear
        /// only after another call.
        /// </summary>
        public static void showData(C1FlexGrid fg)
        {
            try
            {
                string tableName = "";
                if(fg.Name == "fg" )
                {
                    tableName = "UKE";
                }
                else
                {
                    tableName = "UKE_Edit";
                }
                OleDbDataAdapter da = new OleDbDataAdapter(string.Format("select * from [{0}] order by 患者番号, 行番号", tableName), _connTemp);

                // A fresh DataSet per call keeps rows from a previous load or the other table out
                // of the binding.
                _ds = new DataSet();
                da.Fill(_ds, tableName);
                fg.SetDataBinding(_ds, tableName);

            }
            catch (Exception ex)
            {
                throw;
            }
        }

        /// <summary>
        /// Builds a one-line header for a patient, e.g. "(1234) 氏名 [男] &lt;birthday&gt;生 " with a
        /// trailing space, or "" when no PatientInfo row matches. Id is passed through ToNumber and
        /// inlined as a number.
        /// </summary>
        public static string getPatientInfo(string Id)
        {
            StringBuilder sb = new StringBuilder();
            sb.Length = 0;

            try
            {
                StringBuilder sbSql = new StringBuilder();

                using (OleDbConnection conn = new OleDbConnection())
                {
                    conn.ConnectionString = _connTemp;
                    conn.Open();

                    OleDbCommand cmd = new OleDbCommand();
                    cmd = conn.CreateCommand();

                    //キー（患者番号／行番号）を取得
                    sbSql.Length = 0;
                    sbSql.Append("select * ");
                    sbSql.Append("from PatientInfo ");
                    sbSql.Append("where 患者番号 = ").Append(comfn.ToNumber(Id).ToString());

                    cmd.CommandText = sbSql.ToString();

                    OleDbDataReader dr = cmd.ExecuteReader();
                    // Only the first matching row is used when the same patient number appears
                    // under more than one receipt.
                    if (dr.Read())
                    {
                        sb.Append("(").Append(dr["患者番号"].ToString()).Append(") ");
                        sb.Append(dr["氏名"].ToString()).Append(" ");
                        sb.Append("[").Append(dr["性別"].ToString()).Append("] ");
                        sb.Append(dr["生年月日"].ToString()).Append("生 ");
                    }

                    dr.Close();

                    cmd.Dispose();
                    conn.Close();
                }
            }
            catch (Exception ex)
            {
                throw;
            }

            return sb.ToString();
        }

        /// <summary>
        /// Whether コメント has rows with KU_DENCD = Code from the revision in force on ymd onward.
        /// Example: ymd 20230515 with revisions 20201001 and 20220401 checks only rows whose 開始日 is
        /// 20220401 or later.
        /// </summary>
        public static bool isExistCommentCode(string Code, int ymd)
        {
            bool retData = false;

            int targetStartYmd = getTargetStartYmd(ymd);

            try
            {
                StringBuilder sbSql = new StringBuilder();

                using (OleDbConnection conn = new OleDbConnection())
                {
                    conn.ConnectionString = _connMaster;
                    conn.Open();

                    OleDbCommand cmd = new OleDbCommand();
                    cmd = conn.CreateCommand();

                    //キー（患者番号／行番号）を取得
                    sbSql.Length = 0;
                    sbSql.Append("select * ");
                    sbSql.Append("from コメント ");
                    sbSql.Append("where KU_DENCD = ?");
                    sbSql.Append(" and 開始日 >= ").Append(targetStartYmd.ToString());

                    cmd.CommandText = sbSql.ToString();
                    addParameter(cmd, Code);

                    OleDbDataReader dr = cmd.ExecuteReader();
                    retData = dr.HasRows;

                    dr.Close();

                    cmd.Dispose();
                    conn.Close();
                }
            }
            catch (Exception ex)
            {
                throw;
            }

            return retData;
        }

        /// <summary>
        /// The same window check on 診療コード; insertUke uses it to decide which SI records are kept
        /// and which SI code becomes the fallback attach point.
        /// </summary>
        public static bool isExistShinryoCode(string Code, int ymd)
        {
            bool retData = false;

            int targetStartYmd = getTargetStartYmd(ymd);

            try
            {
                StringBuilder sbSql = new StringBuilder();

                using (OleDbConnection conn = new OleDbConnection())
                {
                    conn.ConnectionString = _connMaster;
                    conn.Open();

                    OleDbCommand cmd = new OleDbCommand();
                    cmd = conn.CreateCommand();

                    //キー（患者番号／行番号）を取得
                    sbSql.Length = 0;
                    sbSql.Append("select * ");
                    sbSql.Append("from コメント ");
                    sbSql.Append("where 診療コード = ?");
                    sbSql.Append(" and 開始日 >= ").Append(targetStartYmd.ToString());

                    cmd.CommandText = sbSql.ToString();
                    addParameter(cmd, Code);

                    OleDbDataReader dr = cmd.ExecuteReader();
                    retData = dr.HasRows;

                    dr.Close();

                    cmd.Dispose();
                    conn.Close();
                }
            }
            catch (Exception ex)
            {
                throw;
            }

            return retData;
        }

        /// <summary>
        /// Counts the distinct 分類 values for practice code Code in the current window: the inner
        /// query groups by 分類, and the outer COUNT(分類) counts those groups, leaving out a null 分類
        /// group. Example: rows with 分類 820, 830 and 830 give 2. The count row always exists, so no
        /// match gives 0.
        /// </summary>
        public static int getCount351Comment(string Code, int ymd)
        {
            int retData = 0;
            int targetStartYmd = getTargetStartYmd(ymd);

            try
            {
                StringBuilder sbSql = new StringBuilder();

                using (OleDbConnection conn = new OleDbConnection())
                {
                    conn.ConnectionString = _connMaster;
                    conn.Open();

                    OleDbCommand cmd = new OleDbCommand();
                    cmd = conn.CreateCommand();

                    //キー（患者番号／行番号）を取得
                    sbSql.Length = 0;
                    sbSql.Append("select count(分類) as cnt ");
                    sbSql.Append("from ( ");
                    sbSql.Append("select 分類 ");
                    sbSql.Append("from コメント ");
                    sbSql.Append("where 診療コード = ?");
                    sbSql.Append(" and 開始日 >= ").Append(targetStartYmd.ToString());
                    sbSql.Append(" group by 分類 ");
                    sbSql.Append(" ) ");

                    cmd.CommandText = sbSql.ToString();
                    addParameter(cmd, Code);

                    OleDbDataReader dr = cmd.ExecuteReader();
                    if (dr.Read())
                    {
                        retData = (int)comfn.ToNumber(dr["cnt"].ToString());
                    }

                    dr.Close();

                    cmd.Dispose();
                    conn.Close();
                }
            }
            catch (Exception ex)
            {
                throw;
            }

            return retData;
        }

        /// <summary>
        /// Returns the trimmed コメントコード of the first コメントマスタ row whose kanji text contains bui,
        /// whose 変更年月日 is not after ymd and whose 廃止年月日 is '99999999'. Dates are compared as text,
        /// which orders 8-digit yyyymmdd values correctly. With no ORDER BY, the engine decides
        /// which of several matches comes first. Returns "" when nothing matches.
        /// </summary>
        public static string getKU_DENCDfromBui(string bui, int ymd)
        {
            string retData = "";
            try
            {
                StringBuilder sbSql = new StringBuilder();

                using (OleDbConnection conn = new OleDbConnection())
                {
                    conn.ConnectionString = _connMaster;
                    conn.Open();

                    OleDbCommand cmd = new OleDbCommand();
                    cmd = conn.CreateCommand();

                    //キー（患者番号／行番号）を取得
                    sbSql.Length = 0;
                    sbSql.Append("select * ");
                    sbSql.Append("from コメントマスタ ");
                    sbSql.Append("where コメント文_漢字名称 like ?");
                    sbSql.Append(" and 変更年月日 <= ").Append("'").Append(ymd.ToString()).Append("'");
                    sbSql.Append(" and 廃止年月日 = '99999999' ");

                    cmd.CommandText = sbSql.ToString();
                    // bui is wrapped in % for a contains match. The full-width ＿ that
                    // changeComments appends is an ordinary character here, so it must literally
                    // follow the part name in the master text.
                    addParameter(cmd, "%" + bui + "%");

                    OleDbDataReader dr = cmd.ExecuteReader();
                    if (dr.Read())
                    {
                        retData = dr["コメントコード"].ToString().Trim();
                    }

                    dr.Close();

                    cmd.Dispose();
                    conn.Close();

                }
            }
            catch (Exception ex)
            {
                throw;
            }

            return retData;
        }

        /// <summary>
        /// Short kanji name of the practice from 診療行為マスタ, using the same current-revision rules as
        /// getKU_DENCDfromBui; returns "" when no row qualifies.
        /// </summary>
        public static string getShinryokouiName(string code, int ymd)
        {
            string retData = "";
            try
            {
                StringBuilder sbSql = new StringBuilder();

                using (OleDbConnection conn = new OleDbConnection())
                {
                    conn.ConnectionString = _connMaster;
                    conn.Open();

                    OleDbCommand cmd = new OleDbCommand();
                    cmd = conn.CreateCommand();

                    //キー（患者番号／行番号）を取得
                    sbSql.Length = 0;
                    sbSql.Append("select 省略漢字 ");
                    sbSql.Append("from 診療行為マスタ ");
                    sbSql.Append("where 診療行為コード = ?");
                    sbSql.Append(" and 変更年月日 <= ").Append("'").Append(ymd.ToString()).Append("'");
                    sbSql.Append(" and 廃止年月日 = '99999999' ");

                    cmd.CommandText = sbSql.ToString();
                    addParameter(cmd, code);

                    OleDbDataReader dr = cmd.ExecuteReader();
                    if (dr.Read())
                    {
                        retData = dr["省略漢字"].ToString().Trim();
                    }

                    dr.Close();

                    cmd.Dispose();
                    conn.Close();

                }
            }
            catch (Exception ex)
            {
                throw;
            }

            return retData;
        }


        /// <summary>
        /// Fills u's Name, KU_DENCD, Pattern (from 分類) and Comment from the first コメント row for
        /// u.Code in the current window. When u.CommentCode1 is set and is not 810000001, the row
        /// must also have that KU_DENCD. Otherwise rows for any KU_DENCD qualify, and the
        /// descending sort makes the largest KU_DENCD win. When no row matches, u is left
        /// unchanged.
        /// </summary>
        public static void getData(ref uke u, int ymd)
        {

            int targetStartYmd = getTargetStartYmd(ymd);

            try
            {
                StringBuilder sbSql = new StringBuilder();

                using (OleDbConnection conn = new OleDbConnection())
                {
                    conn.ConnectionString = _connMaster;
                    conn.Open();

                    OleDbCommand cmd = new OleDbCommand();
                    cmd = conn.CreateCommand();

                    //キー（患者番号／行番号）を取得
                    sbSql.Length = 0;
                    sbSql.Append("select * ");
                    sbSql.Append("from コメント ");
                    sbSql.Append("where 診療コード = ?");
                    sbSql.Append(" and 開始日 >= ").Append(targetStartYmd.ToString());
                    // The first value is added before the optional clause is appended. This still
                    // binds correctly, because positional binding follows the order of "?" in the
                    // final text, and the 診療コード placeholder comes first.
                    addParameter(cmd, u.Code);

                    if (u.CommentCode1 != "" && u.CommentCode1 != "810000001")
                    {
                        sbSql.Append(" and KU_DENCD = ?");
                        addParameter(cmd, u.CommentCode1);
                    }
                    sbSql.Append(" order by KU_DENCD desc ");
                    cmd.CommandText = sbSql.ToString();

                    OleDbDataReader dr = cmd.ExecuteReader();
                    if (dr.Read())
                    {
                        u.Name = dr["診療行為"].ToString().Trim();
                        u.KU_DENCD = dr["KU_DENCD"].ToString().Trim();
                        u.Pattern = dr["分類"].ToString().Trim();
                        u.Comment = dr["コメント"].ToString().Trim();
                    }

                    dr.Close();

                    cmd.Dispose();
                    conn.Close();

                }
            }
            catch (Exception ex)
            {
                throw;
            }

        }

        /// <summary>
        /// コメントを置換します
        /// </summary>
        /// <param name="u"></param>
        /// <returns></returns>
        public static void changeComments(ref uke u, int ymd)
        {
            // Works on the copies cd1/str1 and stores them in the Edit_* fields at the end, so the
            // original comment stays available for the uke table. Step one, for 識別 70 only,
            // derives KU_DENCD, Pattern and side text from the imaging body-part text. Step two
            // replaces the comment code with u.KU_DENCD according to Pattern and fills str1 with
            // fixed text, a prompt or converted data.
            string cd1 = u.CommentCode1;
            string str1 = u.CommentString1;

            try
            {
                switch (comfn.ToNumber(u.ShinType))
                {
                    case 70:
                        //デジタル撮影 
                        if ((comfn.ToNumber(cd1) != 0) && comfn.ToNumber(cd1) != 810000001)
                        {
                            u.Edit_CommentCode1 = cd1;
                            u.Edit_CommentString1 = str1;
                            return;
                        }
                        else
                        {
                            // str1 without full-width brackets is the value kept when none of the
                            // branches below replaces it. The parsing below uses the unmodified
                            // CommentString1.
                            str1 = str1.Replace("（", "").Replace("）", "");
                            // After "（デジタル撮影）" and "（Ｅ）" are removed, splitting on "Ｘ－Ｐ" leaves
                            // the body part in ctstr[0] and, when present, the imaging kind in
                            // ctstr[1].
                            string[] ctstr = u.CommentString1.Replace("（デジタル撮影）", "").Replace("（Ｅ）", "").Split(new string[] { "Ｘ－Ｐ" }, StringSplitOptions.None);
                            if (ctstr != null)
                            {
                                string shak = "";
                                if (ctstr.Length > 1)
                                {
                                    shak = ctstr[1].Trim();
                                }
                                else
                                {
                                    // Without an "Ｘ－Ｐ" suffix the kind comes from the practice
                                    // name. The checks run in this order, so a name containing
                                    // several keywords takes the last one matched.
                                    if(u.Name.Contains("単純撮影"))
                                    {
                                        shak = "（単純撮影）";
                                    }
                                    if (u.Name.Contains("ＣＴ撮影"))
                                    {
                                        shak = "（ＣＴ撮影）";
                                    }
                                    if (u.Name.Contains("ＭＲＩ撮影"))
                                    {
                                        shak = "（ＭＲＩ撮影）";
                                    }
                                }
                                // Search text for the master. Example: body "右胸部" with kind
                                // "（単純撮影）" gives "撮影部位（単純撮影）：胸部＿". Sides 右/左/両 are removed, and
                                // the trailing ＿ requires the master text to continue with ＿ right
                                // after the part name.
                                string ctstr2 = "撮影部位" + shak + "：" + ctstr[0].Trim().Replace("右", "").Replace("左", "").Replace("両", "") + "＿";
                                // "骨" is removed everywhere unless the text contains "骨盤", which
                                // keeps its 骨.
                                if (!ctstr2.Contains("骨盤"))
                                {
                                    ctstr2 = ctstr2.Replace("骨", "");
                                }

                                string KU_DENCD = getKU_DENCDfromBui(ctstr2, ymd);

                                // Retries without ＿ as a plain contains match.
                                if (KU_DENCD == "")
                                {
                                    ctstr2 = ctstr2.Replace("＿", "");
                                    KU_DENCD = getKU_DENCDfromBui(ctstr2, ymd);
                                }

                                //脊柱ですか？
                                bool isSekichuu = false;
                                if (KU_DENCD != "")
                                {
                                    u.KU_DENCD = KU_DENCD;
                                    // Pattern is the first three characters of the code, so a code
                                    // shorter than three characters throws
                                    // ArgumentOutOfRangeException.
                                    u.Pattern = u.KU_DENCD.Substring(0, 3);
                                }
                                else
                                {
                                    // Joint fallback: e.g. "膝関節" is retried as "膝". A hit sets
                                    // isSekichuu, which later appends "関節" to the side text.
                                    if (ctstr[0].Trim().Contains("関節"))
                                    {
                                        ctstr2 = ctstr2.Replace("関節", "");
                                        KU_DENCD = getKU_DENCDfromBui(ctstr2, ymd);
                                        if (KU_DENCD != "")
                                        {
                                            u.KU_DENCD = KU_DENCD;
                                            u.Pattern = u.KU_DENCD.Substring(0, 3);
                                            isSekichuu = true;
                                        }
                                    }
                                    // Last fallback is the "その他" entry for the imaging kind, with
                                    // fixed texts for CT and MRI. A hit here also sets isSekichuu.
                                    if (KU_DENCD == "")
                                    {
                                        ctstr2 = "撮影部位" + shak + "：その他";
                                        if (ctstr2.Contains("ＣＴ撮影"))
                                        {
                                            ctstr2 = "撮影部位（ＣＴ撮影）（その他）";
                                        }
                                        if (ctstr2.Contains("ＭＲＩ撮影"))
                                        {
                                            ctstr2 = "撮影部位（ＭＲＩ撮影）（その他）";
                                        }

                                        KU_DENCD = getKU_DENCDfromBui(ctstr2, ymd);
                                        if (KU_DENCD != "")
                                        {
                                            u.KU_DENCD = KU_DENCD;
                                            u.Pattern = u.KU_DENCD.Substring(0, 3);
                                            isSekichuu = true;
                                        }
                                    }
                                }
                                // For code 830189000 the comment text is the whole trimmed body
                                // part, sides included. Other 830 codes keep only the side words.
                                if(KU_DENCD == "830189000")
                                {
                                    str1 = ctstr[0].Trim();
                                }
                                else if(KU_DENCD != "" && u.Pattern == "830")
                                {
                                    // Sides are collected in the order 右, 左, 両. Example: body
                                    // "右膝関節" matched through the joint fallback with an 830 code
                                    // gives str1 "右関節"; "両膝" matched directly gives "両". A body
                                    // text without any side keeps str1 from above.
                                    if (ctstr[0].Trim().Contains("右") || ctstr[0].Trim().Contains("左") || ctstr[0].Trim().Contains("両"))
                                    {
                                        str1 = "";
                                        string[] RHCStr = new string[] { "右", "左", "両" };
                                        foreach (string s in RHCStr)
                                        {
                                            if (ctstr[0].Trim().Contains(s))
                                            {
                                                str1 = str1 + s;
                                            }
                                        }
                                        if(isSekichuu)
                                        {
                                            str1 = str1 + "関節";
                                        }
                                    }
                                }
                            }
                        }
                        break;
                }

                // Pattern step: for each listed pattern, nothing changes when cd1 already equals
                // u.KU_DENCD. Otherwise cd1 becomes u.KU_DENCD and Status records which rule
                // applied. Patterns not listed here leave cd1 and str1 as they are, with Status
                // still "".
                switch (comfn.ToNumber(u.Pattern))
                {
                    //キーの置換
                    case 820:
                        if (cd1 != u.KU_DENCD)
                        {
                            cd1 = u.KU_DENCD;
                            // Pattern 820 replaces the code and drops the comment text entirely.
                            str1 = "";

                            u.Status = "(820)電算コードに置換＋文字列は記録しない";
                        }
                        break;

                    case 830:
                        if (cd1 != u.KU_DENCD)
                        {
                            cd1 = u.KU_DENCD;
                                                        
                            u.Status = "(830)電算コードに置換＋一部の文字列情報を記録する";
                            // An empty text gets a prompt whose label comes from u.Comment:
                            // "{351}" is removed and the text before the first ':' is used.
                            // Example: "{351}検査日:…" gives "※ここに【検査日】を入力してください". Split returns at
                            // least one element, so this labelled prompt replaces the generic one
                            // set just before it.
                            if (str1 == "")
                            {
                                str1 = "※ここに必要なコメントを入力してください";
                                string[] s = u.Comment.Replace("{351}", "").Split(':');
                                if (s != null)
                                {
                                    //情報の要点とは？
                                    str1 = "※ここに【" + s[0].Trim() + "】を入力してください";
                                }
                            }
                        }
                        break;

                    case 831:
                        if (cd1 != u.KU_DENCD)
                        {
                            cd1 = u.KU_DENCD;
                            // Pattern 831 records the practice code as full-width digits (locale
                            // 1041, Japanese), e.g. "160000310" becomes "１６００００３１０".
                            str1 = Strings.StrConv(u.Code, VbStrConv.Wide, 1041);
                            u.Status = "(831)電算コードに置換＋診療行為コード";
                        }
                        break;


                    case 840:
                        if (cd1 != u.KU_DENCD)
                        {
                            // Patterns 840 and 842 replace only the code and keep the existing
                            // text.
                            cd1 = u.KU_DENCD;

                            u.Status = "(840)電算コードに置換＋一部の数字情報等を記録する";
                        }
                        break;
                    case 842:
                        if (cd1 != u.KU_DENCD)
                        {
                            cd1 = u.KU_DENCD;

                            u.Status = "(842)電算コードに置換＋一部の数字情報等を記録する";
                        }
                        break;
                    case 850:
                        if (cd1 != u.KU_DENCD)
                        {
                            cd1 = u.KU_DENCD;

                            u.Status = "(850)電算コードに置換＋年月日";
                            // changeHizukeWide returns its generic prompt when it finds no usable
                            // date; that prompt is then replaced by the labelled one built from
                            // u.Comment.
                            str1 = changeHizukeWide(str1, ymd);
                            if (str1 == "※ここに必要な年月日を入力して下さい。")
                            {
                                string[] s = u.Comment.Replace("{351}", "").Split(':');
                                if (s != null)
                                {
                                    //情報の要点とは？
                                    str1 = "※ここに【" + s[0].Trim() + "】を入力してください";
                                }
                            }


                        }
                        break;
                    case 851:
                        if (cd1 != u.KU_DENCD)
                        {
                            cd1 = u.KU_DENCD;

                            u.Status = "(851)電算コードに置換＋一部の数字情報等を記録する";

                            // Same prompt rule as 830, but the generic text asks for a number.
                            if (str1 == "")
                            {
                                str1 = "※ここに必要な数字を入力してください";
                                string[] s = u.Comment.Replace("{351}", "").Split(':');
                                if (s != null)
                                {
                                    //情報の要点とは？
                                    str1 = "※ここに【" + s[0].Trim() + "】を入力してください";
                                }
                            }

                        }
                        break;

                    case 852:
                        if (cd1 != u.KU_DENCD)
                        {
                            cd1 = u.KU_DENCD;

                            u.Status = "(852)電算コードに置換＋一部の数字情報等を記録する";
                            if (str1 == "")
                            {
                                str1 = "※ここに必要な数字を入力してください";
                                string[] s = u.Comment.Replace("{351}", "").Split(':');
                                if (s != null)
                                {
                                    //情報の要点とは？
                                    str1 = "※ここに【" + s[0].Trim() + "】を入力してください";
                                }

                            }

                        }
                        break;
                }

                // Reached on every path except the early return under 識別 70.
                u.Edit_CommentCode1 = cd1;
                u.Edit_CommentString1 = str1;

            }
            catch (Exception ex)
            {
                throw;
            }
        }

        /// <summary>
        /// Editテーブルを更新します
        /// </summary>
        /// <param name="u"></param>
        public static void UpdateEditTable(uke u)
        {
            // Writes the five editable fields of the uke_edit row identified by u.Id and u.Recno;
            // the keys are inlined as numbers and the values bound in SET order. If no row
            // matches, nothing changes and no error is raised. Null fields are stored as ''.
            try
            {
                StringBuilder sbSql = new StringBuilder();

                using (OleDbConnection conn = new OleDbConnection())
                {
                    conn.ConnectionString = _connTemp;
                    conn.Open();

                    OleDbCommand cmd = new OleDbCommand();
                    cmd = conn.CreateCommand();

                    sbSql.Length = 0;
                    sbSql.Append("update uke_edit set ");
                    sbSql.Append("状態 = ?");
                    sbSql.Append(",パターン = ?");
                    sbSql.Append(",KU_DENCD = ?");
                    sbSql.Append(",コメントコード1 = ?");
                    sbSql.Append(",コメント文字データ1 = ?");
                    sbSql.Append(" where 患者番号 = ").Append(u.Id.ToString());
                    sbSql.Append(" and 行番号 = ").Append(u.Recno.ToString());

                    cmd.CommandText = sbSql.ToString();
                    addParameter(cmd, u.Status);
                    addParameter(cmd, u.Pattern);
                    addParameter(cmd, u.KU_DENCD);
                    addParameter(cmd, u.Edit_CommentCode1);
                    addParameter(cmd, u.Edit_CommentString1);
                    cmd.ExecuteNonQuery();

                    cmd.Dispose();
                    conn.Close();
                }
            }
            catch (Exception ex)
            {
                throw;
            }
        }

        /// <summary>
        /// Reads one row of uke_edit (type 2) or uke (any other type) into a new uke object, or
        /// returns null when no row matches. Both tables must have KU_DENCD and パターン columns for
        /// the reader indexer. For uke_edit the stored edited comment comes back in
        /// CommentCode1/CommentString1, while the Edit_* fields stay null, and UpdateEditTable
        /// stores null fields as ''.
        /// </summary>
        public static uke getTempData(double Id, int Recno, int type)
        {
            uke retData = null;
            try
            {
                string tableName = "uke";
                if (type == 2)
                {
                    tableName = "uke_edit";
                }

                StringBuilder sbSql = new StringBuilder();

                using (OleDbConnection conn = new OleDbConnection())
                {
                    conn.ConnectionString = _connTemp;
                    conn.Open();

                    OleDbCommand cmd = new OleDbCommand();
                    cmd = conn.CreateCommand();

                    sbSql.Length = 0;
                    sbSql.Append("select * from ").Append(tableName);
                    sbSql.Append(" where 患者番号 = ").Append(Id.ToString());
                    sbSql.Append(" and 行番号 = ").Append(Recno.ToString());

                    cmd.CommandText = sbSql.ToString();

                    OleDbDataReader dr = cmd.ExecuteReader();
                    if (dr.Read())
                    {

                        retData = new uke();
                        retData.Id = comfn.ToNumber(dr["患者番号"].ToString());
                        retData.Recno = (int)comfn.ToNumber(dr["行番号"].ToString());
                        retData.Status = dr["状態"].ToString();
                        retData.RecType = dr["識別"].ToString();
                        retData.ShinType = dr["診療識別"].ToString();
                        retData.Code = dr["コード"].ToString();
                        retData.Name = dr["名称"].ToString();
                        retData.KU_DENCD = dr["KU_DENCD"].ToString();
                        retData.Pattern = dr["パターン"].ToString();
                        retData.CommentCode1 = dr["コメントコード1"].ToString();
                        retData.CommentString1 = dr["コメント文字データ1"].ToString();
                    }

                    dr.Close();

                    cmd.Dispose();
                    conn.Close();
                }
            }
            catch (Exception ex)
            {
                throw;
            }

            return retData;
        }

        /// <summary>
        /// Normalizes a date comment in three stages, each working on the output of the one before.
        /// Stage 1 turns "label：yyyy年m月d日" into the wareki form of that date. Stage 2 adds a year
        /// taken from ymd to "label：m月d日". Stage 3 turns an era date into wide digits: era number,
        /// yy, mm, dd. Text without '：' or without a recognizable date ends as the generic prompt.
        /// Errors in stages 1 and 2 are ignored; errors in stage 3 propagate to the caller.
        /// </summary>
        private static string changeHizukeWide(string CommentString, int ymd)
        {
            string retData = CommentString;
            try
            {
                
                if (CommentString.Contains("年") &&
                    CommentString.Contains("月") &&
                    CommentString.Contains("日"))
                {
                    try
                    {
                        //記録したい情報を選択してください
                        char c = char.Parse("：");
                        if (CommentString.Contains(c.ToString()) == false)
                        {
                            //記録したい選択情報を選択してください
                            if(CommentString.Contains("　"))
                            {
                                //記録したい情報を選択してください
                                //　記録する予定の方法の番号を記載
                                c = char.Parse("　");
                            }

                        }
                        string[] RCS = CommentString.Split(c);
                        string[] RCS1 = RCS[1].Split('年');

                        int yy = (int)comfn.ToNumber(Strings.StrConv(RCS1[0], VbStrConv.Narrow, 1041).Trim());
                        // Only a 4-digit year is converted. Example: "実施日：２０２３年５月１２日" gives 2023,
                        // 5 and 12, and the text becomes "実施日：" plus the widened ChangeWareki
                        // result for "2023/05/12". A 1- or 2-digit era year is left for stage 3.
                        if (yy.ToString().Length == 4)
                        {
                            string[] RCS2 = RCS1[1].Split('月');
                            int mm = (int)comfn.ToNumber(Strings.StrConv(RCS2[0], VbStrConv.Narrow, 1041));
                            int dd = (int)comfn.ToNumber(Strings.StrConv(RCS2[1].Replace("日", ""), VbStrConv.Narrow, 1041));

                            string hi = Strings.StrConv(comfn.ChangeWareki(yy.ToString() + "/" + mm.ToString("00") + "/" + dd.ToString("00"), false), VbStrConv.Wide, 1041);

                            // The text is rebuilt with '：', so a space-separated input reaches
                            // stages 2 and 3 with a colon.
                            CommentString = RCS[0] + "：" + hi;
                        }
                    }
                    catch { };
                }
                if (CommentString.Contains("：") == true &&
                        CommentString.Contains("年") == false &&
                        CommentString.Contains("月") &&
                        CommentString.Contains("日"))
                {
                    try
                    {
                        //最終診療日イ） 5月4日
                        string[] RCS = CommentString.Split('：');
                        //5月4日
                        int oldMM = (int)comfn.ToNumber(Strings.StrConv(RCS[1].Split('月')[0], VbStrConv.Narrow, 1041));


                        // Year inference. Example: ymd 20230201 and "最終診療日：１２月２０日" give month 12 >
                        // 2, so the previous year (20220201) is used. The wareki text of that date
                        // up to 年 is inserted before the month. Only RCS[1] follows the label, so
                        // text after a second '：' is dropped.
                        DateTime ed = DateTime.Parse(ymd.ToString("0000/00/00"));
                        if (ed.Month < oldMM)
                        {
                            ymd = (int)comfn.ToNumber(ed.AddYears(-1).ToString("yyyyMMdd"));
                        }
                        string hi = Strings.StrConv(comfn.ChangeWareki(ymd.ToString("0000/00/00"), false), VbStrConv.Wide, 1041);
                        string[] hih = hi.Split('年');


                        CommentString = RCS[0] + "：" + hih[0] + "年" + RCS[1];
                    }
                    catch { };

                }
                if (CommentString.Contains("：") == true)
                {
                    // Stage 3 needs '：' plus either both 年 and 月 or a full-width '．'. 年/月 text is
                    // matched against getGengoLists(false), and dotted text against
                    // getGengoLists(true) converted to full width.
                    if ((CommentString.Contains("年") && CommentString.Contains("月")) || CommentString.Contains("．"))
                    {
                        string[] gengoList;
                        if (CommentString.Contains("年") && CommentString.Contains("月"))
                        {
                            gengoList = comfn.getGengoLists(false);
                        }
                        else
                        {
                            gengoList = comfn.getGengoLists(true);
                            for (int i = 0; i < gengoList.Length;i++ )
                            {
                                gengoList[i] = Strings.StrConv(gengoList[i], VbStrConv.Wide, 1041);
                            }

                        }



                        if (gengoList != null)
                        {
                            int gNo = 0;
                            string gCh = "";
                            // gNo is the 1-based position of the first era string found anywhere
                            // in the text; 0 means none was found and the text is left unchanged.
                            for (int i = 0; i < gengoList.Length; i++)
                            {
                                if (CommentString.Contains(gengoList[i]))
                                {
                                    gNo = i + 1;
                                    gCh = gengoList[i];
                                    break;
                                }
                            }

                            if (gNo > 0 && CommentString.Contains("：") == true)
                            {

                                string youtei = "";
                                string[] yk = CommentString.Split('：');
                                if (yk != null)
                                {
                                    // The first '：'-separated segment that contains the era string
                                    // is taken as the date.
                                    for(int i=0;i<yk.Length;i++)
                                    {
                                        if(yk[i].Contains(gCh))
                                        {
                                            youtei = yk[i];
                                            break;
                                        }
                                    }
                                }
                                if (youtei != "")
                                {
                                    string mm = "";
                                    string dd = "00";
                                    string yy = "00";

                                    youtei = youtei.Replace(gCh, "");

                                    // Example: era found at index 4 and segment "<era>５年１２月２０日"
                                    // give "5.12.20", so yy "05", mm "12", dd "20", and the result
                                    // is "5051220" widened to "５０５１２２０". A missing day gives dd
                                    // "00"; a missing month throws IndexOutOfRangeException.
                                    string[] hizuke = Strings.StrConv(youtei.Replace("年", ".").Replace("月", ".").Replace("日", ""), VbStrConv.Narrow, 1041).Split('.');
                                    yy = comfn.ToNumber(hizuke[0]).ToString("00");
                                    mm = comfn.ToNumber(hizuke[1]).ToString("00");
                                    if (hizuke.Length > 2)
                                    {
                                        dd = comfn.ToNumber(hizuke[2]).ToString("00");
                                    }

                                    CommentString = gNo.ToString() + yy + mm + dd;
                                    CommentString = Strings.StrConv(CommentString, VbStrConv.Wide, 1041);
                                }
                            }
                        }
                    }
                    else
                    {
                        // Text with '：' but neither a 年/月 date nor '．' gets the generic prompt.
                        CommentString = "※ここに必要な年月日を入力して下さい。";
                    }
                }
                else
                {
                    CommentString = "※ここに必要な年月日を入力して下さい。";
                }
                retData = CommentString;

            }
            catch (Exception ex)
            {
                throw;
            }
            return retData;
        }


    }
}
