/*
 * Builds one dispensing claim set from a Shift_Jis file and runs its checks. CreateAllReceipts
 * reads the file line by line, turns each line into a PelsaliaRecord, builds the object from the
 * YK record and passes every later record to Add. Add keeps the GO and RS records aside, opens a
 * new ReceiptChouzai for each RE record and hands all other records to the newest receipt. Check
 * then runs the YK record, each receipt, RS and GO in that order, each guarded so that one
 * exception does not stop the rest. The claim month and review period are static, so the most
 * recently constructed instance sets them for every caller.
 */
using System;
using System.IO;
using System.Collections.Generic;
using System.Text;

namespace RecednChecker
{
    /// <summary>
    /// 医療レセプト全体を表すクラス。請求年月等を保持する。
    /// </summary>
    public class AllReceiptsChozai : AllReceipts
    {
        /// <summary>
        /// Set by Add; a later GO or RS record replaces an earlier one. Both stay null if the file
        /// has none, and Check then skips them.
        /// </summary>
        private GORecord go;
        private RSRecord rs;
        private YKRecord yk;
        private int _line;

        /// <summary>
        /// One entry per RE record, in file order. Add appends detail records to the last entry, so
        /// record order in the file decides which receipt owns a detail line.
        /// </summary>
        private List<IReceipt> receipts = new List<IReceipt>();

        /// <summary>
        /// 請求年月
        /// </summary>
        private static int _SeikyuTsuki;

        /// <summary>
        /// 審査支払期間
        /// </summary>
        private static int _ShinsaShiharaiKikan;

        /// <summary>
        /// 請求年月を返す
        /// </summary>
        public static int SeikyuTsuki
        {
            get { return _SeikyuTsuki; }
        }

        /// <summary>
        /// 審査支払期間を返す
        /// </summary>
        public static int ShinsaShiharaiKikan
        {
            get { return _ShinsaShiharaiKikan; }
        }

        /// <summary>
        /// Copies the YK line number and overwrites the static claim month and review period, so
        /// the values from any earlier instance are lost.
        /// </summary>
        public AllReceiptsChozai(YKRecord yk)
        {
            this._line = yk.Line;
            this.yk = yk;
            _SeikyuTsuki = yk.SeikyuTsuki;
            _ShinsaShiharaiKikan = yk.ShinsaShiharaiKikan;
        }

        /// <summary>
        /// レコードを追加
        /// </summary>
        /// <param name="dr"></param>
        public override void Add(PelsaliaRecord dr)
        {
            // The type tests run in this order. A HEN record is dropped, and any record type not
            // listed is treated as a detail line of the current receipt.
            if (dr is GORecord)
            {
                this.go = dr as GORecord;
                return;
            }
            else if (dr is RSRecordChozai)
            {
                this.rs = dr as RSRecordChozai;
                // Receiving an RS record marks the YK record as work-accident.
                this.yk.IsRousai = true;
                return;
            }
            else if (dr is RERecordChozai)
            {
                //新規レセの場合
                this.receipts.Add(new ReceiptChouzai(dr as RERecordChozai));
            }
            else if (dr is HENRecord)
            {
                return;
            }
            else
            {
                // A detail record that arrives before the first RE record makes Count - 1 equal
                // -1, and the list indexer throws ArgumentOutOfRangeException.
                this.receipts[this.receipts.Count - 1].Add(dr);
            }
        }

        /// <summary>
        /// チェックを行い、エラーを出力する
        /// </summary>
        /// <param name="ew"></param>
        public override void Check(ErrorWriter ew)
        {
            // Each stage has its own try/catch. An exception is written as UNEXCEPETED_EXCEPTION
            // against that record, and checking moves on to the next stage.
            try
            {
                this.yk.Check(ew);
            }
            catch
            {
                this.yk.ErrorOut(ew, ErrorID.UNEXCEPETED_EXCEPTION,
                    "チェック中にエラーが発生しました。このレコードのチェックをスキップします。",
                    "");
            }

            // An empty list is reported with zeroed positions, but the remaining checks still run.
            if (receipts.Count == 0)
            {
                ew.ErrorOut(ErrorID.RECEIPT_NOT_EXIST, 0, 0, 0, 0, "", "", 0, "レセプト情報が出力されていません。", "");
            }

            // Only the first provisional receipt gets RE_IS_KARI_RECEIPT. Later ones are still
            // checked but are not flagged again.
            bool kariReceiptSetZumi = false;
            foreach (IReceipt receipt in this.receipts)
            {
                // Receipts that are not ReceiptChouzai produce a null here and are passed over
                // without any output.
                ReceiptChouzai rec = receipt as ReceiptChouzai;
                if (rec != null)
                {
                    if (!kariReceiptSetZumi && rec.IsKariReceipt)
                    {
                        kariReceiptSetZumi = true;
                        rec.RE.ErrorOut(ew, ErrorID.RE_IS_KARI_RECEIPT, "仮レセプトです。提出できません。再計算して下さい。", "");
                    }

                    try
                    {
                        rec.Check(ew);
                    }
                    catch
                    {
                        rec.RE.ErrorOut(ew, ErrorID.UNEXCEPETED_EXCEPTION,
                            "チェック中にエラーが発生しました。このレセプトのチェックをスキップします。",
                            "");
                    }
                }
            }

            try
            {
                if (rs != null)
                {
                    rs.Check(ew);
                }
            }
            catch
            {
                // Reached only when rs is non-null, because a null rs skips the call that could
                // throw.
                rs.ErrorOut(ew, ErrorID.UNEXCEPETED_EXCEPTION,
                    "チェック中にエラーが発生しました。このレコードのチェックをスキップします。",
                    "");
            }

            try
            {
                if (this.go != null)
                {
                    this.go.Check(ew);
                }
            }
            catch
            {
                this.go.ErrorOut(ew, ErrorID.UNEXCEPETED_EXCEPTION,
                    "チェック中にエラーが発生しました。このレコードのチェックをスキップします。",
                    "");
            }
        }

        /// <summary>
        /// YKレコードが記載された行数
        /// </summary>
        public override int Line { get { return _line; } }

        /// <summary>
        /// 電算ファイルから調剤レセプトのセットを作る
        /// </summary>
        /// <param name="fileName"></param>
        /// <returns></returns>
        public static AllReceiptsChozai CreateAllReceipts(string fileName)
        {
            AllReceiptsChozai allReceipts = null;
            using (StreamReader file = new StreamReader(fileName, Encoding.GetEncoding("Shift_Jis")))
            {
                string line;
                // Pre-incremented, so record line numbers start at 1.
                int lineNo = 0;
                while ((line = file.ReadLine()) != null)
                {
                    PelsaliaRecord dr;
                    dr = PelsaliaRecord.MakePelsaliaRecord(line, ++lineNo);
                    // Only one YK record is allowed; a second one aborts the whole load with an
                    // exception that gives its line.
                    if (dr is YKRecord)
                    {
                        if (allReceipts != null)
                        {
                            throw new Exception(dr.Line + "行目に2回めのIRレコードが存在します。");
                        }
                        allReceipts = new AllReceiptsChozai(dr as YKRecord);
                    }
                    else
                    {
                        // If the first record is not YK, allReceipts is still null here and the
                        // call throws NullReferenceException.
                        allReceipts.Add(dr);
                    }
                }
            }

            // Null for a file with no lines.
            return allReceipts;
        }
    }
}
