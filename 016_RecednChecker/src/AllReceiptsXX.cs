/*
 * Reads a receipt list file and runs its checks. ReadAllReceipts picks the reader from a setting.
 * CreateAllReceipts decodes each line into a record and builds the container from the first IR
 * record. It passes every later record to Add. Add keeps GO and RS records singly, starts a new
 * Receipt at each RE record, drops HEN records and appends every other record to the latest
 * receipt. Check then works through the IR record, the receipts, RS and GO in that order, and logs
 * an UNEXCEPETED_EXCEPTION error wherever a check throws.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.IO;
using System.Text;
using System.Windows.Forms;

namespace RecednChecker
{
    #region AllReceipts派生クラス（レセプト電算形式リスト全体を表す）

    /// <summary>
    /// すべてのレセプトの記録する
    /// </summary>
    public abstract class AllReceipts : ICheckable
    {
        /// <summary>レセプト電算形式リストファイルを読み込む</summary>
        /// <param name="fileName">レセプト電算形式リストファイル名</param>
        public static AllReceipts ReadAllReceipts(string fileName)
        {
            // A YAKKYOKU value of 0 builds the medical AllReceiptsIka; any other value builds
            // AllReceiptsChozai from the same file name.
            if (DrsIni.Settings.YAKKYOKU == 0) {
                return AllReceiptsIka.CreateAllReceipts(fileName);
            } else {
                return AllReceiptsChozai.CreateAllReceipts(fileName);
            }
        }


        /// <summary>レセ全レコードに追加する</summary>
        /// <param name="dr">電算、レセプト、それ以外のすべてのレコード</param>
        public abstract void Add(PelsaliaRecord dr);

        /// <summary>請求月 <c>取得のみ</c></summary>
        public static int SeikyuTsuki { get { return 0; } }
        /// <summary>審査支払機関 <c>取得のみ</c></summary>
        public static int ShinsaShiharaiKikan { get { return 0; } }

        /// <summary>
        /// AllReceiptsIka returns the IR record's line number, which its constructor captured.
        /// </summary>
        public abstract int Line { get; }

        /// <summary>チェック処理</summary>
        public abstract void Check(ErrorWriter ew);
    }

    /// <summary>医科</summary>
    public class AllReceiptsIka : AllReceipts
    {
        #region フィールド定義

        /// <summary>GOレコード</summary>
        GORecord go;

        /// <summary>RSレコード</summary>
        RSRecord rs;

        /// <summary>全レコード</summary>
        List<IReceipt> receipts = new List<IReceipt>();

        /// <summary>IRレコード</summary>
        IRRecord ir;

        /// <summary>IRレコードの行番号</summary>
        int _line;


        /// <summary>請求月</summary>
        static int _SeikyuTsuki;

        /// <summary>審査支払機関 <c>取得のみ</c></summary>
        static int _ShinsaShiharaiKikan;


        #endregion

        #region 公開コンストラクタ
        /// <summary>
        /// AllReceiptsを初期化する
        /// </summary>
        /// <param name="ir">IRレコード</param>
        public AllReceiptsIka(IRRecord ir)
        {
            _line = ir.Line;
            this.ir = ir;
            // These statics are shared, so each new instance overwrites them, and
            // AllReceiptsIka.SeikyuTsuki reports the most recently built object; the base
            // AllReceipts.SeikyuTsuki keeps returning 0.
            _SeikyuTsuki = ir.SeikyuTsuki;
            _ShinsaShiharaiKikan = ir.ShinsaShiharaiKikan;
        }
        #endregion

        #region 内部使用メソッド

        /// <summary>追加（内部）</summary>
        /// <param name="dr">内容</param>
        public override void Add(PelsaliaRecord dr)
        {
            // Only the last GO record is kept; an earlier one is replaced.
            if (dr is GORecord) {
                go = dr as GORecord;
                return;
            }

            // An RS record also sets IsRousai on the stored IR record, so later reads of that flag
            // return true.
            if (dr is RSRecord) {
                rs = dr as RSRecord;
                this.ir.IsRousai = true;
                return;
            }

            // Each RE record opens a new Receipt, and the records after it belong to that receipt
            // until the next RE.
            if (dr is RERecord) {
                receipts.Add(new Receipt(dr as RERecord));
                return;
            }

            // HEN records are dropped and stored nowhere.
            if (dr is HENRecord) {
                return;
            }

            // This needs an RE earlier in the file: with no receipt yet the index is -1, and List
            // throws ArgumentOutOfRangeException.
            receipts[receipts.Count - 1].Add(dr);
        }
        #endregion

        #region 公開静的プロパティ

        /// <summary>請求月 <c>取得のみ</c></summary>
        public static int SeikyuTsuki { get { return _SeikyuTsuki; } }
        /// <summary>審査支払機関 <c>取得のみ</c></summary>
        public static int ShinsaShiharaiKikan { get { return _ShinsaShiharaiKikan; } }

        #endregion

        /// <summary>
        /// チェック処理
        /// </summary>
        /// <param name="ew">エラー書き出しクラス</param>
        public override void Check(ErrorWriter ew)
        {
            // IRチェック
            try { ir.Check(ew); } catch { ir.ErrorOut(ew, ErrorID.UNEXCEPETED_EXCEPTION, "チェック中にエラーが発生しました。このレコードのチェックをスキップします。", ""); }

            // レセプトが空かどうか
            if (receipts.Count == 0)
                ew.ErrorOut(ErrorID.RECEIPT_NOT_EXIST, 0, 0, 0, 0, "", "", 0, "レセプト情報が出力されていません。", "");

            // Only the first 仮 receipt gets RE_IS_KARI_RECEIPT, and this flag stops later ones
            // from repeating it; every receipt still runs its own Check.
            bool hasKariReceipt = false;

            // 仮Rが無いか
            // 通常レセプトのチェック
            foreach (IReceipt r in receipts) {
                // Items that are not Receipt instances are skipped entirely.
                Receipt re = r as Receipt;
                if (re != null) {
                    if (!hasKariReceipt && re.IsKariReceipt) {
                        hasKariReceipt = true;
                        re.RE.ErrorOut(ew, ErrorID.RE_IS_KARI_RECEIPT, "仮レセプトです。提出できません。再計算して下さい。", "");
                    }
                    // An exception inside one receipt's check is caught and logged against its RE
                    // record, and the loop goes on to the next receipt.
                    try { re.Check(ew); } catch {re.RE.ErrorOut(ew, ErrorID.UNEXCEPETED_EXCEPTION, "チェック中にエラーが発生しました。このレセプトのチェックをスキップします。", ""); }
                }
            }

            // RS
            try { if (rs != null) { rs.Check(ew); } } catch { rs.ErrorOut(ew, ErrorID.UNEXCEPETED_EXCEPTION, "チェック中にエラーが発生しました。このレコードのチェックをスキップします。", ""); }

            // GO
            try { if (go != null) { go.Check(ew); } } catch { go.ErrorOut(ew, ErrorID.UNEXCEPETED_EXCEPTION, "チェック中にエラーが発生しました。このレコードのチェックをスキップします。", ""); }
        }

        /// <summary>
        /// IRレコードの行番号
        /// </summary>
        /// <returns>IRレコードが記録されていた行番号</returns>
        public override int Line
        {
            get
            {
                return _line;
            }
        }

        /// <summary>
        /// ファイル全体を読み取って初期化した AllReceipts インスタンスを返す
        /// </summary>
        /// <param name="fileName">すべてのレコードが連なったファイル</param>
        /// <returns>読み取られたファイルの内容に対応した AllReceipts インスタンス</returns>
        public static AllReceiptsIka CreateAllReceipts(string fileName)
        {
            AllReceiptsIka ar = null;

            // Lines are decoded as Shift_JIS, and the reader is disposed when the using block
            // ends, even when an exception escapes it.
            using (StreamReader sr = new StreamReader(fileName, Encoding.GetEncoding("Shift_Jis")))
            {
                string s;

                int lineNoCur = 0;
                while ((s = sr.ReadLine()) != null)
                {
                    // Line numbers start at 1 because the counter is incremented before each
                    // record is built.
                    PelsaliaRecord dr = PelsaliaRecord.MakePelsaliaRecord(s, ++lineNoCur);

                    // A second IR record stops loading with an exception that names its line.
                    if (dr is IRRecord && ar != null) {
                        throw new Exception(dr.Line + "行目に2回めのIRレコードが存在します。");
                    }

                    if (dr is IRRecord) {
                        ar = new AllReceiptsIka(dr as IRRecord);
                        continue;
                    }

                    // The IR record must be the first record: until it appears, ar is null and
                    // this call throws NullReferenceException.
                    ar.Add(dr);
                }
            }

            // A file with no lines returns null.
            return ar;
        }


    }
    #endregion
}
