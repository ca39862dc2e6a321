/*
 * Collects the records that follow one RE record into a single receipt and checks them as a unit.
 * Add is called once for each following record. It copies identifying values from RE into the
 * record, keeps HO, RR and AR in single slots and other types in per-type lists, and groups detail
 * records into Shoho objects. RR and AR write their PaperId and ShinryoTsuki back into RE and set
 * the IsRousai flags, which are copied into each record only at the moment it is added, so the
 * order of Add calls matters. Check runs each record's own checks and compares the HO, RR, AR and
 * KO totals with sums over the Shoho groups, turning any exception into a reported error.
 */
using System;
using System.Collections.Generic;

namespace RecednChecker
{
    /// <summary>
    /// 1レセプト分のRE、HO、KO、SY、SI、IY、TO、GAレコードのセットを表わすクラスです。
    /// </summary>
    public class Receipt : IReceipt, ICheckable
    {
        #region フィールド

        /// <summary>
        /// RE
        /// </summary>
        internal readonly RERecord RE;

        /// <summary>
        /// HO
        /// </summary>
        private HORecord ho;
        /// <summary>
        /// RR
        /// </summary>
        private RRRecord rr;
        /// <summary>
        /// AR
        /// </summary>
        private ARRecord ar;

        /// <summary>
        /// SN
        /// </summary>
        private List<SNRecord> sn = new List<SNRecord>();
        /// <summary>
        /// JD
        /// </summary>
        private List<JDRecord> jd = new List<JDRecord>();
        /// <summary>
        /// MF
        /// </summary>
        private List<MFRecord> mf = new List<MFRecord>();

        /// <summary>
        /// KO
        /// </summary>
        private List<KORecord> ko = new List<KORecord>();
        /// <summary>
        /// SY
        /// </summary>
        private List<SYRecord> sy = new List<SYRecord>();

        /// <summary>
        /// Detail records grouped in arrival order: a record whose ShinryoShikibetsu is 0 joins the
        /// last group, and any other value opens a new group. All the total checks sum over these
        /// groups.
        /// </summary>
        private List<Shoho> shoho = new List<Shoho>();

        /// <summary>
        /// NI
        /// </summary>
        private List<NIRecord> ni = new List<NIRecord>();

        /// <summary>
        /// SJ
        /// </summary>
        private List<SJRecord> sj = new List<SJRecord>();
        
        /// <summary>
        /// 票の行番号
        /// </summary>
        private int _line;
        #endregion
        #region 結果のフィールド
        /// <summary>
        /// 労災票
        /// </summary>
        private bool IsRousai = false;

        /// <summary>
        /// 労災アフターケア
        /// </summary>
        private bool IsRousaiAfter = false;

        /// <summary>
        /// 後期高齢者
        /// </summary>
        private bool IsKouki = false;

        /// <summary>
        /// カルテ無し票記載あり
        /// </summary>
        public bool IsKariReceipt = false;
        #endregion

        /// <summary>
        /// Kept private so every Receipt is built from an RE record, which Add and Check use
        /// without a null test.
        /// </summary>
        private Receipt(){ }

        /// <summary>
        /// Receiptクラスのコンストラクタです。
        /// </summary>
        /// <param name="re"></param>
        public Receipt(RERecord re)
        {
            // Line is fixed to the RE record's line when the receipt is created.
            this._line = re.Line;
            this.RE = re;
        }

        /// <summary>
        /// レコードを追加します。
        /// </summary>
        /// <param name="dr"></param>
        public void Add(PelsaliaRecord dr)
        {
            // Every record takes RE's Pidnum and Pname, and NyuinDate below, whatever its type.
            dr.Pidnum = RE.Pidnum;
            dr.Pname = RE.Pname;

            // RR and AR carry their own PaperId and ShinryoTsuki parsed from their lines, so those
            // values are not overwritten here; the RR and AR branches below copy them into RE.
            // IsRousai and IsRousaiAfter are read at this moment, so a record added before the RR
            // or AR record keeps false.
            if (!(dr is RRRecord) && !(dr is ARRecord))
            {
                dr.ShinryoTsuki = RE.ShinryoTsuki;
                dr.PaperId = RE.PaperId;
                dr.IsRousai = this.IsRousai;
                dr.IsRousaiAfter = this.IsRousaiAfter;
            }
            dr.NyuinDate = RE.NyuinDate;

            // The duplicate test comes before any slot is assigned, so a second HO, RR or AR
            // throws with both line numbers and the first record stays in place.
            if (dr is HORecord)
            {
                if (ho != null)
                    throw new Exception(ho.Line + "行目と" + dr.Line
                        + "行目により、1レセプトに複数のHOレコードが存在します。");
            }
            else if (dr is RRRecord)
            {
                if (rr != null)
                    throw new Exception(rr.Line + "行目と" + dr.Line
                        + "行目により、1レセプトに複数のRRレコードが存在します。");
            }
            else if (dr is ARRecord)
            {
                if (ar != null)
                    throw new Exception(ar.Line + "行目と" + dr.Line
                        + "行目により、1レセプトに複数のARレコードが存在します。");
            }
            if (dr is HORecord)
            {
                this.ho = dr as HORecord;
                // An HokenshaBango of exactly 8 characters starting with "39" sets IsKouki, while
                // a 6-character number never does. The flag reaches only detail records added
                // after this HO record.
                if (this.ho.HokenshaBango.Length == 8 && this.ho.HokenshaBango.StartsWith("39"))
                    this.IsKouki = true;
                return;
            }
            else if (dr is RRRecord)
            {
                this.rr = dr as RRRecord;
                // Marks the receipt and RE as IsRousai and replaces RE's PaperId and ShinryoTsuki
                // with the RR values, so records added later inherit them through the copy at the
                // top of Add.
                this.IsRousai = true;
                this.RE.PaperId = rr.PaperId;
                this.RE.ShinryoTsuki = rr.ShinryoTsuki;
                this.RE.IsRousai = true;
                return;
            }
            else if (dr is ARRecord)
            {
                this.ar = dr as ARRecord;
                this.IsRousai = true;
                // Same as the RR branch, and it also sets IsRousaiAfter on both the receipt and
                // RE.
                this.IsRousaiAfter = true;
                this.RE.PaperId = ar.PaperId;
                this.RE.ShinryoTsuki = ar.ShinryoTsuki;
                this.RE.IsRousai = true;
                this.RE.IsRousaiAfter = true;
                return;
            }
            else if (dr is KORecord)
            {
                this.ko.Add(dr as KORecord);
                return;
            }
            else if (dr is SYRecord)
            {
                this.sy.Add(dr as SYRecord);
                return;
            }
            else if (dr is ITekiyoRecord)
            {
                // Detail records also receive SeikyuTsuki, read from AllReceiptsIka at the time of
                // the call, plus RE's dates and birth date and the current IsRousai and IsKouki
                // flags.
                ITekiyoRecord r = dr as ITekiyoRecord;
                r.SeikyuTsuki = AllReceiptsIka.SeikyuTsuki;
                r.ShinryoTsuki = RE.ShinryoTsuki;
                r.NyuinDate = RE.NyuinDate;
                r.IsRousai = IsRousai;
                r.IsKouki = IsKouki;
                r.SeinenGappi = RE.SeinenGappi;
                // Example: ShinryoShikibetsu values 21, 0, 0, 33 arriving in that order give two
                // groups, [21, 0, 0] and [33]. A 0 that arrives when no group exists yet opens a
                // group of its own.
                if (r.ShinryoShikibetsu == 0 && shoho.Count > 0)
                    shoho[shoho.Count - 1].Add(r);
                else
                    shoho.Add(new Shoho(r));
                // Any IYRecord whose ShinryoShikibetsu is nonzero and below 10, for example 5,
                // sets IsKariReceipt. Nothing here resets it to false.
                if (r.ShinryoShikibetsu != 0 && r.ShinryoShikibetsu < 10
                    && r is IYRecord)
                    IsKariReceipt = true;
                return;
            }
            else if (dr is NIRecord)
            {
                this.ni.Add(dr as NIRecord);
                return;
            }
            else if (dr is SJRecord)
            {
                this.sj.Add(dr as SJRecord);
                return;
            }
            else if (dr is SNRecord)
            {
                this.sn.Add(dr as SNRecord);
                return;
            }
            else if (dr is JDRecord)
            {
                this.jd.Add(dr as JDRecord);
                return;
            }
            else if (dr is MFRecord)
            {
                this.mf.Add(dr as MFRecord);
                return;
            }
            else throw new Exception(dr.Line + "行目の予期せぬレコードをレセプトに追加しようとしています。");
        }

        /// <summary>
        /// Sums the SHUHOKEN points of every Shoho group, excluding none, and compares the sum with
        /// ho.Ten. For example, groups of 120 and 35 give 155, so an HO total of 150 is reported
        /// with both numbers. It is only called after ho is known to be non-null.
        /// </summary>
        private void CheckHOTensu(ErrorWriter ew)
        {
            int tensu = 0;
            foreach (Shoho s in shoho)
            {
                tensu += s.GetTensu(FutanHoken.SHUHOKEN);
            }

            if (ho.Ten != tensu)
            {
                ho.ErrorOut(ew, ErrorID.HO_GOUKEI_TENSU_DIFFERENT,
                   "HOレコードの合計点数が集計結果と不一致です。(合計点数:" + ho.Ten
                   + " 集計結果:" + tensu + ")");
            }
        }

        /// <summary>
        /// Sums GetTensu and GetKingaku, with no payer argument, over every group whose first
        /// record's ShinryoShikibetsu is not 97, and compares the sums with rr.Ten and rr.Kingaku.
        /// Both mismatches are reported under RR_GOUKEI_TENSU_DIFFERENT, the points first.
        /// </summary>
        private void CheckRRTensuKingaku(ErrorWriter ew)
        {
            int tensu=0, kingaku=0;
            foreach (Shoho s in shoho)
            {
                if (s.FirstRecord.ShinryoShikibetsu != 97)
                {
                    tensu += s.GetTensu();
                    kingaku += s.GetKingaku();
                }
            }

            if (rr.Ten != tensu)
            {
                rr.ErrorOut(ew, ErrorID.RR_GOUKEI_TENSU_DIFFERENT,
                    "RRレコードの小計点数が集計結果と不一致です。(小計点数:" + rr.Ten
                    + " 集計結果:" + tensu + ")");
            }

            if (rr.Kingaku != kingaku)
            {
                rr.ErrorOut(ew, ErrorID.RR_GOUKEI_TENSU_DIFFERENT,
                    "RRレコードの小計金額が集計結果と不一致です。(小計金額:" + rr.Kingaku
                    + " 集計結果:" + kingaku + ")");
            }
        }
        /// <summary>
        /// Uses the same summation and exclusion as the RR check, compared with the ARRecord's Ten
        /// (小計点数) and Kingaku (小計金額（ロ）). Mismatches are also reported under the RR error ID.
        /// </summary>
        private void CheckARTensuKingaku(ErrorWriter ew)
        {
            int tensu = 0, kingaku = 0;
            foreach (Shoho s in shoho)
            {
                if (s.FirstRecord.ShinryoShikibetsu != 97)
                {
                    tensu += s.GetTensu();
                    kingaku += s.GetKingaku();
                }
            }

            if (ar.Ten != tensu)
            {
                ar.ErrorOut(ew, ErrorID.RR_GOUKEI_TENSU_DIFFERENT,
                    "ARレコードの小計点数が集計結果と不一致です。(小計点数:" + ar.Ten
                    + " 集計結果:" + tensu + ")");
            }

            if (ar.Kingaku != kingaku)
            {
                ar.ErrorOut(ew, ErrorID.RR_GOUKEI_TENSU_DIFFERENT,
                    "ARレコードの小計金額が集計結果と不一致です。(小計金額:" + ar.Kingaku
                    + " 集計結果:" + kingaku + ")");
            }
        }

        /// <summary>
        /// The KO record's position in the list selects the payer: index 0 is KOUHI1, up to index 3
        /// for KOUHI4. A fifth or later KO record returns without any total check.
        /// </summary>
        private void CheckKOTensu(ErrorWriter ew, int i)
        {
            FutanHoken hokenType;

            switch (i)
            {
                case 0:
                    hokenType = FutanHoken.KOUHI1;
                    break;
                case 1:
                    hokenType = FutanHoken.KOUHI2;
                    break;
                case 2:
                    hokenType = FutanHoken.KOUHI3;
                    break;
                case 3:
                    hokenType = FutanHoken.KOUHI4;
                    break;
                default:
                    return;
            }

            int tensu=0;
            foreach (Shoho s in shoho)
            {
                // Groups for which IsKubunChigai is true are left out of every KO sum, although
                // the HO sum includes them.
                if (s.IsKubunChigai())
                    continue; //点数集計から除外します。
                tensu += s.GetTensu(hokenType);
            }
            if (ko[i].Ten != tensu) 
            {
                ko[i].ErrorOut(ew, ErrorID.KO_GOUKEI_TENSU_DIFFERENT,
                   "KOレコードの合計点数が集計結果と不一致です。(合計点数:" + ko[i].Ten
                   + " 集計結果:" + tensu + ")");
            }
        }


        /// <summary>
        /// 記録すべきエラーを記録します。
        /// </summary>
        /// <param name="ew"></param>
        public void Check(ErrorWriter ew)
        {
            // Each record or group is checked inside its own try block. An exception becomes an
            // UNEXCEPETED_EXCEPTION error, with message and stack trace, on that record, and
            // checking continues with the next one.
            try { RE.Check(ew); }
            catch (Exception e)
            {
                RE.ErrorOut(ew, ErrorID.UNEXCEPETED_EXCEPTION, "チェック中にエラーが発生しました。このレコードのチェックをスキップします。"
                    + Environment.NewLine + e.Message + Environment.NewLine + e.StackTrace);
            }
            try
            {
                // If ho.Check throws, CheckHOTensu is skipped for this receipt, and the same
                // pairing holds for RR, AR and each KO.
                if (ho != null)
                {
                    ho.Check(ew);
                    CheckHOTensu(ew);
                }
            }
            catch (Exception e)
            {
                ho.ErrorOut(ew, ErrorID.UNEXCEPETED_EXCEPTION, "チェック中にエラーが発生しました。このレコードのチェックをスキップします。"
                    + Environment.NewLine + e.Message + Environment.NewLine + e.StackTrace);
            }
            try
            {
                if (rr != null)
                {
                    rr.Check(ew);
                    CheckRRTensuKingaku(ew);
                }
            }
            catch (Exception e)
            {
                rr.ErrorOut(ew, ErrorID.UNEXCEPETED_EXCEPTION, "チェック中にエラーが発生しました。このレコードのチェックをスキップします。"
                    + Environment.NewLine + e.Message + Environment.NewLine + e.StackTrace);
            }
            try
            {
                if (ar != null)
                {
                    ar.Check(ew);
                    CheckARTensuKingaku(ew);
                }
            }
            catch (Exception e)
            {
                ar.ErrorOut(ew, ErrorID.UNEXCEPETED_EXCEPTION, "チェック中にエラーが発生しました。このレコードのチェックをスキップします。"
                    + Environment.NewLine + e.Message + Environment.NewLine + e.StackTrace);
            }
            // KO records are checked in insertion order because CheckKOTensu turns the index into
            // a payer.
            for (int i = 0; i < ko.Count; i++)
            {
                try
                {
                    ko[i].Check(ew);
                    CheckKOTensu(ew, i);
                }
                catch (Exception e)
                {
                    ko[i].ErrorOut(ew, ErrorID.UNEXCEPETED_EXCEPTION, "チェック中にエラーが発生しました。このレコードのチェックをスキップします。"
                        + Environment.NewLine + e.Message + Environment.NewLine + e.StackTrace);
                }
            }
            // A receipt with no SY records is reported against RE, and the loop below then has
            // nothing to check.
            if (sy.Count == 0)
            {
                RE.ErrorOut(ew, ErrorID.SY_NOT_EXIST, "SYレコードが出力されていません。");
            }
            foreach (SYRecord r in sy)
            {
                try
                {
                    r.Check(ew);
                }
                catch (Exception e)
                {
                    r.ErrorOut(ew, ErrorID.UNEXCEPETED_EXCEPTION, "チェック中にエラーが発生しました。このレコードのチェックをスキップします。"
                        + Environment.NewLine + e.Message + Environment.NewLine + e.StackTrace);
                }
            }
            // An exception from a group check is reported on that group's first record.
            foreach (Shoho s in shoho)
            {
                try
                {
                    s.Check(ew);
                }
                catch (Exception e)
                {
                    s.FirstRecord.ErrorOut(ew, ErrorID.UNEXCEPETED_EXCEPTION, "チェック中にエラーが発生しました。この処方のチェックをスキップします。"
                        + Environment.NewLine + e.Message + Environment.NewLine + e.StackTrace);
                }
            }
        }
        #region プロパティ
        /// <summary>
        /// Returns the RE line captured by the constructor.
        /// </summary>
        public int Line { get { return this._line; } }

        #endregion
    }
}
