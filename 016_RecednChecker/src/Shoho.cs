/*
 * Groups the tekiyo records that belong together, starting with the record given to the
 * constructor and followed by records added through Add, and checks them against the master
 * collection for the head record's month. Check first runs each record's own Check, then a fixed
 * series of group checks that write their findings through the ErrorWriter. Several checks split
 * the records into point-and-count units, where each unit closes on a record with a nonzero Ten or
 * an RIRecord with a nonzero Kingaku. CheckTenTotal recomputes each unit's expected total from
 * master points, kizami steps, percentage additions, reductions and houkatsu kensa groups, and
 * CheckHeima recomputes a time-based total for items that carry a MasuiShikibetsuKubun. GetTensu,
 * GetKingaku and IsKubunChigai let callers total or inspect the group.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using RecednChecker.Master;

namespace RecednChecker
{
    /// <summary>
    /// Holds all state per instance: the records in input order, the head record's
    /// ShinryoShikibetsu and line, and a lazily fetched master collection shared by every check.
    /// </summary>
    public class Shoho : ICheckable
    {
        /// <summary>
        /// Copied from the head record in the constructor; CheckShinryoShikibetsu compares master
        /// codes against it and CheckKihonTenPos tests it for the values 11 to 14.
        /// </summary>
        int ShinryoShikibetsu;
        /// <summary>
        /// Line of the head record, returned by the Line property so that callers can locate the
        /// whole group.
        /// </summary>
        int _line;
        /// <summary>
        /// Resolves the master collection from the head record's ShinryoTsuki and caches it in
        /// _master. The checks below index Master without a null test, so they need a head record
        /// with a nonzero ShinryoTsuki.
        /// </summary>
        MasterCollection Master
        {
            get
            {
                if (records.Count == 0 || records[0].ShinryoTsuki == 0) return null;
                if (_master == null)
                {
                    // Fetched once from the head record's month; the months of later records are
                    // not consulted.
                    _master = MasterManager.Get(records[0].ShinryoTsuki);
                }
                return _master;
            }
        }
        /// <summary>
        /// Cache for the Master property; nothing in this class resets it, so the first collection
        /// fetched stays for the life of the instance.
        /// </summary>
        private MasterCollection _master;

        /// <summary>
        /// Head record; records is never empty after construction, so index 0 is always present.
        /// </summary>
        internal ITekiyoRecord FirstRecord
        {
            get { return records[0]; }
        }
        /// <summary>
        /// Records in the order they were given; the checks walk this list sequentially, and their
        /// results depend on that order.
        /// </summary>
        List<ITekiyoRecord> records = new List<ITekiyoRecord>();

        /// <summary>
        /// Starts a group with its head record, taking the line and ShinryoShikibetsu from it so
        /// the group can report against the head.
        /// </summary>
        public Shoho(ITekiyoRecord tr)
        {
            records.Add(tr);
            this._line = tr.Line;
            ShinryoShikibetsu = tr.ShinryoShikibetsu;
        }
        /// <summary>
        /// Appends a follower record to the group; only records with ShinryoShikibetsu 0 are
        /// accepted, so the head is the sole record that can carry a nonzero value.
        /// </summary>
        public void Add(ITekiyoRecord tr)
        {
            // A nonzero value marks the start of another group, so adding it here throws instead
            // of merging two groups.
            if (tr.ShinryoShikibetsu != 0)
            {
                throw new Exception(tr.Line + "行目の診療識別が設定されたレコードを、処方に追加しようとしています。");
            }
            records.Add(tr);
        }
        /// <summary>
        /// Delegates to the record so that the message is tied to that record's line rather than to
        /// the group's head.
        /// </summary>
        protected void ErrorOut(ErrorWriter ew, ErrorID id, ITekiyoRecord dr, string message, string handling)
        {
            dr.ErrorOut(ew, id, message, handling);
        }
        /// <summary>
        /// Same as the overload above, but also passes a column so the report can point inside the
        /// record.
        /// </summary>
        protected void ErrorOut(ErrorWriter ew, ErrorID id, ITekiyoRecord dr, int column, string message, string handling)
        {
            dr.ErrorOut(ew, id, column, message, handling);
        }
        /// <summary>
        /// Compares, for every SIRecord with a master entry, the master's Tensuuran code with the
        /// group's ShinryoShikibetsu and reports SI_SHINRYOSHIKIBETSU_DIFFERENT on a mismatch,
        /// showing the master code first. Example: master code 21 in a group with 22 gives an
        /// error; master code 30 in a group with 33 passes.
        /// </summary>
        private void CheckShinryoShikibetsu(ErrorWriter ew)
        {
            for (int i = 0; i < records.Count; ++i)
            {
                var si = records[i] as SIRecord;
                if (si == null) continue;
                // A null entry means the code is not in the master, and such records are left to
                // other checks.
                var sr = Master.ShinryouKoui[si.Dencd];
                if (sr == null) continue;

                // A record with NyuinDate 0 uses the Gairai column, any other value the Nyuin
                // column.
                int cd = si.NyuinDate == 0 ? sr.TensuuranGairai : sr.TensuuranNyuin;
                // A master code of 0 gives nothing to compare, so the record is accepted.
                if (cd == 0) continue;
                // Master code 30 is accepted for any group value from 30 through 39; the next two
                // lines accept 90 and 92 in place of each other.
                if (cd == 30 && ShinryoShikibetsu >= 30 && ShinryoShikibetsu < 40) continue;
                if (ShinryoShikibetsu == 92 && cd == 90) continue;
                if (ShinryoShikibetsu == 90 && cd == 92) continue;
                // One specific Dencd is accepted when the group value is 70.
                if (si.Dencd == 130009310 && ShinryoShikibetsu == 70) continue;

                if (ShinryoShikibetsu != cd)
                {
                    ErrorOut(ew, ErrorID.SI_SHINRYOSHIKIBETSU_DIFFERENT, si, string.Format("誤った診療識別に集計されています。(正:{0} 誤:{1})", cd, ShinryoShikibetsu), "");
                }
            }
        }

        /// <summary>
        /// For each SIRecord whose Dencd has SentakuComment entries, decides whether any entry has
        /// JoukenKubun 1 and, if so, requires a matching comment. Without such an entry the record
        /// is not checked.
        /// </summary>
        private void CheckSentakuComment(ErrorWriter ew)
        {
            for (int i = 0; i < records.Count; ++i)
            {
                var si = records[i] as SIRecord;
                if (si == null) continue;
                // The indexer result is null when the code has no entries; the lookup is then
                // repeated on the next line to get the list.
                if (Master.SentakuComment[si.Dencd] == null) continue;

                var sc = Master.SentakuComment[si.Dencd];
                // hissu becomes true as soon as one entry has JoukenKubun 1; the remaining entries
                // are not examined.
                bool hissu = false;
                foreach (var r in sc)
                {
                    if (r.JoukenKubun == 1)
                    {
                        hissu = true;
                        break;
                    }
                }
                if (hissu)
                {
                    bool ok = false;
                    // The requirement is met if any record in the group has a Dencd equal to the
                    // CommentDencd of an entry with JoukenKubun 1, or if the record itself reports
                    // any entry's CommentDencd through ExistCommentCode, whatever its JoukenKubun.
                    for (int j = 0; j < records.Count; j++)
                    {
                        foreach (var r in sc)
                        {
                            if (r.JoukenKubun == 1 && records[j].Dencd == r.CommentDencd)
                            {
                                ok = true;
                                // This break leaves only the inner foreach; the outer loop keeps
                                // running, but ok stays true.
                                break;
                            }
                            // This test depends only on si and r, not on j, so it gives the same
                            // answer on every pass of the outer loop.
                            if (si.ExistCommentCode(r.CommentDencd))
                            {
                                ok = true;
                                break;
                            }
                        }
                    }
                    if (!ok)
                    {
                        ErrorOut(ew,ErrorID.SI_NOT_EXIST_HISSU_SENTAKUCOMMENT, si, String.Format("必須出力の選択コメントが入力されていません。"), "");
                    }
                }
            }
        }

        /// <summary>
        /// Walks the records once and checks the order of addition items around their base item.
        /// KihonKoumoku holds the last record whose KokujitouShikibetsuKubun is 1, 3 or 5;
        /// chuukasan holds the last item with a ChuukasanCode other than "0"; TsuusokuExist notes
        /// that a TensuuShikibetsu 9 item was seen. The last two are cleared when a unit closes,
        /// while KihonKoumoku is cleared only by a record that is not an SIRecord.
        /// </summary>
        private void CheckKasanRelation(ErrorWriter ew)
        {
            ITekiyoRecord KihonKoumoku = null;
            RecednChecker.Master.RecordShinryouKoui chuukasan = null;
            bool TsuusokuExist = false;
            for (int i = 0; i < records.Count; ++i)
            {
                var sr = records[i] as SIRecord;
                // A record that is not an SIRecord breaks the run, so additions after it need a
                // new base item; a code missing from the master does not clear the base.
                if (sr == null) { KihonKoumoku = null; continue; }
                var rs = Master.ShinryouKoui[sr.Dencd];
                if (rs == null) continue;
                if (rs.KokujitouShikibetsuKubun == 1 ||
                    rs.KokujitouShikibetsuKubun == 3 ||
                    rs.KokujitouShikibetsuKubun == 5)
                {
                    // A new base item starts a fresh run, forgetting the previous addition code
                    // and the TensuuShikibetsu 9 flag.
                    KihonKoumoku = sr;
                    chuukasan = null;
                    TsuusokuExist = false;
                }
                else
                {
                    if (KihonKoumoku == null)
                    {
                        // Only kubun 7 and 9 items are reported when no base item precedes them;
                        // other non-base items are allowed there.
                        if (rs.KokujitouShikibetsuKubun == 7 || rs.KokujitouShikibetsuKubun == 9)
                        {
                            ErrorOut(ew, ErrorID.SHOHO_KASAN_BEFORE_KIHON, sr, "加算項目が基本項目の前に出力されています。", "");
                        }
                    }
                    // ChuukasanCode is a string, and "0" marks an item without a code; such items
                    // are never compared.
                    if (chuukasan != null && rs.ChuukasanCode != "0")
                    {
                        // A smaller ChuukasanTuuban after a larger one is reported only when
                        // either item has TensuuShikibetsu 5 or 6. Example: previous tuuban 3,
                        // current 2 with TensuuShikibetsu 5 gives SHOHO_KASAN_TUUBAN_MACHIGAI.
                        if (chuukasan.ChuukasanTuuban > rs.ChuukasanTuuban)
                        {
                            if (chuukasan.TensuuShikibetsu == 5 || chuukasan.TensuuShikibetsu == 6 || rs.TensuuShikibetsu == 5 || rs.TensuuShikibetsu == 6)
                            {
                                ErrorOut(ew, ErrorID.SHOHO_KASAN_TUUBAN_MACHIGAI, sr,
                                    "注加算項目の順序が誤っています。[" + chuukasan.Dencd + ":" + chuukasan.Name + "][" + rs.Dencd + ":" + rs.Name + "]", "");
                            }
                        }
                    }
                    if (chuukasan != null && rs.ChuukasanCode != "0")
                    {
                        // Two consecutive coded items within one run must share the same code.
                        if (chuukasan.ChuukasanCode != rs.ChuukasanCode)
                        {
                            ErrorOut(ew, ErrorID.SHOHO_KASAN_DIFFERENT_CODE, sr, "注加算コードが異なっています。加算対象の項目かチェックして下さい。", "");
                        }
                    }
                    if (rs.TensuuShikibetsu == 9)
                    {
                        TsuusokuExist = true;
                    }
                    // A TensuuShikibetsu 7 item after a TensuuShikibetsu 9 item in the same unit
                    // is reported as out of order.
                    if (rs.TensuuShikibetsu == 7)
                    {
                        if (TsuusokuExist)
                        {
                            ErrorOut(ew, ErrorID.SHOHO_KASAN_CHUU_AFTER_TSUUSOKU, sr, "注加算項目が通則加算の後に出力されています。", "");
                        }
                    }

                    // Updated after the comparisons above, so each coded item is compared with the
                    // coded item before it, not with itself.
                    if (rs.ChuukasanCode != "0")
                    {
                        chuukasan = rs;
                    }

                    // && binds tighter than ||, so this reads as a nonzero Ten, or an RIRecord
                    // with a nonzero Kingaku; either one closes the unit and resets the run state.
                    if (sr.Ten != 0 || sr is RIRecord && ((RIRecord)sr).Kingaku != 0)
                    {
                        chuukasan = null;
                        TsuusokuExist = false;
                    }
                }
            }
        }
        /// <summary>
        /// Reports a base item whose points were never closed before the next base item started.
        /// KihonTenAvailable holds a base item (kubun 1, 3 or 5) that is still waiting for a
        /// closing Ten, and the check applies when the group's ShinryoShikibetsu is 11 to 14 or a
        /// TensuuShikibetsu 4 item appeared in the current unit.
        /// </summary>
        private void CheckKihonTenPos(ErrorWriter ew)
        {
            SIRecord KihonTenAvailable = null;
            bool TsuusokuKihonExist = false;
            for (int i = 0; i < records.Count; ++i)
            {
                var sr = records[i] as SIRecord;
                if (sr == null) continue;
                var rs = Master.ShinryouKoui[sr.Dencd];
                if (rs == null) continue;
                if (rs.TensuuShikibetsu == 4)
                {
                    TsuusokuKihonExist = true;
                }
                // The test runs before KihonTenAvailable is reassigned, so a second base item
                // blames the earlier pending one. Example: base A with Ten 0 followed by base B
                // reports SHOHO_KIHONTENPOS on A.
                if (ShinryoShikibetsu == 11 || ShinryoShikibetsu == 12 || ShinryoShikibetsu == 13 || ShinryoShikibetsu == 14 || TsuusokuKihonExist)
                {
                    if (rs.KokujitouShikibetsuKubun == 1 ||
                        rs.KokujitouShikibetsuKubun == 3 ||
                        rs.KokujitouShikibetsuKubun == 5)
                    {
                        if (KihonTenAvailable != null)
                        {
                            ErrorOut(ew, ErrorID.SHOHO_KIHONTENPOS, KihonTenAvailable, "点数が独立して記録されていない基本項目があります。", "");
                        }
                    }
                }
                if (rs.KokujitouShikibetsuKubun == 1 ||
                    rs.KokujitouShikibetsuKubun == 3 ||
                    rs.KokujitouShikibetsuKubun == 5)
                {
                    // A base item becomes the pending one; if its own Ten is nonzero, the block
                    // below clears it at once.
                    KihonTenAvailable = sr;
                }
                // Closing a unit clears both the pending base item and the TensuuShikibetsu 4
                // flag.
                if (sr.Ten != 0 || sr is RIRecord && ((RIRecord)sr).Kingaku != 0)
                {
                    TsuusokuKihonExist = false;
                    KihonTenAvailable = null;
                }
            }
        }

        /// <summary>
        /// Reports a base item that appears while an earlier SIRecord is still open in the current
        /// unit. The check is skipped when DrsIni.Settings.CheckKihonkoumoku is 0.
        /// </summary>
        private void CheckKokoumokuIsKihon(ErrorWriter ew)
        {
            if (DrsIni.Settings.CheckKihonkoumoku == 0)
            {
                return;
            }
            SIRecord sr_KihonKoumokuExist = null;
            bool shouhoExist = false;
            for (int i = 0; i < records.Count; ++i)
            {
                var sr = records[i] as SIRecord;
                if (sr == null) continue;
                var rs = Master.ShinryouKoui[sr.Dencd];
                if (rs == null) continue;
                // Only kubun 1 items that belong to no houkatsu kensa group are tested, and one
                // Dencd is excluded.
                if (rs.KokujitouShikibetsuKubun == 1 && rs.HoukatsuTaishoKensa == 0 && rs.Dencd != 170027910)
                {
                    // Example: X with Ten 0 sets both flags; a kubun 1 item Y after it is then
                    // reported on Y. shouhoExist is never reset, so after the first Ten 0 record
                    // only the open-record test matters.
                    if (shouhoExist && sr_KihonKoumokuExist != null)
                    {
                        ErrorOut(ew, ErrorID.SHOHOU_KIHONKOUMOKU_IS_NOT_KIHONKOUMOKU, sr, "基本項目として出力されていません。", "");
                    }
                }
                // Every SIRecord with a master entry counts as the open record, whatever its
                // kubun.
                sr_KihonKoumokuExist = sr;

                if (sr.Ten != 0 || sr is RIRecord && ((RIRecord)sr).Kingaku != 0)
                {
                    sr_KihonKoumokuExist = null;
                }
                else if (sr.Ten == 0)
                {
                    shouhoExist = true;
                }
            }
        }

        /// <summary>
        /// Splits the records into point-and-count units, each closed by a nonzero Ten or an
        /// RIRecord with a nonzero Kingaku. An open unit is also cut when the next record's
        /// GetShikibetsu differs from that of the unit's head, unless the head is "CO" or has a
        /// ShinryoShikibetsu below 10. Example: A(Ten 0), B(Ten 0), C(Ten 50), D(Ten 0) of one kind
        /// give [[A,B,C],[D]].
        /// </summary>
        private List<List<ITekiyoRecord>> SplitTensuKaisuTanni(ErrorWriter ew)
        {
            List<List<ITekiyoRecord>> ret = new List<List<ITekiyoRecord>>();
            List<ITekiyoRecord> tmpRec = null;
            
            for (int i = 0; i < records.Count; ++i)
            {
                // A cut here means the open unit never got its closing record, so
                // SHOHO_TEN_TOTAL_NOT_EXIST is written against its last record. Errors are written
                // while splitting, so each caller that splits writes them.
                if (tmpRec != null && tmpRec.Count != 0
                    && tmpRec[0].GetShikibetsu() != records[i].GetShikibetsu()
                    && tmpRec[0].GetShikibetsu() != "CO"
                     && tmpRec[0].ShinryoShikibetsu >= 10)
                {
                    ErrorOut(ew, ErrorID.SHOHO_TEN_TOTAL_NOT_EXIST, tmpRec[tmpRec.Count - 1],
                        "点数の記録が必須です。", "");
                    tmpRec = null;
                }
                if (tmpRec == null)
                {
                    tmpRec = new List<ITekiyoRecord>();
                    // The list is added to ret before it fills, so a trailing unit with no closing
                    // record is still returned.
                    ret.Add(tmpRec);
                }
                tmpRec.Add(records[i]);
                if (records[i].Ten != 0 || records[i] is RIRecord && (records[i] as RIRecord).Kingaku != 0)
                {
                    tmpRec = null;
                }
            }
            return ret;
        }
        /// <summary>
        /// Recomputes the expected total for every unit produced by the split and compares it
        /// through CheckTenTanni.
        /// </summary>
        private void CheckTenTotal(ErrorWriter ew)
        {
            var splitlist = SplitTensuKaisuTanni(ew);
            foreach (var entry in splitlist)
            {
                CheckTenTanni(ew, entry);
            }
        }

        /// <summary>
        /// Within each unit, compares every record's Santeibi with the unit's first record,
        /// position by position up to the shorter length, and reports
        /// TEKIYO_SANTEIBI_TATE_DIFFERENT at most once per record. Any exception during a
        /// comparison skips that record silently.
        /// </summary>
        private void CheckSanteibi(ErrorWriter ew)
        {
            var splitlist = SplitTensuKaisuTanni(ew);
            foreach (var entry in splitlist)
            {
                for (int i = 1; i < entry.Count; i++)
                {
                    try
                    {
                        for (int j = 0; j < entry[0].Santeibi.Length && j < entry[i].Santeibi.Length; j++)
                        {
                            if (entry[0].Santeibi[j] != entry[i].Santeibi[j])
                            {
                                entry[i].ErrorOut(ew, ErrorID.TEKIYO_SANTEIBI_TATE_DIFFERENT,
                                    "点数・回数算定単位で算定日情報が異なっています。", "");
                                break;
                            }
                        }
                    }
                    catch (Exception) { }
                }
            }
        }

        /// <summary>
        /// Computes kizami points from Suuryo. Example with Ten 100, KizamiKagen 30, Kizamichi 10,
        /// KizamiTen 20 and KizamiJougen 100: Suuryo 0 gives 0; 20 or less with KizamiError 2 or 3
        /// reports KIZAMI_UNDER_KAGEN and gives 0; up to 30 gives 100; 50 gives 100 + 20 × 2 = 140.
        /// </summary>
        int CalcKizamiTensu(ErrorWriter ew, SIRecord si, RecednChecker.Master.RecordShinryouKoui rs)
        {
            if (si.Suuryo == 0) return 0;
            if (si.Suuryo <= rs.KizamiKagen - rs.Kizamichi)
            {
                if (rs.KizamiError == 2 || rs.KizamiError == 3)
                {
                    ErrorOut(ew, ErrorID.KIZAMI_UNDER_KAGEN, si, "数量が下限値以下です。", "");
                    return 0;
                }
            }
            // Any quantity up to KizamiKagen that passed the test above earns only the base Ten.
            if (si.Suuryo <= rs.KizamiKagen) return (int)rs.Ten;
            // Above KizamiJougen, KizamiError 1 or 3 caps the steps at the upper limit. Example:
            // Suuryo 130 gives 100 + 20 × 7 = 240 when capped and 100 + 20 × 10 = 300 otherwise.
            if (si.Suuryo > rs.KizamiJougen)
            {
                if (rs.KizamiError == 1 || rs.KizamiError == 3)
                {
                    return (int)Math.Round(rs.Ten + rs.KizamiTen * Math.Ceiling((rs.KizamiJougen - rs.KizamiKagen) / rs.Kizamichi), MidpointRounding.AwayFromZero);
                }
                else
                {
                    return (int)Math.Round(rs.Ten + rs.KizamiTen * Math.Ceiling((si.Suuryo - rs.KizamiKagen) / rs.Kizamichi), MidpointRounding.AwayFromZero);
                }
            }
            return (int)Math.Round(rs.Ten + rs.KizamiTen * Math.Ceiling((si.Suuryo - rs.KizamiKagen) / rs.Kizamichi), MidpointRounding.AwayFromZero);
        }

        /// <summary>
        /// Totals one houkatsu kensa group. It first sums each item's points, using kizami points
        /// when KizamiShikibetsu is nonzero, then, for known group IDs, replaces that sum with a
        /// fixed total chosen by item count and month. A count below the smallest tier, or an ID
        /// with no table, returns the plain sum truncated to int.
        /// </summary>
        private int CalcHoukatsuKensa(ErrorWriter ew, int HoukatsuID, List<SIRecord> list)
        {
            double HoukatsuKensaTensu = 0;

            for(int i=0;i<list.Count;++i)
            {
                // Items reach this list only after their master entry was found in CheckTenTanni,
                // so rs is not null here.
                RecordShinryouKoui rs = Master.ShinryouKoui[list[i].Dencd];
                if (rs.KizamiShikibetsu != 0)
                {
                    HoukatsuKensaTensu += CalcKizamiTensu(ew, list[i], rs);
                }
                else
                {
                    HoukatsuKensaTensu += rs.Ten;
                }
            }

            // The month of the first item selects the table; newer tables compare DateTime
            // cut-overs, while older ones compare the raw ShinryoTsuki with the thresholds below.
            DateTime dt = PelsaliaRecord.ShinryobiToDateTime(list[0].ShinryoTsuki * 100 + 1);
            DateTime dt20240601 = new DateTime(2024, 6, 1);
            DateTime dt20220401 = new DateTime(2022, 4, 1);
            DateTime dt20200401 = new DateTime(2020, 4, 1);
            DateTime dt20180401 = new DateTime(2018, 4, 1);

            // Example for group 1 at or after the newest cut-over: 10 items give 103, 8 or 9 give
            // 99, 5 to 7 give 93, and 4 fall through to the summed points.
            if (HoukatsuID == 1)
            {
                if (dt >= dt20240601)
                {
                    if (list.Count >= 10) return 103;
                    if (list.Count >= 8) return 99;
                    if (list.Count >= 5) return 93;
                }
                else if (dt >= dt20220401)
                {
                    if (list.Count >= 10) return 106;
                    if (list.Count >= 8) return 99;
                    if (list.Count >= 5) return 93;
                }
                else if (dt >= dt20200401)
                {
                    if (list.Count >= 10) return 109;
                    if (list.Count >= 8) return 99;
                    if (list.Count >= 5) return 93;
                }
                else if (dt >= dt20180401)
                {
                    if (list.Count >= 10) return 112;
                    if (list.Count >= 8) return 99;
                    if (list.Count >= 5) return 93;
                }
                else if (list[0].ShinryoTsuki >= 42804)
                {
                    if (list.Count >= 10) return 115;
                    if (list.Count >= 8) return 99;
                    if (list.Count >= 5) return 93;
                }
                else if (list[0].ShinryoTsuki >= 42604)
                {
                    if (list.Count >= 10) return 117;
                    if (list.Count >= 8) return 99;
                    if (list.Count >= 5) return 93;
                }
                else if (list[0].ShinryoTsuki >= 42404)
                {
                    if (list.Count >= 10) return 121;
                    if (list.Count >= 8) return 102;
                    if (list.Count >= 5) return 93;
                }
                else if (list[0].ShinryoTsuki >= 42204)
                {
                    if (list.Count >= 10) return 123;
                    if (list.Count >= 8) return 104;
                    if (list.Count >= 5) return 95;
                }
                else
                {
                    if (list.Count >= 10) return 129;
                    if (list.Count >= 8) return 109;
                    if (list.Count >= 5) return 100;
                }
            }
            else if (HoukatsuID == 2)
            {
                // Group 2 has one threshold on ShinryoTsuki; only the six-item tier differs
                // between the two tables.
                if (list[0].ShinryoTsuki >= 42604)
                {
                    if (list.Count >= 8) return 900;
                    if (list.Count >= 6) return 623;
                    if (list.Count >= 3) return 410;
                }
                else
                {
                    if (list.Count >= 8) return 900;
                    if (list.Count >= 6) return 630;
                    if (list.Count >= 3) return 410;
                }
            }
            else if (HoukatsuID == 3)
            {
                // Group 3 changes only its five-item tier across months; four and three items keep
                // 360 and 290.
                if (dt >= dt20220401)
                {
                    if (list.Count >= 5) return 425;
                    if (list.Count >= 4) return 360;
                    if (list.Count >= 3) return 290;
                }
                else if (dt >= dt20200401)
                {
                    if (list.Count >= 5) return 438;
                    if (list.Count >= 4) return 360;
                    if (list.Count >= 3) return 290;
                }
                else if (dt >= dt20180401)
                {
                    if (list.Count >= 5) return 447;
                    if (list.Count >= 4) return 360;
                    if (list.Count >= 3) return 290;
                }
                else if (list[0].ShinryoTsuki >= 42804)
                {
                    if (list.Count >= 5) return 460;
                    if (list.Count >= 4) return 360;
                    if (list.Count >= 3) return 290;
                }
                else if (list[0].ShinryoTsuki >= 42604)
                {
                    if (list.Count >= 5) return 469;
                    if (list.Count >= 4) return 360;
                    if (list.Count >= 3) return 290;
                }
                else if (list[0].ShinryoTsuki >= 42404)
                {
                    if (list.Count >= 5) return 484;
                    if (list.Count >= 4) return 360;
                    if (list.Count >= 3) return 290;
                }
                else if (list[0].ShinryoTsuki >= 42204)
                {
                    if (list.Count >= 5) return 494;
                    if (list.Count >= 4) return 360;
                    if (list.Count >= 3) return 290;
                }
                else
                {
                    if (list.Count >= 5) return 520;
                    if (list.Count >= 4) return 360;
                    if (list.Count >= 3) return 290;
                }
            }
            else if (HoukatsuID == 5)
            {
                // Group 5 starts at two items; below that, the summed points are used.
                if (dt >= dt20240601)
                {
                    if (list.Count >= 4) return 385;
                    if (list.Count >= 3) return 290;
                    if (list.Count >= 2) return 230;
                }
                else if (dt >= dt20220401)
                {
                    if (list.Count >= 4) return 396;
                    if (list.Count >= 3) return 290;
                    if (list.Count >= 2) return 230;
                }
                else if (dt >= dt20200401)
                {
                    if (list.Count >= 4) return 408;
                    if (list.Count >= 3) return 290;
                    if (list.Count >= 2) return 230;
                }
                else
                {
                    if (list.Count >= 4) return 420;
                    if (list.Count >= 3) return 290;
                    if (list.Count >= 2) return 230;
                }
            }
            else if (HoukatsuID == 6)
            {
                // Group 6 has no tier for fewer than three items.
                if (list[0].ShinryoTsuki >= 42604)
                {
                    if (list.Count >= 5) return 722;
                    if (list.Count >= 3) return 530;
                }
                else if (list[0].ShinryoTsuki >= 42404)
                {
                    if (list.Count >= 5) return 744;
                    if (list.Count >= 3) return 530;
                }
                else
                {
                    if (list.Count >= 5) return 750;
                    if (list.Count >= 3) return 530;
                }
            }
            else if (HoukatsuID == 7)
            {
                // Group 7 uses one table for every month.
                if (list.Count >= 3) return 490;    
                if (list.Count >= 2) return 320;    

            }
            else if (HoukatsuID == 8)
            {
                if (list.Count >= 3) return 3600;
            }
            else if (HoukatsuID == 9)
            {
                // Group 9 multiplies the first item's master Ten by the item count, counting at
                // most 8 items. Example: Ten 10 with 11 items gives 80; with 5 items, 50.
                if (list.Count > 8)
                    return (int)Master.ShinryouKoui[list[0].Dencd].Ten * 8;
                else
                    return (int)Master.ShinryouKoui[list[0].Dencd].Ten * list.Count;
            }
            else if (HoukatsuID == 10)
            {
                // Group 10 works the same way but counts at most 2 items.
                if (list.Count > 2)
                    return (int)Master.ShinryouKoui[list[0].Dencd].Ten * 2;
                else
                    return (int)Master.ShinryouKoui[list[0].Dencd].Ten * list.Count;
            }
            else if (HoukatsuID == 11)
            {
                // Group 11 keeps the summed points but caps them at 1430.
                if (HoukatsuKensaTensu > 1430d)
                {
                    return 1430;
                }
            }
            else if (HoukatsuID == 12)
            {
                if (list.Count >= 3) return 6000;
                if (list.Count >= 2) return 4000;
            }
            else if (HoukatsuID == 13 || HoukatsuID == 15)
            {
                // Groups 13 and 15 use exact counts; a single item falls through to the summed
                // points.
                if (list.Count == 2)
                {
                    return 4000;
                }
                else if (list.Count == 3)
                {
                    return 6000;
                }
                else if (list.Count >= 4)
                {
                    return 8000;
                }

            }
            else if (HoukatsuID == 14 || HoukatsuID == 16)
            {
                // Groups 14 and 16 give 8000 for two items and 12000 for three or more.
                if (list.Count == 2)
                {
                    return 8000;
                }
                else if (list.Count >= 3)
                {
                    return 12000;
                }
            }
            else if(HoukatsuID >= 15)
            {
                // Reached for IDs above 16, since 15 and 16 were handled above; the summed points
                // are still returned after the report.
                ErrorOut(ew, ErrorID.SI_MITEIGI_HOUKATUID, list[0], "包括検査のグループ番号" + HoukatsuID +"は定義されていません。RecednChecker.dllを最新のものにアップデートしてください。", "");
            }
            return (int)HoukatsuKensaTensu;
        }


        /// <summary>
        /// Recomputes one unit's expected points and amount and compares them with its closing
        /// record. CalculatedNETen and CalculatedNEKingaku hold the current base item and its
        /// additions; Hikitsugi values carry earlier blocks; the Tsuusoku values hold items kept
        /// apart from percentage compounding; HoukatsuKensa groups items for CalcHoukatsuKensa.
        /// Percentage items apply to the running block, so record order changes the result.
        /// </summary>
        private void CheckTenTanni(ErrorWriter ew, List<ITekiyoRecord> list)
        {
            double CalculatedNETen = 0;
            double CalculatedNETenTsuusoku = 0;
            double CalculatedTsuusokuTaishou = 0;
            double CalculatedKingakuTsuusokuTaishou = 0;
            double CalculatedNEKingaku = 0;
            double CalculatedKingakuTsuusoku = 0;
            double HikitsugiTen = 0;
            double HikitsugiTenTsuusoku = 0;

            // Keyed by HoukatsuTaishoKensa; each list keeps its items in record order, and its
            // first item selects the month in CalcHoukatsuKensa.
            Dictionary<int, List<SIRecord>> HoukatsuKensa = new Dictionary<int, List<SIRecord>>();

            // santai_fee_sum collects points of certain items only when the unit ends in an
            // RIRecord; it is multiplied by santai_ratio after the loop.
            double santai_fee_sum = 0;
            double santai_ratio = 0;
            double santai_ten = 0;
            double SaisetteiKingaku = 0;
            // When SantaiKiriage becomes positive, the amount total uses SaisetteiKingaku instead
            // of CalculatedNEKingaku.
            double SantaiKiriage = 0;
            double KiriageKingaku = 0;
            // Quantity of the last kizami item; one percentage rule divides by it and multiplies
            // back to round per unit.
            int KizamiSuuryo = 1;
            // Sum of the generic percentage additions, subtracted back out by three specific
            // percentage codes.
            double HeimaKoumakuBefore = 0;

            for (int gyou = 0; gyou < list.Count; gyou++)
            {
                // The first record that is not an SIRecord ends the check for this unit without
                // any report.
                if (!(list[gyou] is SIRecord)) return;          //保険外は別途処理する。
                SIRecord si = list[gyou] as SIRecord;
                // Two specific codes anywhere in the unit end the check without any report.
                RecordShinryouKoui rs = Master.ShinryouKoui[si.Dencd];

                if(si.Dencd == 150327710 || si.Dencd == 150327810)
                {
                    return;                                     //(公財) 結核予防会包括支払はロジック計算から除外。
                }

                // This code is skipped, but the rest of the unit is still totalled.
                if(si.Dencd == 160138910)
                {
                    //医事codeの場合、ロジック計算から除外。
                    continue;
                }

                if (rs == null) continue;

                // TensuuShikibetsu 1 items count toward the amount, not the points, and never take
                // part in percentages or base handling.
                if (rs.TensuuShikibetsu == 1)                   //1区分　非課税金額
                {
                    if (rs.KokujitouShikibetsuKubun == 9)
                    {
                        CalculatedKingakuTsuusoku += rs.Ten;
                    }
                    else
                    {
                        if (rs.KizamiShikibetsu == 1)           //1(きざみ)
                        {
                            CalculatedNEKingaku += CalcKizamiTensu(ew, si, rs);

                            // When the unit ends in an RIRecord, the listed codes have KizamiTen
                            // and Ten assigned on rs, and the kizami amount is computed again into
                            // SaisetteiKingaku.
                            if (list[list.Count - 1] is RIRecord)
                            {
                                //金額再設定

                                //最大1レセ入院期間があり、翌日・2日目以降が同じ金額
                                if (rs.Dencd == 197000110)
                                {
                                    rs.KizamiTen = 770;
                                    rs.Ten = 770;
                                    SaisetteiKingaku += CalcKizamiTensu(ew, si, rs);
                                }

                                //最大1レセ投薬（麻薬を除く）があり、翌日・2日目以降が同じ金額
                                else if (rs.Dencd == 197000710)
                                {
                                    rs.KizamiTen = 90;
                                    rs.Ten = 90;
                                    SaisetteiKingaku += CalcKizamiTensu(ew, si, rs);
                                }

                                //最大1レセ投薬（麻薬を除く・長期加算）があり、翌日・2日目以降が同じ金額
                                else if (rs.Dencd == 197000570)
                                {
                                    rs.KizamiTen = 60;
                                    rs.Ten = 60;
                                    SaisetteiKingaku += CalcKizamiTensu(ew, si, rs);
                                }

                                //最大1レセ投薬（麻薬を除く）があり、翌日・2日目以降が同じ金額
                                else if (rs.Dencd == 197000710)
                                {
                                    rs.KizamiTen = 610;
                                    rs.Ten = 610;
                                    SaisetteiKingaku += CalcKizamiTensu(ew, si, rs);
                                }

                                else if (rs.Dencd == 197003110)
                                {
                                    rs.KizamiTen = 690;
                                    rs.Ten = 690;
                                    SaisetteiKingaku += CalcKizamiTensu(ew, si, rs);
                                }

                                else if (rs.Dencd == 197003210)
                                {
                                    rs.KizamiTen = 546;
                                    rs.Ten = 546;
                                    SaisetteiKingaku += CalcKizamiTensu(ew, si, rs);
                                }
                            }
                        }
                        else
                        {
                            CalculatedNEKingaku += rs.Ten;
                        }
                    }
                    continue;
                }

                // Per-item contributions; any TensuuShikibetsu not handled below leaves both at 0.
                double NETen = 0;
                double NEKingaku = 0;

                // 診療識別が1ではない項目は必ず点数を持つ
                if (rs.HoukatsuTaishoKensa != 0)
                {
                    // Items in a houkatsu kensa group add nothing here; their totals are added
                    // after the loop.
                    if (!HoukatsuKensa.ContainsKey(rs.HoukatsuTaishoKensa))
                    {
                        HoukatsuKensa.Add(rs.HoukatsuTaishoKensa, new List<SIRecord>());
                    }
                    HoukatsuKensa[rs.HoukatsuTaishoKensa].Add(si);
                }
                else if (rs.MasuiShikibetsuKubun != 0)      //麻酔ルールの根拠1
                {
                    // Items with a MasuiShikibetsuKubun end the check for the whole unit;
                    // CheckHeima totals those.
                    return;
                }
                else if (rs.KizamiShikibetsu == 1)           //きざみルールの根拠が1
                {
                    NETen = CalcKizamiTensu(ew, si, rs);
                    // Kept for the later percentage rule that works per unit of quantity.
                    KizamiSuuryo = si.Suuryo;
                }
                else if (rs.TensuuShikibetsu == 3 ||
                         rs.TensuuShikibetsu == 4)
                {
                    NETen = rs.Ten;

                    //麻酔科特例ロジック（入院基本の場合・産科医療システム・緩和医療を追加）
                    if (list[list.Count - 1] is RIRecord && (
                       rs.NyuinKihonryouKubun > 0 ||
                        rs.Dencd == 190143070 ||
                        rs.Dencd == 190143170 ||
                        rs.Dencd == 190143970 ||
                        rs.Dencd == 190144070 ||
                        rs.Dencd == 190144570 ||
                        rs.Dencd == 190144670 ||
                        rs.Dencd == 190131570 ||
                        rs.Dencd == 190134970 ||
                        rs.Dencd == 190152570 ||
                        rs.Dencd == 190121970 ||
                        rs.Dencd == 190122670 ||
                        rs.Dencd == 190167970 ||
                        rs.Dencd == 190168070 ||
                        rs.Dencd == 190118570 ||
                        rs.Dencd == 190119210 ||
                        rs.Dencd == 190168970 ||     //閉鎖回路・両極固定ルール②
                        rs.Dencd == 190177570 ||
                        rs.Dencd == 190126470 ||
                        rs.Dencd == 190117070 ||
                        rs.Dencd == 190135570 ||
                        rs.Dencd == 190109670 ||
                        rs.Dencd == 190126570 ||
                        rs.Dencd == 190126670 ||
                        rs.Dencd == 190126770 ||
                        rs.Dencd == 190170570 ||
                        rs.Dencd == 190170670 ||
                        rs.Dencd == 190170770 ||
                        rs.Dencd == 190171770)
                        )
                    {
                        santai_fee_sum += rs.Ten;
                    }
                }
                else if (rs.TensuuShikibetsu == 8)           //8医薬品相対取引
                {
                    NETen = -rs.Ten;
                }

                else if (rs.TensuuShikibetsu == 5)
                {
                    //診療区分が’104’または’105’のものは別逓減を適応しない
                    if (rs.Dencd == 101900010 || 
                        rs.Dencd == 101900020)
                    {
                        // These two codes set the ratio used for santai_fee_sum; their Ten is read
                        // as a percentage. Example: Ten 20 gives 0.2.
                        santai_ratio = rs.Ten / 100;
                    }
                    else if(rs.Dencd == 101970010)
                    {
                        SantaiKiriage = rs.Ten / 100;
                    }
                    //<<分娩料>>ロジック　閉鎖回路麻酔から産科医療システムに切り替える
                    else if (rs.Dencd == 101800010 && KizamiSuuryo != 1)
                    {
                        // Example: CalculatedNETen 300, KizamiSuuryo 3 and Ten 50 give round(100 ×
                        // 0.5) × 3 = 150, rounding half away from zero per unit.
                        NETen = (int)Math.Round(CalculatedNETen / KizamiSuuryo * rs.Ten / 100, MidpointRounding.AwayFromZero) * KizamiSuuryo;
                        NEKingaku = (int)Math.Round(CalculatedNEKingaku / KizamiSuuryo * rs.Ten / 100, MidpointRounding.AwayFromZero) * KizamiSuuryo;
                    }
                    else if (rs.Dencd == 170037670 ||
                             rs.Dencd == 170037770 ||
                             rs.Dencd == 170037870)
                    {
                        // These three codes leave out earlier generic percentage additions, so
                        // they do not compound on them.
                        NETen = (CalculatedNETen - HeimaKoumakuBefore) * rs.Ten / 100;
                        NEKingaku = CalculatedNEKingaku * rs.Ten / 100;
                    }
                    else
                    {
                        // Example: base 200 plus an addition of 50 makes CalculatedNETen 250; Ten
                        // 20 gives NETen 50, which is also added to HeimaKoumakuBefore.
                        NETen = CalculatedNETen * rs.Ten / 100;
                        NEKingaku = CalculatedNEKingaku * rs.Ten / 100;

                        HeimaKoumakuBefore += NETen;
                    }
                }
                else if (rs.TensuuShikibetsu == 6)           //6逓減
                {
                    // A reduction is the same percentage of the running block, negated.
                    NETen = -CalculatedNETen * rs.Ten / 100;
                    NEKingaku = -CalculatedNEKingaku * rs.Ten / 100;
                }

                // A non-negative item marked TsuusokuTaishouKubun 1 goes to the separate totals,
                // so later percentages do not apply to it.
                if (rs.TsuusokuTaishouKubun == 1 && NETen >= 0 && NEKingaku >= 0)
                {
                    CalculatedNETenTsuusoku += NETen;
                    CalculatedKingakuTsuusoku += NEKingaku;
                }
                else if (rs.KokujitouShikibetsuKubun == 1 || rs.KokujitouShikibetsuKubun == 3 || rs.KokujitouShikibetsuKubun == 5)
                {
                    // A new base item moves the finished block into the carry totals and starts
                    // its own block; the carried amount goes into HikitsugiTenTsuusoku.
                    HikitsugiTen += CalculatedNETen;
                    HikitsugiTenTsuusoku += CalculatedNEKingaku;

                    CalculatedNETen = NETen;
                    CalculatedNEKingaku = NEKingaku;

                    CalculatedTsuusokuTaishou = NETen;
                    CalculatedKingakuTsuusokuTaishou = NEKingaku;
                }
                else
                {
                    if (rs.KokujitouShikibetsuKubun == 9)
                    {
                        // A kubun 9 percentage or reduction goes to the separate totals instead of
                        // the block.
                        if (rs.TensuuShikibetsu == 5 || rs.TensuuShikibetsu == 6)
                        {
                            CalculatedNETenTsuusoku += NETen;
                            CalculatedKingakuTsuusoku += NEKingaku;
                            continue;
                        }
                    }
                    // These four codes replace the running block with their own value instead of
                    // adding to it.
                    if (si.Dencd == 101400040 ||
                        si.Dencd == 101500210 ||
                        si.Dencd == 101600150 ||
                        si.Dencd == 101800380)
                    {
                        CalculatedNETen = NETen;
                        CalculatedNEKingaku = NEKingaku;
                    }
                    //ここより下は例外処理。
                    else
                    {
                        //特定項目の加算は除く。
                        if (rs.Name.IndexOf("入院期間加算") == -1 &&
                            rs.Name.IndexOf("初期加算") == -1 &&
                            rs.Name.IndexOf("長期減算") == -1)
                        {
                            CalculatedTsuusokuTaishou += NETen;
                            CalculatedKingakuTsuusokuTaishou += NEKingaku;
                        }

                        //ここより通常の加算。
                        CalculatedNETen += NETen;
                        CalculatedNEKingaku += NEKingaku;
                    }
                }

            }

            // Example: santai_fee_sum 1000 and santai_ratio 0.2 give santai_ten 200, which is
            // added to the point total.
            if (santai_ratio > 0)
            {
                santai_ten = santai_fee_sum * santai_ratio;
            }

            if (SantaiKiriage > 0)
            {
                // The recomputed amount replaces the running amount block.
                KiriageKingaku = SaisetteiKingaku;
                CalculatedNEKingaku = 0;
            }

            foreach (KeyValuePair<int, List<SIRecord>> hk in HoukatsuKensa)
            {
                // Each houkatsu group total joins the carried points, after every block has been
                // moved or kept.
                HikitsugiTen += CalcHoukatsuKensa(ew, hk.Key, hk.Value);
            }
            
            // Example: block 250.4, separate 30, carry 100 and santai_ten 0 round to 380; a value
            // of x.5 rounds away from zero.
            int totalTen = (int)Math.Round(CalculatedNETen + CalculatedNETenTsuusoku + HikitsugiTen + santai_ten, MidpointRounding.AwayFromZero);
            int totalKingaku = (int)Math.Round(CalculatedNEKingaku + CalculatedKingakuTsuusoku + HikitsugiTenTsuusoku + KiriageKingaku, MidpointRounding.AwayFromZero);

            // A unit ending in an RIRecord is compared on Ten and Kingaku separately, with the
            // report tied to the unit's first record.
            if (list[list.Count - 1] is RIRecord)
            {
                RIRecord ri = list[list.Count - 1] as RIRecord;
                if (ri.Ten != totalTen)
                {
                    ErrorOut(ew, ErrorID.SHOHO_TEN_TOTAL_DIFFERENT, list[0],
                        "から始まる" + list.Count + "項目の合計点数が誤っています。(誤:" + ri.Ten + " 正:" + totalTen + ")", "");
                }
                if (ri.Kingaku != totalKingaku)
                {
                    ErrorOut(ew, ErrorID.SHOHO_TEN_TOTAL_DIFFERENT, list[0],
                        "から始まる" + list.Count + "項目の合計金額が誤っています。(誤:" + ri.Kingaku + " 正:" + totalKingaku + ")", "");
                }
            }
            else
            {
                SIRecord si = list[list.Count - 1] as SIRecord;
                // Otherwise the closing record holds one value, so a unit that yields both points
                // and an amount is reported as mixed.
                if (totalKingaku != 0 && totalTen != 0)
                {
                    ErrorOut(ew, ErrorID.SHOHO_TEN_TOTAL_BOTH_TEN_AND_KINGAKU, list[0],
                        "から始まる" + list.Count + "項目において、点数項目と金額項目が混在しています。", "");
                }
                // Example: totalTen 0 and totalKingaku 540 make the closing record's Ten expected
                // to be 540.
                int sbtTen = Math.Max(totalKingaku, totalTen);
                if (si.Ten != sbtTen)
                {
                    ErrorOut(ew, ErrorID.SHOHO_TEN_TOTAL_DIFFERENT, list[0],
                        "から始まる" + list.Count + "項目の合計点数・金額が誤っています。(誤:" + si.Ten + " 正:" + sbtTen + ")", "");
                }
            }
        }

        /// <summary>
        /// Takes the first record with a master entry as the base item for the whole group, not per
        /// unit. Each later kubun 7 or 9 item with a JikanKasanKubun is reported when the base has
        /// JikanKasanKubun 0, or when the base has 3 and the item does not; the report is tied to
        /// the group's head. Groups whose base IsRousai are skipped.
        /// </summary>
        private void CheckJikankasan(ErrorWriter ew)
        {
            int i = 0;
            for (i = 0; i < records.Count; i++)
            {
                if (Master.ShinryouKoui[records[i].Dencd] != null) break;
            }
            // No record in the group has a master entry, so there is no base item to compare with.
            if (i == records.Count) return;
            RecednChecker.Master.RecordShinryouKoui KihonKoumoku = Master.ShinryouKoui[records[i].Dencd];

            if (KihonKoumoku.IsRousai) return;  // 労災は対象外

            for (int j = i; j < records.Count; j++)
            {
                RecednChecker.Master.RecordShinryouKoui rs = Master.ShinryouKoui[records[j].Dencd];
                if (rs == null) continue;
                if (rs.JikanKasanKubun == 0) continue;

                if (rs.KokujitouShikibetsuKubun == 7 || rs.KokujitouShikibetsuKubun == 9)
                {
                    if (KihonKoumoku.JikanKasanKubun == 0)
                    {
                        ErrorOut(ew, ErrorID.SHOHO_JIKANKASAN_KUBUN, records[0], "時間加算が算定されています。", "");
                    }
                    else if (KihonKoumoku.JikanKasanKubun == 3 && rs.JikanKasanKubun != 3)
                    {
                        ErrorOut(ew, ErrorID.SHOHO_JIKANKASAN_KUBUN, records[0], "休日加算以外が算定されています。", "");
                    }
                }
            }
        }

        private void CheckKasanKubun(ErrorWriter ew)
        {
            var splitlist = SplitTensuKaisuTanni(ew);
            foreach (var entry in splitlist)
            {
                CheckKasanKubunCore(ew, entry);
            }
        }
        /// <summary>
        /// Per-unit check; this records parameter hides the field. The first record with a master
        /// entry is the base, and a later kubun 1 item replaces it. One error is written for every
        /// KasanKubun index where a non-base item has a flag that the base lacks, so a record can
        /// be reported more than once.
        /// </summary>
        private void CheckKasanKubunCore(ErrorWriter ew, List<ITekiyoRecord> records)
        {
            int i = 0;
            for (i = 0; i < records.Count; i++)
            {
                if (Master.ShinryouKoui[records[i].Dencd] != null) break;
            }
            if (i == records.Count) return;
            RecednChecker.Master.RecordShinryouKoui KihonKoumoku = Master.ShinryouKoui[records[i].Dencd];

            if (KihonKoumoku.IsRousai) return;  // 労災は対象外

            for (int j = i; j < records.Count; j++)
            {
                RecednChecker.Master.RecordShinryouKoui rs = Master.ShinryouKoui[records[j].Dencd];
                if (rs == null) continue;

                if (rs.KokujitouShikibetsuKubun == 1 && KihonKoumoku != rs)
                {
                    KihonKoumoku = rs;
                }

                // Indexing rs.KasanKubun with the base's length requires both arrays to be at
                // least that long.
                for (int k = 0; k < KihonKoumoku.KasanKubun.Length; k++)
                {
                    if (rs.KasanKubun[k] != 0 && KihonKoumoku.KasanKubun[k] == 0 && rs.KokujitouShikibetsuKubun != 1)
                    {
                        ErrorOut(ew, ErrorID.SHOHO_KASAN_KUBUN_DIFFERENT, records[j], "加算対象でない項目で算定されています。", "");
                    }
                }
            }
        }

        /// <summary>
        /// Checks GazouShujutsuKasanKubun of later items against the first master item of the whole
        /// group, skipping groups whose base IsRousai.
        /// </summary>
        private void CheckShujutsuGazouKasan(ErrorWriter ew)
        {
            int i = 0;
            for (i = 0; i < records.Count; i++)
            {
                if (Master.ShinryouKoui[records[i].Dencd] != null) break;
            }
            if (i == records.Count) return;
            RecednChecker.Master.RecordShinryouKoui KihonKoumoku = Master.ShinryouKoui[records[i].Dencd];

            if (KihonKoumoku.IsRousai) return;  // 労災は対象外

            for (int j = i; j < records.Count; j++)
            {
                RecednChecker.Master.RecordShinryouKoui rs = Master.ShinryouKoui[records[j].Dencd];
                if (rs == null) continue;
                if (rs.GazouShujutsuKasanKubun == 0) continue;
                            
                //手術&画像診断
                if (records[j].ShinryoTsuki >= 42604)
                {
                    // For months from the threshold on, item 1 needs a base of 1, 3 or 5; item 2
                    // needs 2, 3 or 6; item 4 needs 4 or 5; item 5 needs 6. Other item values are
                    // never reported.
                    if ((rs.GazouShujutsuKasanKubun == 1 && KihonKoumoku.GazouShujutsuKasanKubun != 1 && KihonKoumoku.GazouShujutsuKasanKubun != 3 && KihonKoumoku.GazouShujutsuKasanKubun != 5)
                     || (rs.GazouShujutsuKasanKubun == 2 && KihonKoumoku.GazouShujutsuKasanKubun != 2 && KihonKoumoku.GazouShujutsuKasanKubun != 3 && KihonKoumoku.GazouShujutsuKasanKubun != 6)
                     || (rs.GazouShujutsuKasanKubun == 4 && KihonKoumoku.GazouShujutsuKasanKubun != 4 && KihonKoumoku.GazouShujutsuKasanKubun != 5)
                     || (rs.GazouShujutsuKasanKubun == 5 && KihonKoumoku.GazouShujutsuKasanKubun != 6))
                    {
                        ErrorOut(ew, ErrorID.SHOHO_KASAN_KUBUN_DIFFERENT, records[j], "加算対象でない項目で算定されています。", "");
                    }
                }
                else
                {
                    // For earlier months, a base of 3 accepts any item; otherwise the item value
                    // must equal the base.
                    if (rs.GazouShujutsuKasanKubun != 0 && KihonKoumoku.GazouShujutsuKasanKubun != 3 && rs.GazouShujutsuKasanKubun != KihonKoumoku.GazouShujutsuKasanKubun)
                    {
                        ErrorOut(ew, ErrorID.SHOHO_KASAN_KUBUN_DIFFERENT, records[j], "加算対象でない項目で算定されています。", "");
                    }
                }
            }
        }

        /// <summary>
        /// Checks NyuinKihonGensanShikibetsu of later items against the group's first master item:
        /// items 3 and 4 need a base of 1, item 5 needs 1 or 2. Groups whose base IsRousai are
        /// skipped.
        /// </summary>
        private void CheckNyuinGensan(ErrorWriter ew)
        {
            int i = 0;
            for (i = 0; i < records.Count; i++)
            {
                if (Master.ShinryouKoui[records[i].Dencd] != null) break;
            }
            if (i == records.Count) return;
            RecednChecker.Master.RecordShinryouKoui KihonKoumoku = Master.ShinryouKoui[records[i].Dencd];

            if (KihonKoumoku.IsRousai) return;  // 労災は対象外

            for (int j = i; j < records.Count; j++)
            {
                RecednChecker.Master.RecordShinryouKoui rs = Master.ShinryouKoui[records[j].Dencd];
                if (rs == null) continue;
                if (rs.NyuinKihonGensanShikibetsu == 3 ||
                    rs.NyuinKihonGensanShikibetsu == 4 ||
                    rs.NyuinKihonGensanShikibetsu == 5)
                {
                    if ((rs.NyuinKihonGensanShikibetsu == 3 || rs.NyuinKihonGensanShikibetsu == 4) && KihonKoumoku.NyuinKihonGensanShikibetsu != 1
                        || rs.NyuinKihonGensanShikibetsu == 5 && KihonKoumoku.NyuinKihonGensanShikibetsu != 1 && KihonKoumoku.NyuinKihonGensanShikibetsu != 2)
                    {
                        ErrorOut(ew, ErrorID.SHOHO_KASAN_KUBUN_DIFFERENT, records[j], "加算対象でない項目で算定されています。", "");
                    }
                }
            }
        }

        /// <summary>
        /// Sums the time still left on the items; CheckHeima loops until this reaches 0.
        /// </summary>
        private int GetJikanSum(List<MasuiItem> aMi)
        {
            int iRet = 0;
            foreach (MasuiItem mi in aMi)
            {
                iRet += mi.jikan;
            }
            return iRet;
        }

        /// <summary>
        /// Recomputes the total for a group whose first master item has a MasuiShikibetsuKubun, and
        /// compares it with sum, built from the recorded points. Items with kubun 1 to 5 share
        /// time: the highest kihon_ten earns its base for the first 120 minutes, and every further
        /// full 30 minutes earns a kasan_ten. Items with kubun 9 are totalled by CalcKoumakuTen,
        /// and percentage items scale the result.
        /// </summary>
        private void CheckHeima(ErrorWriter ew)
        {
            int i = 0;
            for (i = 0; i < records.Count; i++)
            {
                if (Master.ShinryouKoui[records[i].Dencd] != null) break;
            }
            if (i == records.Count) return;
            RecednChecker.Master.RecordShinryouKoui KihonKoumoku = Master.ShinryouKoui[records[i].Dencd];
            if (KihonKoumoku.MasuiShikibetsuKubun == 0) return;

            List<MasuiItem> nyusu = new List<MasuiItem>();
            List<MasuiItem> koumaku = new List<MasuiItem>();

            int nyusuTime = 0;
            int lastLoc = 0;
            int sum = 0;

            List<int> sanData = new List<int>();
            List<double> sanRatio = new List<double>();

            for (int j = i; j < records.Count; j++)
            {
                RecednChecker.Master.RecordShinryouKoui rs = Master.ShinryouKoui[records[j].Dencd];

                if (rs == null) continue;
                // Items outside the anesthesia kubun (0, or above 5 except 9) add to sum:
                // percentage items their full Ten, others only the part above their master Ten.
                // Each percentage code's ratio is kept once.
                if (rs.MasuiShikibetsuKubun == 0 ||
                    rs.MasuiShikibetsuKubun > 5 && rs.MasuiShikibetsuKubun != 9)
                {
                    if (rs.TensuuShikibetsu == 5)
                    {
                        if (!sanData.Contains(records[j].Dencd))
                        {
                            sanData.Add(records[j].Dencd);
                            sanRatio.Add(rs.Ten);
                        }
                        sum += records[j ].Ten;
                    }

                    else
                        sum += records[j].Ten - (int)rs.Ten;
                    continue;
                }

                if (rs.MasuiShikibetsuKubun == 9)           //上限のないロジック
                {   
                    SIRecord si = records[j] as SIRecord;    //L189の該当種別はきざみ区分・禁止区分なし。
                    if (si != null)
                    {
                        sum += records[j].Ten;
                        MasuiItem item = new MasuiItem();
                        // koumaku_jikan is consumed by CalcKoumakuTen; koumaku_jikan_org keeps the
                        // original quantity for sorting and totals.
                        item.koumaku_jikan = si.Suuryo;
                        item.koumaku_jikan_org = si.Suuryo;
                        item.kihon_ten = (int)rs.Ten;
                        item.kasan_ten = (int)rs.KizamiTen;
                        item.loc = j;
                        // logic decides which items have their time pooled in CalcKoumakuTen; here
                        // it is the record's Dencd.
                        item.logic = (uint)records[j].Dencd;      //上限のないロジックグループのコードをロジックグループ代わりに利用。
                        koumaku.Add(item);
                    }
                    
                    continue;
                }

                //SI
                if(records[j] is SIRecord)
                {
                    SIRecord si = records[j] as SIRecord;
                    MasuiItem item = new MasuiItem();
                    item.org_jikan = si.Suuryo;
                    item.jikan = si.Suuryo;
                    item.kihon_ten = (int)rs.Ten;
                    item.kasan_ten = (int)rs.KizamiTen;
                    item.logic = (uint)rs.MasuiShikibetsuKubun;
                    item.loc = j;
                    // nyusuTime keeps the total of all kubun 1 to 5 quantities, and lastLoc the
                    // last such record, which receives any report.
                    nyusuTime += si.Suuryo;
                    sum += si.Ten;
                    lastLoc = j;
                    nyusu.Add(item);
                }
            }
            // Sorts by kihon_ten descending, so nyusu[0] is the item that earns the base points.
            nyusu.Sort(delegate (MasuiItem x, MasuiItem y)
            {
                if (x.kihon_ten == y.kihon_ten)
                {
                    if (x.loc == y.loc) return 0;       // 入力順が変わらないため
                    return x.loc < y.loc ? -1 : 1;      // 入力順が変わらないため
                }
                return x.kihon_ten > y.kihon_ten ? -1 : 1;
            });
            // A copy of the references taken before items are removed below, so ninkasan still
            // counts removed items' points.
            List<MasuiItem> orgList = new List<MasuiItem>(nyusu);
            MasuiItem prev = null;
            // After sorting, adjacent items with the same logic pool their time into the first of
            // the run, and the others drop to 0 minutes.
            for (int j = 0; j < nyusu.Count; j++)
            {
                if (prev == null || prev.logic != nyusu[j].logic)
                {
                    prev = nyusu[j];
                }
                else
                {
                    prev.jikan += nyusu[j].jikan;
                    nyusu[j].jikan = 0;
                }
            }
            // Returns when no anesthesia item was collected, because nyusu is empty even though the
            // first master item has a nonzero anesthesia class.
            if (nyusu.Count == 0) return;
            MasuiItem master = nyusu[0];
            // Only this item is given its kihon_ten; the others earn points only through
            // kasan_ten.
            master.santei_ten = master.kihon_ten;

            // Fills the first item's time up to 120 from the following items in sorted order.
            // Example: A has 90 and B 90, so A takes 30 from B, leaving A 120 and B 60.
            if (master.jikan < 120)
            {
                for (int j = 1; j < nyusu.Count; j++)
                {
                    if (nyusu[j].jikan == 0) continue;
                    int addTime;
                    if (nyusu[j].jikan < 120 - master.jikan)
                    {
                        addTime = nyusu[j].jikan;
                    }
                    else
                    {
                        addTime = 120 - master.jikan;
                    }
                    if (addTime > 0)
                    {
                        master.jikan += addTime;
                        nyusu[j].jikan -= addTime;
                    }
                }
            }
            // The first 120 minutes are covered by the base points, so only the excess remains; a
            // shortfall leaves 0.
            master.jikan = Math.Max(0, master.jikan - 120);

            // Additions apply only when the combined time exceeds 120; otherwise only the base
            // points count.
            if (nyusuTime > 120)
            {
                foreach (MasuiItem mi in nyusu)
                {
                    // Each item's own remainder earns a kasan_ten for every full 30 minutes. In
                    // the example above, B's 60 minutes add 2 × kasan_ten.
                    while (mi.jikan >= 30)
                    {
                        mi.jikan -= 30;
                        mi.santei_ten += mi.kasan_ten;
                        mi.kasan_jikan += 30;
                    }
                }
                // Leftover pieces under 30 minutes are merged until no time remains: sort by
                // remaining time descending, drop empty items, then let the largest absorb time
                // from the smallest until it reaches 30.
                while (GetJikanSum(nyusu) > 0)
                {
                    nyusu.Sort(delegate (MasuiItem x, MasuiItem y) {
                        int i1 = x.jikan * 60;
                        int i2 = y.jikan * 60;

                        if (i1 == i2)
                        {
                            if (x.kihon_ten == y.kihon_ten)
                            {
                                if (x.loc == y.loc) return 0;  //入力順に変える必要がある場合が有る為
                                return x.loc >= y.loc ? 1 : -1;
                            }
                            return x.kihon_ten <= y.kihon_ten ? 1 : -1;
                        }
                        else
                        {
                            return i1 <= i2 ? 1 : -1;
                        }
                    });

                    for (int j = 0; j < nyusu.Count; j++)
                    {
                        if (nyusu[j].jikan == 0)
                        {
                            nyusu.RemoveAt(j);
                            j--;
                        }
                    }
                    // nyusu is not empty here, because some item still has time left.
                    MasuiItem big = nyusu[0];
                    // A last remaining piece earns one more kasan_ten, even when it is under 30
                    // minutes.
                    if (nyusu.Count == 1)
                    {
                        big.santei_ten += big.kasan_ten;
                        big.kasan_jikan += big.jikan;
                        big.jikan = 0;
                        break;
                    }
                    // Example: the largest has 20 and the others 15 and 5; it absorbs the 5 to
                    // reach 25, then takes 5 from the 15, earns one block, and the 10 left goes to
                    // the next round.
                    for (int j = nyusu.Count - 1; j > 0; j--)
                    {
                        if (big.jikan + nyusu[j].jikan >= 30)
                        {
                            nyusu[j].jikan -= 30 - big.jikan;
                            big.santei_ten += big.kasan_ten;
                            big.kasan_jikan += 30;
                            big.jikan = 0;
                            break;
                        }
                        else
                        {
                            big.jikan += nyusu[j].jikan;
                            nyusu[j].jikan = 0;
                        }
                    }
                }
            }

            int ninkasan = 0;
            int koumakuTen = 0;
            for (int j = 0; j < orgList.Count; j++)
            {
                ninkasan += orgList[j].santei_ten;
            }
            // The kubun 9 items are totalled separately and added to the expected total.
            if (koumaku.Count > 0)
            {
                koumakuTen = CalcKoumakuTen(koumaku);
            }
            ninkasan += koumakuTen;

            if (sanData.Count > 0)
            {
                int sanRatioSum = 0;
                foreach (double ratio in sanRatio)
                {
                    sanRatioSum += (int)ratio;
                }
                // Ratios are truncated to int before summing, and the product is truncated.
                // Example: ninkasan 760 with one ratio of 20 gives 912.
                ninkasan = (int)(ninkasan * (1 + sanRatioSum / 100d));
            }

            if (ninkasan != sum)
            {
                ErrorOut(ew, ErrorID.SHOHO_HEIMA_TENSU_DIFFERENT, records[lastLoc],
                    "閉鎖循環式全身麻酔の点数が誤っています。(誤:" + sum + " 正:" + ninkasan + ")", "");
            }
        }
        /// <summary>
        /// Totals the kubun 9 items. It sorts them by original time (descending), pools time
        /// between adjacent items with the same logic, gives the longest item its kihon_ten for the
        /// first 120 minutes, then adds a kasan_ten for each full 30 minutes and once more for a
        /// final partial remainder. Example: one item of 150 minutes, kihon 500 and kasan 100,
        /// returns 600.
        /// </summary>
        private int CalcKoumakuTen(List<MasuiItem> aMiIn)
        {
            // A new list over the same items, so sorting does not reorder the caller's list, while
            // the changes to each item still reach it.
            List<MasuiItem> aMi = new List<MasuiItem>();
            aMi.AddRange(aMiIn);
            aMi.Sort(delegate (MasuiItem x, MasuiItem y) {
                int i1 = x.koumaku_jikan_org;
                int i2 = y.koumaku_jikan_org;

                if (i1 == i2)
                {
                    if (x.kihon_ten == y.kihon_ten)
                    {
                        if (x.loc == y.loc) return 0;  //入力順に変える必要がある場合が有る為
                        return x.loc >= y.loc ? 1 : -1;
                    }
                    return x.kihon_ten <= y.kihon_ten ? 1 : -1;
                }
                else
                {
                    return i1 <= i2 ? 1 : -1;
                }
            });

            // big is the item with the longest original time, ties going to higher kihon_ten and
            // then to earlier loc.
            MasuiItem big = aMi[0];
            MasuiItem prev = null;
            for (int i = 0; i < aMi.Count; i++)
            {
                if (prev == null || prev.logic != aMi[i].logic)
                {
                    prev = aMi[i];
                }
                else
                {
                    prev.koumaku_jikan += aMi[i].koumaku_jikan;
                    aMi[i].koumaku_jikan = 0;
                }
            }
            int iAllJikan = 0;
            foreach (var mi in aMi)
            {
                iAllJikan += mi.koumaku_jikan_org;
            }
            // With no recorded time there is nothing to total, and 0 is returned.
            if (iAllJikan == 0) return 0;
            // Up to 120 minutes in all earns only the base points of the longest item.
            if (iAllJikan <= 120)
            {
                big.koumaku_jikan = iAllJikan;
                return big.kihon_ten;
            }
            big.santei_ten = big.kihon_ten;
            //merge
            //根拠③数量
            if (big.koumaku_jikan > 120)
            {
                big.koumaku_jikan -= 120;
            }
            else
            {
                // 初回1時間以上の項目から剪定
                aMi.Sort(delegate (MasuiItem x, MasuiItem y) {
                    int i1 = x.koumaku_jikan;
                    int i2 = y.koumaku_jikan;

                    if (i1 == i2)
                    {
                        if (x.kihon_ten == y.kihon_ten)
                        {
                            if (x.loc == y.loc) return 0;  //入力順に変える必要がある場合が有る為
                            return x.loc >= y.loc ? 1 : -1;
                        }
                        return x.kihon_ten <= y.kihon_ten ? 1 : -1;
                    }
                    else
                    {
                        return i1 <= i2 ? 1 : -1;
                    }
                });

                big.koumaku_jikan = 0;
                // Starts from big's original time and takes from the other items, longest first,
                // until 120 is reached. Example: big 90 and another 60 leave the other with 30.
                int IchijikanWariai = big.koumaku_jikan_org;
                foreach (var mi in aMi)
                {
                    if (mi == big) continue;
                    if (IchijikanWariai + mi.koumaku_jikan >= 120)
                    {
                        mi.koumaku_jikan -= 120 - IchijikanWariai;
                        break;
                    }
                    else
                    {
                        IchijikanWariai += mi.koumaku_jikan;
                        mi.koumaku_jikan = 0;
                    }
                }
            }
            // iAllJikan now tracks the time not yet turned into additions after the base 120
            // minutes.
            iAllJikan -= 120;

            foreach (var mi in aMi)
            {
                // Each full 30 minutes on an item earns its kasan_ten and comes off the remaining
                // total.
                while (mi.koumaku_jikan >= 30)
                {
                    mi.koumaku_kasan_jikan += 30;
                    mi.koumaku_jikan -= 30;
                    mi.santei_ten += mi.kasan_ten;
                    iAllJikan -= 30;
                }
            }
            aMi.Sort(delegate (MasuiItem x, MasuiItem y) {
                int i1 = x.koumaku_jikan;
                int i2 = y.koumaku_jikan;

                if (i1 == i2)
                {
                    if (x.kihon_ten == y.kihon_ten)
                    {
                        if (x.loc == y.loc) return 0;  //入力順に変える必要がある場合が有る為
                        return x.loc >= y.loc ? 1 : -1;
                    }
                    return x.kihon_ten <= y.kihon_ten ? 1 : -1;
                }
                else
                {
                    return i1 <= i2 ? 1 : -1;
                }
            });
            int koumakuSerial = 0;
            MasuiItem mix;
            if (iAllJikan > 0)
            {
                // Combines the leftover pieces from the shortest up; whenever the running pieces
                // reach 30, the current item earns a kasan_ten and the running count keeps the
                // overflow.
                for (int i = aMi.Count - 1; i >= 0; i--)
                {
                    mix = aMi[i];
                    if (mix.koumaku_jikan != 0)
                    {
                        if (koumakuSerial + mix.koumaku_jikan >= 30)
                        {
                            koumakuSerial = koumakuSerial + mix.koumaku_jikan - 30;
                            mix.koumaku_jikan = 0;
                            mix.koumaku_kasan_jikan += 30;
                            mix.santei_ten += mix.kasan_ten;
                            iAllJikan -= 30;
                        }
                        else
                        {
                            koumakuSerial += mix.koumaku_jikan;
                        }
                        // When less than 30 minutes remain in all, a positive remainder earns one
                        // final kasan_ten on the current item and the loop ends.
                        if (iAllJikan < 30)
                        {
                            if (iAllJikan <= 0)
                            {
                                break;
                            }
                            mix.koumaku_kasan_jikan += iAllJikan;
                            mix.santei_ten += mix.kasan_ten;
                            break;
                        }
                    }
                }
            }

            int santei_ten = 0;
            // Summed over the caller's list; it holds the same items, so their santei_ten values
            // are included.
            for (int i = 0; i < aMiIn.Count; i++)
            {
                santei_ten += aMiIn[i].santei_ten;
            }

            return santei_ten;
        }
        /// <summary>
        /// Returns true when any record's FutanKubun differs from the first one that is not NONE.
        /// Leading NONE records are passed over, but a NONE after that counts as a difference.
        /// </summary>
        public bool IsKubunChigai()
        {
            FutanHoken prev = FutanHoken.NONE;
            foreach (var tr in records)
            {
                if (prev == FutanHoken.NONE)
                {
                    prev = tr.FutanKubun;
                    continue;
                }

                if (prev != tr.FutanKubun) return true;
            }
            return false;
        }
        /// <summary>
        /// Sums Ten × Kaisuu for records whose FutanKubun contains every flag of hoken. Records
        /// with a ShinryoShikibetsu from 1 to 9 are skipped, and a record with 97 ends the sum.
        /// Only the head can carry these values, so a head with 97 makes the result 0.
        /// </summary>
        public int GetTensu(FutanHoken hoken)
        {
            int sum = 0;
            foreach (var tr in records)
            {
                if (tr.ShinryoShikibetsu != 0 && tr.ShinryoShikibetsu < 10) continue;
                if (tr.ShinryoShikibetsu == 97) break;
                if ((tr.FutanKubun & hoken) == hoken)
                {
                    try
                    {
                        // An IYRecord whose master entry has KingakuShubetsu 7 subtracts its
                        // points instead of adding them.
                        if (tr is IYRecord && Master.Iyakuhin[(tr as IYRecord).Dencd] != null && Master.Iyakuhin[(tr as IYRecord).Dencd].KingakuShubetsu == 7)
                        {
                            sum -= tr.Ten * tr.Kaisuu;
                        }
                        else
                        {
                            sum += tr.Ten * tr.Kaisuu;
                        }
                    }
                    catch
                    {
                        throw;
                    }
                }
            }
            return sum;
        }
        /// <summary>
        /// Sums Ten × Kaisuu over every record, with no filter on kind or FutanKubun.
        /// </summary>
        public int GetTensu()
        {
            int sum = 0;
            foreach (var tr in records)
            {
                sum += tr.Ten * tr.Kaisuu;
            }
            return sum;
        }
        /// <summary>
        /// Sums Kingaku × Kaisuu over the RIRecords only; other records add nothing.
        /// </summary>
        public int GetKingaku()
        {
            int sum = 0;
            foreach (var tr in records)
            {
                if (tr is RIRecord == false) continue;
                sum += (tr as RIRecord).Kingaku * tr.Kaisuu;
            }
            return sum;
        }


        /// <summary>
        /// Each record's own Check is wrapped, so a failure writes UNEXCEPETED_EXCEPTION for that
        /// record and the loop moves on. The group checks that follow are not wrapped, so an
        /// exception in one stops the ones after it. CheckTenTotal, CheckKasanKubun and
        /// CheckSanteibi each split the records into units again.
        /// </summary>
        public void Check(ErrorWriter ew)
        {
            foreach (var tr in records)
            {
                try
                {
                    tr.Check(ew);
                }
                catch (Exception ex)
                {
                    tr.ErrorOut(ew, ErrorID.UNEXCEPETED_EXCEPTION, "チェック中にエラーが発生しました。このレコードのチェックをスキップします。" + Environment.NewLine + ex.Message + Environment.NewLine + ex.StackTrace, "");
                }
            }
            CheckKasanRelation(ew);
            CheckKihonTenPos(ew);
            CheckKokoumokuIsKihon(ew);
            CheckTenTotal(ew);
            CheckJikankasan(ew);
            CheckKasanKubun(ew);
            CheckShujutsuGazouKasan(ew);
            CheckHeima(ew);
            CheckSanteibi(ew);
            CheckShinryoShikibetsu(ew);
            CheckSentakuComment(ew);
        }

        /// <summary>
        /// Line of the head record, used to locate the group as a whole.
        /// </summary>
        public int Line
        {
            get { return _line; }
        }
    }
}
