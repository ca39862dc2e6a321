/*
 * Collects the records of one dispensing receipt around its RE record and checks them as a unit.
 * Add routes each incoming record by type into a single HO or RR slot or into typed lists, after
 * copying patient and month data from RE. Prescription records are grouped into units that each
 * start at an SH record. Because the workers'-compensation and late-elderly flags are copied into
 * records as they arrive, records added before the RR or HO record carry the earlier flag values.
 * Check then validates each record, isolating failures per record, and finishes with receipt-wide
 * point and insurance-count checks.
 */
using RecednChecker;
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Xml.Serialization;
using System.Diagnostics;

namespace RecednChecker {
    public class ReceiptChouzai : IReceipt, ICheckable {
        internal readonly RERecordChozai RE;      //『RE』レセプト共通レコード
        private HORecordChozai ho;      //『ho』保険者レコード
        private RRRecordChozai rr;      //この階層にこいつらのインスタンスは一つだけ
        /// <summary>
        /// Line number of the RE record, exposed through Line.
        /// </summary>
        private int _line;
        /// <summary>
        /// Becomes true once an RR record is added and is copied into every later non-RR record and
        /// prescription record.
        /// </summary>
        private bool IsRousai;
        /// <summary>
        /// Becomes true when the HO insurer number has 8 characters and starts with "39"; only
        /// prescription records added afterwards receive it.
        /// </summary>
        private bool IsKouki;
        public bool IsKariReceipt;
        private List<KORecordChozai> ko = new List<KORecordChozai>();   //『ko』公費レコード
        private List<ShohoChozai> shoho = new List<ShohoChozai>();      //『shoho』処方単位
        private List<TKRecord> tk = new List<TKRecord>();               //『tk』特定薬剤治療管理料レコード
        private List<KIRecord> ki = new List<KIRecord>();               //『ki』患者単位等共通レコード
        private List<SNRecord> sn = new List<SNRecord>();               //『sn』療養費レコード
        private List<JDRecord> jd = new List<JDRecord>();               //『jd 』二次元バーコードレコード
        private List<MFRecord> mf = new List<MFRecord>();               //『mf 』施設調剤料レコード
        private List<STRecord> st = new List<STRecord>();               //『st』コメントレコード

        private ReceiptChouzai() {
        }

        /// <summary>
        /// The RE record opens the receipt and is the source of the shared patient data that Add
        /// copies into every later record.
        /// </summary>
        public ReceiptChouzai(RERecordChozai re) {
            _line = re.Line;
            RE = re;
        }

        public void Add(PelsaliaRecord dr) {
            //共通情報の追加
            dr.Pidnum = RE.Pidnum;
            dr.Pname = RE.Pname;
            // RR records keep the form type and month parsed from their own line, and those values
            // are then pushed into RE below.
            if (!(dr is RRRecord)) {
                dr.ShinryoTsuki = RE.ShinryoTsuki;
                dr.PaperId = RE.PaperId;
                dr.IsRousai = IsRousai;     //REにはまだ入っていない
            }
            dr.NyuinDate = RE.NyuinDate;
            // Both duplicate tests use the base record types and run before storing, so a second
            // HO or RR throws with both line numbers and the earlier record stays in place.
            if (dr is HORecord && ho != null)
                throw new Exception(ho.Line + "行目と" + dr.Line + "行目により、1レセプトに複数のHOレコードが存在します。");
            if (dr is RRRecord && rr != null)
                throw new Exception(rr.Line + "行目と" + dr.Line + "行目により、1レセプトに複数のRRレコードが存在します。");
            //『ho』保険者レコード
            if (dr is HORecordChozai) {
                ho = dr as HORecordChozai;
                if (ho.HokenshaBango.Length == 8 &&
                    ho.HokenshaBango.StartsWith("39"))
                    IsKouki = true;
            }
            //『rr』労災給付レコード
            else if (dr is RRRecordChozai) {
                rr = dr as RRRecordChozai;
                IsRousai = true;
                // From here on RE carries the RR form type and month, so later records and
                // CheckHokensuu use them.
                RE.PaperId = rr.PaperId;
                RE.ShinryoTsuki = rr.ShinryoTsuki;
                RE.IsRousai = true;
            }
            //『ko』公費レコード
            else if (dr is KORecordChozai)
                ko.Add(dr as KORecordChozai);
            //『shoho』処方情報単位レコード：B、C(CZ,BI,CO,MI,GA,FO,NY,SJ,RP)
            else if (dr is IChouzaiShohouRecord) {
                IChouzaiShohouRecord iSh = dr as IChouzaiShohouRecord;
                iSh.SeikyuTsuki = AllReceipts.SeikyuTsuki;
                iSh.ShinryoTsuki = RE.ShinryoTsuki;
                iSh.IsRousai = IsRousai;
                iSh.IsKouki = IsKouki;
                iSh.SeinenGappi = RE.SeinenGappi;
                // The first prescription record always opens a unit even if it is not SH; after
                // that only SH starts one. For example, SH, CZ, SH, CZ, CZ gives two units holding
                // two and three records.
                if (shoho.Count == 0 || dr is SHRecord) {
                    shoho.Add(new ShohoChozai(iSh));
                } else {
                    shoho[shoho.Count - 1].Add(iSh);
                }
            }
            //『tk』特定薬剤治療管理料レコード
            else if (dr is TKRecord)
                tk.Add(dr as TKRecord);
            //『ki』患者単位等共通レコード
            else if (dr is KIRecord)
                ki.Add(dr as KIRecord);
            //『sn』療養費レコード
            else if (dr is SNRecordChozai)
                sn.Add(dr as SNRecordChozai);
            //『jd』二次元バーコードレコード
            else if (dr is JDRecordChozai)
                jd.Add(dr as JDRecordChozai);
            //『mf 』施設調剤料レコード
            else if (dr is MFRecordChozai)
                mf.Add(dr as MFRecordChozai);
            //『st』コメントレコード
            else if (dr is STRecord)
                st.Add(dr as STRecord);
            else
                throw new Exception(dr.Line + "行目の予期せぬレコードをレセプトに追加しようとしています。");
        }
        //処方以外レコード
        private void CheckHOTensu(ErrorWriter ew) {
            // The HO total must equal the main-insurance points of the prescription units and KI
            // records.
            int calcTen = GetTensu(FutanHoken.SHUHOKEN);
            // Called only when an HO record exists.
            if (ho.Ten != calcTen)
                ho.ErrorOut(ew, ErrorID.HO_GOUKEI_TENSU_DIFFERENT, "HOレコードの合計点数が集計結果と不一致です。(合計点数:" + ho.Ten + " 集計結果:" + calcTen + ")", "");
        }
        //処方箋なのでこっちはないはず
        private void CheckRRTensuKingaku(ErrorWriter ew) {
            int calcTen = 0;

            foreach (ShohoChozai sho in shoho) {
            }
            if (rr.Ten != calcTen)
                rr.ErrorOut(ew, ErrorID.RR_GOUKEI_TENSU_DIFFERENT, "RRレコードの小計点数が集計結果と不一致です。(小計点数:" + rr.Ten + " 集計結果:" + calcTen + ")", "");
        }
        private void CheckKOTensu(ErrorWriter ew, int i) {
            int calcTen;
            // Only the first four KO records are compared, the i-th with the points of public
            // payer i+1 (KOUHI1 to KOUHI4). From the fifth one on, nothing is checked here.
            switch (i) {
                default:
                    return;

                case 0:
                case 1:
                case 2:
                case 3:
                    // KOUHI1 shifted left by i bits selects the payer for the i-th KO record; for
                    // example, i = 2 gives the value of KOUHI1 times 4.
                    calcTen = GetTensu((FutanHoken)((int)FutanHoken.KOUHI1 << i));
                    if (ko[i].Ten != calcTen)
                        ko[i].ErrorOut(ew, ErrorID.KO_GOUKEI_TENSU_DIFFERENT, "KOレコードの合計点数が集計結果と不一致です。(合計点数:" + ko[i].Ten + " 集計結果:" + calcTen + ")", "");
                    break;
            }
        }
        // Points billed to the given payer by the prescription units and KI records.
        private int GetTensu(FutanHoken hoken) {
            int ten = 0;
            foreach (ShohoChozai sho in shoho)
                ten += sho.GetTensu(hoken);
            foreach (KIRecord kiRecord in ki)
                ten += kiRecord.GetTensu(hoken);
            return ten;
        }
        //処方レベル系
        private void CheckSIKI(ErrorWriter ew) {
            // A receipt holding only RE and insurance records always fails this check.
            if (shoho.Count == 0 && ki.Count == 0) {
                RE.ErrorOut(ew, ErrorID.SH_AND_KI_NOT_EXIST, "1レセ内には、処方情報レコード（処方情報通し番号にフラグが立つようなレコード）またはKIレコードの少なくともどちらか一方がなければならない。", "");
            }
        }

        private void CheckHokensuu(ErrorWriter ew) {
            // The third digit (tens) of the form type is the number of insurances. For example, form
            // type 1234 gives 1234 / 10 % 10 = 3, so it expects HO and RR plus KO records to add
            // up to 3.
            int hokensuu = RE.PaperId / 10 % 10;
            // Counts RR the same way as HO, so a workers'-compensation receipt with one RR and no
            // KO needs a 1 in that digit.
            int n = ((ho == null) ? 0 : 1) + ((rr == null) ? 0 : 1) + ko.Count;
            if (hokensuu != n)
                RE.ErrorOut(ew, ErrorID.RE_NOT_MATCH_HOKEN_NUM, 3, string.Format("この項目にある数字の3桁目は保険の数（HO,KO等保険を表すレコードの、1レセプト中の数)と一致しなければならない。3桁目の数:{0}, 保険の数:{1}", hokensuu, n), "");
        }

        //ここらへんはCheck(errNum5)
        private void CheckCZKITensuu(ErrorWriter ew) {
            int hokenTotal = 0;
            if (ho != null)
                hokenTotal = ho.Ten;
            else if (rr != null)
                hokenTotal = rr.Ten;
            int shohoTotal = 0;
            foreach (ShohoChozai sh in shoho)
                shohoTotal += sh.GetTensu(FutanHoken.SHUHOKEN);
            foreach (KIRecord kiRecord in ki)
                shohoTotal += kiRecord.GetTensu(FutanHoken.SHUHOKEN);
            if (hokenTotal != shohoTotal) {
                if (ho != null)
                    ho.ErrorOut(ew, ErrorID.HO_GOUKEI_TENSU_DIFFERENT, 5, "負担区分から計算した請求点数の合計がHOの合計点数と同じでなければならない。", "");
                else if (rr != null)
                    rr.ErrorOut(ew, ErrorID.RR_GOUKEI_TENSU_DIFFERENT, 12, "負担区分から計算した請求点数の合計がHOの合計点数と同じでなければならない。", "");
            }
        }

        //処方3系。
        //処方4系とも処方3系ともいえない同一調剤月日不一致がこんなところにいる。
        private void CheckChouzaibiIdentical(ErrorWriter ew) {
            System.Collections.Hashtable ht = new System.Collections.Hashtable();
            int chozaibi;
            foreach (ShohoChozai sho in shoho) {
                foreach (CZRecord cz in sho.CZ) {
                    if (cz.SanteiKubun != 4) {
                        if (ht[cz.Uketsuke] != null) {
                            chozaibi = (int)ht[cz.Uketsuke];
                            if (chozaibi != cz.Chozaibi) {
                                cz.ErrorOut(ew, ErrorID.CZ_CHOZAIBI_DIFFERENT, "同一調剤月日では処方箋受付回は同じでなければならない。", "");
                            }
                        } else {
                            ht[cz.Uketsuke] = cz.Chozaibi;
                        }
                    }
                }
            }
        }

        private void CheckIryoukikan(ErrorWriter ew) {
            bool hasGaifuku = false;
            foreach (KIRecord kiRecord in ki) {
                if (kiRecord.HasGairaiFukuyaku())
                    hasGaifuku = true;
            }
            if (!hasGaifuku) {
                if (string.IsNullOrEmpty(RE.IryoukikanMeisho))
                    RE.ErrorOut(ew, ErrorID.RE_IRYOUKIKANMEISHO, "医療機関名称が入力されていません", "");
                if (string.IsNullOrEmpty(RE.IryoukikanJusho))
                    RE.ErrorOut(ew, ErrorID.RE_IRYOUKIKANJUSHO, "医療機関所在地が入力されていません", "");
            }
        }

        /// <summary>
        /// Runs RE, HO, RR, each KO and then each prescription unit, each inside its own try block,
        /// so an exception skips only the rest of that block and is reported on that record. The HO
        /// and RR point comparisons run after their record checks inside the same block.
        /// </summary>
        public void Check(ErrorWriter ew) {
            try {
                RE.Check(ew);
            } catch (Exception exce) {
                RE.ErrorOut(ew, ErrorID.UNEXCEPETED_EXCEPTION, "チェック中にエラーが発生しました。このレコードのチェックをスキップします。" + Environment.NewLine + exce.Message + Environment.NewLine + exce.StackTrace, "");
            }

            try {
                if (ho != null) {
                    ho.Check(ew);
                    CheckHOTensu(ew);
                }
            } catch (Exception exce) {
                ho.ErrorOut(ew, ErrorID.UNEXCEPETED_EXCEPTION, "チェック中にエラーが発生しました。このレコードのチェックをスキップします。" + Environment.NewLine + exce.Message + Environment.NewLine + exce.StackTrace, "");
            }

            try {
                if (rr != null) {
                    rr.Check(ew);
                    CheckRRTensuKingaku(ew);
                }
            } catch (Exception exce) {
                rr.ErrorOut(ew, ErrorID.UNEXCEPETED_EXCEPTION, "チェック中にエラーが発生しました。このレコードのチェックをスキップします。" + Environment.NewLine + exce.Message + Environment.NewLine + exce.StackTrace, "");
            }
            // Each KO is checked and compared by its position in the list, so the order in which
            // KO records were added decides which payer's points they are matched against.
            for (int i = 0; i < ko.Count; i++) {
                try {
                    ko[i].Check(ew);
                    CheckKOTensu(ew, i);
                } catch (Exception exce) {
                    ko[i].ErrorOut(ew, ErrorID.UNEXCEPETED_EXCEPTION, "チェック中にエラーが発生しました。このレコードのチェックをスキップします。" + Environment.NewLine + exce.Message + Environment.NewLine + exce.StackTrace, "");
                }
            }

            // An exception from a prescription unit is swallowed without any error output, and the
            // next unit is still checked.
            foreach (ShohoChozai s in shoho) {
                try {
                    s.Check(ew);
                } catch (Exception) {
                }
            }
            // These receipt-wide checks run last and outside any try block, so an exception here
            // propagates to the caller.
            CheckSIKI(ew);
            CheckHokensuu(ew);
        }

        /// <summary>
        /// Line number of the RE record that opened this receipt.
        /// </summary>
        public int Line {
            get { return _line; }
        }
    }
}
