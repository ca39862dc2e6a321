/*
 * Describes and checks the RE record, a comma-separated line of a receipt file that holds header
 * data such as the receipt kind, the patient's name and birth date, and the admission date. Defs
 * supplies one of six field layouts, chosen by IsRousai and by the static
 * AllReceiptsIka.SeikyuTsuki at the moment of each call. The constructor reads a few columns by
 * fixed index into typed members. Check runs the base checks and then a name test. All six layouts
 * put 氏名, 生年月日, 入院年月日 and カルテ番号等 at indices 4, 6, 8 and 13, which are the indices the constructor
 * reads.
 */
using System;

namespace RecednChecker
{
    /// <summary>
    /// RE（レセプト共通レコード）
    /// </summary>
    public class RERecord : PelsaliaRecord
    {
        /// <summary>
        /// The layout is chosen by two tests. IsRousai selects the 労災 or the 医科 family, and
        /// SeikyuTsuki selects the version within it. For example, a 医科 record gets _defs_ika_2020
        /// when SeikyuTsuki is 202005 and _defs_ika_2018 when it is 202004. A 労災 record with 202004
        /// already gets _defs_rousai_2020, because that family's top threshold is one lower.
        /// </summary>
        public override FieldDefCollection Defs
        {
            // Nothing is cached. Each call evaluates both tests again and returns one of this
            // record's own collections, so a change to SeikyuTsuki between calls can give a
            // different layout for the same record.
            get
            {
                // The thresholds are tested from highest to lowest. 202004 and 202005 are both at
                // least 43005, so testing 43005 first would send every newer value to the 2018
                // layout. Any value below 43005, including 0, falls through to the oldest layout.
                if (this.IsRousai)
                {
                    // 労災
                    if (AllReceiptsIka.SeikyuTsuki >= 202004)
                        return this._defs_rousai_2020;
                    else if (AllReceiptsIka.SeikyuTsuki >= 43005)
                        return this._defs_rousai_2018;
                    else
                        return this._defs_rousai;
                }
                else
                {
                    // 医科
                    if (AllReceiptsIka.SeikyuTsuki >= 202005)
                        return this._defs_ika_2020;
                    else if (AllReceiptsIka.SeikyuTsuki >= 43005)
                        return this._defs_ika_2018;
                    else
                        return this._defs_ika;
                }
            }
        }

        /// <summary>
        /// 患者生年月日
        /// </summary>
        internal int SeinenGappi
        {
            // Returns the raw integer from column 6 with no date conversion. Its digit count
            // therefore follows the layout in use: 7 digits under GYYMMDD layouts and 8 under
            // YYYYMMDD layouts. The value is 0 when the column is absent or does not parse.
            get { return this.seinenGappi; }
        }

        /// <summary>
        /// This is the oldest 医科 layout, with 36 fields in column order. Each FieldDef takes a
        /// name, a FieldType (flags can be combined with |, as for 氏名), a length, a boolean and a
        /// Necessary value. The boolean is true only for レコード識別情報, レセプト種別, 診療年月, 男女区分 and 生年月日, and
        /// HISSU_NYUIN is used only for 入院年月日. The 2018 set appends 患者カナ氏名 and 患者の状態 to reach 38
        /// fields. The 2020 set keeps those 38 but changes GYYMM length 5 to YYYYMM length 6 and
        /// GYYMMDD length 7 to YYYYMMDD length 8.
        /// </summary>
        private readonly FieldDefCollection _defs_ika = new FieldDefCollection(
            new FieldDef("レコード識別情報", FieldType.EISUU, 2, true, Necessary.HISSU),
            new FieldDef("レセプト番号", FieldType.SUUJI, 6, false, Necessary.HISSU),
            new FieldDef("レセプト種別", FieldType.SUUJI, 4, true, Necessary.HISSU),
            new FieldDef("診療年月", FieldType.GYYMM, 5, true, Necessary.HISSU),
            new FieldDef("氏名", FieldType.EISUU | FieldType.KANJI, 40, false, Necessary.HISSU),
            new FieldDef("男女区分", FieldType.SUUJI, 1, true, Necessary.HISSU),
            new FieldDef("生年月日", FieldType.GYYMMDD, 7, true, Necessary.HISSU),
            new FieldDef("給付割合", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("入院年月日", FieldType.GYYMMDD, 7, false, Necessary.HISSU_NYUIN),
            new FieldDef("病棟区分", FieldType.EISUU, 8, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("一部負担金・食事療養費・生活療養費標準負担額区分", FieldType.SUUJI, 1, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("レセプト特記事項", FieldType.EISUU, 10, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("病床数", FieldType.SUUJI, 4, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("カルテ番号等", FieldType.EISUU, 20, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("割引点数単価", FieldType.SUUJI, 2, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("予備", FieldType.SUUJI, 1, false, Necessary.SHOURYAKU),
            new FieldDef("予備", FieldType.SUUJI, 1, false, Necessary.SHOURYAKU),
            new FieldDef("旧診療科", FieldType.SUUJI, 2, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("検索番号", FieldType.SUUJI, 30, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("記録条件仕様年月情報", FieldType.GYYMM, 5, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("請求情報", FieldType.EISUU | FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("診療科１：診療科名", FieldType.SUUJI, 2, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("診療科１：人体の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("診療科１：性別等", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("診療科１：医学的処置", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("診療科１：特定疾病", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("診療科２：診療科名", FieldType.SUUJI, 2, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("診療科２：人体の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("診療科２：性別等", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("診療科２：医学的処置", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("診療科２：特定疾病", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("診療科３：診療科名", FieldType.SUUJI, 2, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("診療科３：人体の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("診療科３：性別等", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("診療科３：医学的処置", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("診療科３：特定疾病", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU));
        // 医科（2018.4.5施行）
        private readonly FieldDefCollection _defs_ika_2018 = new FieldDefCollection(
            new FieldDef("レコード識別情報", FieldType.EISUU, 2, true, Necessary.HISSU),
            new FieldDef("レセプト番号", FieldType.SUUJI, 6, false, Necessary.HISSU),
            new FieldDef("レセプト種別", FieldType.SUUJI, 4, true, Necessary.HISSU),
            new FieldDef("診療年月", FieldType.GYYMM, 5, true, Necessary.HISSU),
            new FieldDef("氏名", FieldType.EISUU | FieldType.KANJI, 40, false, Necessary.HISSU),
            new FieldDef("男女区分", FieldType.SUUJI, 1, true, Necessary.HISSU),
            new FieldDef("生年月日", FieldType.GYYMMDD, 7, true, Necessary.HISSU),
            new FieldDef("給付割合", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("入院年月日", FieldType.GYYMMDD, 7, false, Necessary.HISSU_NYUIN),
            new FieldDef("病棟区分", FieldType.EISUU, 8, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("一部負担金・食事療養費・生活療養費標準負担額区分", FieldType.SUUJI, 1, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("レセプト特記事項", FieldType.EISUU, 10, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("病床数", FieldType.SUUJI, 4, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("カルテ番号等", FieldType.EISUU, 20, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("割引点数単価", FieldType.SUUJI, 2, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("予備", FieldType.SUUJI, 1, false, Necessary.SHOURYAKU),
            new FieldDef("予備", FieldType.SUUJI, 1, false, Necessary.SHOURYAKU),
            new FieldDef("旧診療科", FieldType.SUUJI, 2, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("検索番号", FieldType.SUUJI, 30, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("記録条件仕様年月情報", FieldType.GYYMM, 5, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("請求情報", FieldType.EISUU | FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("診療科１：診療科名", FieldType.SUUJI, 2, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("診療科１：人体の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("診療科１：性別等", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("診療科１：医学的処置", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("診療科１：特定疾病", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("診療科２：診療科名", FieldType.SUUJI, 2, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("診療科２：人体の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("診療科２：性別等", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("診療科２：医学的処置", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("診療科２：特定疾病", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("診療科３：診療科名", FieldType.SUUJI, 2, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("診療科３：人体の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("診療科３：性別等", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("診療科３：医学的処置", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("診療科３：特定疾病", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("患者カナ氏名", FieldType.KANJI, 80, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("患者の状態", FieldType.SUUJI, 60, false, Necessary.SHOURYAKU_KANOU));
        // 医科（2020.5.14施行）
        private readonly FieldDefCollection _defs_ika_2020 = new FieldDefCollection(
            new FieldDef("レコード識別情報", FieldType.EISUU, 2, true, Necessary.HISSU),
            new FieldDef("レセプト番号", FieldType.SUUJI, 6, false, Necessary.HISSU),
            new FieldDef("レセプト種別", FieldType.SUUJI, 4, true, Necessary.HISSU),
            new FieldDef("診療年月", FieldType.YYYYMM, 6, true, Necessary.HISSU),
            new FieldDef("氏名", FieldType.EISUU | FieldType.KANJI, 40, false, Necessary.HISSU),
            new FieldDef("男女区分", FieldType.SUUJI, 1, true, Necessary.HISSU),
            new FieldDef("生年月日", FieldType.YYYYMMDD, 8, true, Necessary.HISSU),
            new FieldDef("給付割合", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("入院年月日", FieldType.YYYYMMDD, 8, false, Necessary.HISSU_NYUIN),
            new FieldDef("病棟区分", FieldType.EISUU, 8, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("一部負担金・食事療養費・生活療養費標準負担額区分", FieldType.SUUJI, 1, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("レセプト特記事項", FieldType.EISUU, 10, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("病床数", FieldType.SUUJI, 4, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("カルテ番号等", FieldType.EISUU, 20, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("割引点数単価", FieldType.SUUJI, 2, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("予備", FieldType.SUUJI, 1, false, Necessary.SHOURYAKU),
            new FieldDef("予備", FieldType.SUUJI, 1, false, Necessary.SHOURYAKU),
            new FieldDef("旧診療科", FieldType.SUUJI, 2, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("検索番号", FieldType.SUUJI, 30, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("記録条件仕様年月情報", FieldType.YYYYMM, 6, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("請求情報", FieldType.EISUU | FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("診療科１：診療科名", FieldType.SUUJI, 2, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("診療科１：人体の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("診療科１：性別等", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("診療科１：医学的処置", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("診療科１：特定疾病", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("診療科２：診療科名", FieldType.SUUJI, 2, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("診療科２：人体の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("診療科２：性別等", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("診療科２：医学的処置", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("診療科２：特定疾病", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("診療科３：診療科名", FieldType.SUUJI, 2, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("診療科３：人体の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("診療科３：性別等", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("診療科３：医学的処置", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("診療科３：特定疾病", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("患者カナ氏名", FieldType.KANJI, 80, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("患者の状態", FieldType.SUUJI, 60, false, Necessary.SHOURYAKU_KANOU));

        /// <summary>
        /// The 労災 layouts match the 医科 ones in field count and positions. They turn indices 2, 3,
        /// 7, 10, 11 and 14 to 17 into 予備 fields marked SHOURYAKU, and replace 検索番号 (SUUJI, 30) at
        /// index 18 with 電算処理受付番号 (EISUU, 20). The boolean is true only for レコード識別情報, 男女区分 and
        /// 生年月日. The 2018 and 2020 sets append an 80-length KANJI 予備 and 患者の状態, and the 2020 set
        /// widens the date fields in the same way as 医科. All six collections are readonly instance
        /// fields, so every RERecord builds all of them anew.
        /// </summary>
        private readonly FieldDefCollection _defs_rousai = new FieldDefCollection(
            new FieldDef("レコード識別情報", FieldType.EISUU, 2, true, Necessary.HISSU),
            new FieldDef("レセプト番号", FieldType.SUUJI, 6, false, Necessary.HISSU),
            new FieldDef("予備１", FieldType.SUUJI, 4, false, Necessary.SHOURYAKU),
            new FieldDef("予備２", FieldType.SUUJI, 5, false, Necessary.SHOURYAKU),
            new FieldDef("氏名", FieldType.EISUU | FieldType.KANJI, 40, false, Necessary.HISSU),
            new FieldDef("男女区分", FieldType.SUUJI, 1, true, Necessary.HISSU),
            new FieldDef("生年月日", FieldType.GYYMMDD, 7, true, Necessary.HISSU),
            new FieldDef("予備３", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU),
            new FieldDef("入院年月日", FieldType.GYYMMDD, 7, false, Necessary.HISSU_NYUIN),
            new FieldDef("病棟区分", FieldType.EISUU, 8, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("予備４", FieldType.SUUJI, 1, false, Necessary.SHOURYAKU),
            new FieldDef("予備５", FieldType.EISUU, 10, false, Necessary.SHOURYAKU),
            new FieldDef("病床数", FieldType.SUUJI, 4, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("カルテ番号等", FieldType.EISUU, 20, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("予備６", FieldType.SUUJI, 2, false, Necessary.SHOURYAKU),
            new FieldDef("予備７", FieldType.SUUJI, 1, false, Necessary.SHOURYAKU),
            new FieldDef("予備８", FieldType.SUUJI, 1, false, Necessary.SHOURYAKU),
            new FieldDef("予備９", FieldType.SUUJI, 2, false, Necessary.SHOURYAKU),
            new FieldDef("電算処理受付番号", FieldType.EISUU, 20, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("記録条件仕様年月情報", FieldType.GYYMM, 5, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("請求情報", FieldType.EISUU | FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("診療科１：診療科名", FieldType.SUUJI, 2, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("診療科１：人体の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("診療科１：性別等", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("診療科１：医学的処置", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("診療科１：特定疾病", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("診療科２：診療科名", FieldType.SUUJI, 2, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("診療科２：人体の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("診療科２：性別等", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("診療科２：医学的処置", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("診療科２：特定疾病", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("診療科３：診療科名", FieldType.SUUJI, 2, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("診療科３：人体の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("診療科３：性別等", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("診療科３：医学的処置", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("診療科３：特定疾病", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU));
        // 労災（2018.4.5施行）
        private readonly FieldDefCollection _defs_rousai_2018 = new FieldDefCollection(
            new FieldDef("レコード識別情報", FieldType.EISUU, 2, true, Necessary.HISSU),
            new FieldDef("レセプト番号", FieldType.SUUJI, 6, false, Necessary.HISSU),
            new FieldDef("予備１", FieldType.SUUJI, 4, false, Necessary.SHOURYAKU),
            new FieldDef("予備２", FieldType.SUUJI, 5, false, Necessary.SHOURYAKU),
            new FieldDef("氏名", FieldType.EISUU | FieldType.KANJI, 40, false, Necessary.HISSU),
            new FieldDef("男女区分", FieldType.SUUJI, 1, true, Necessary.HISSU),
            new FieldDef("生年月日", FieldType.GYYMMDD, 7, true, Necessary.HISSU),
            new FieldDef("予備３", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU),
            new FieldDef("入院年月日", FieldType.GYYMMDD, 7, false, Necessary.HISSU_NYUIN),
            new FieldDef("病棟区分", FieldType.EISUU, 8, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("予備４", FieldType.SUUJI, 1, false, Necessary.SHOURYAKU),
            new FieldDef("予備５", FieldType.EISUU, 10, false, Necessary.SHOURYAKU),
            new FieldDef("病床数", FieldType.SUUJI, 4, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("カルテ番号等", FieldType.EISUU, 20, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("予備６", FieldType.SUUJI, 2, false, Necessary.SHOURYAKU),
            new FieldDef("予備７", FieldType.SUUJI, 1, false, Necessary.SHOURYAKU),
            new FieldDef("予備８", FieldType.SUUJI, 1, false, Necessary.SHOURYAKU),
            new FieldDef("予備９", FieldType.SUUJI, 2, false, Necessary.SHOURYAKU),
            new FieldDef("電算処理受付番号", FieldType.EISUU, 20, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("記録条件仕様年月情報", FieldType.GYYMM, 5, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("請求情報", FieldType.EISUU | FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("診療科１：診療科名", FieldType.SUUJI, 2, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("診療科１：人体の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("診療科１：性別等", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("診療科１：医学的処置", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("診療科１：特定疾病", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("診療科２：診療科名", FieldType.SUUJI, 2, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("診療科２：人体の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("診療科２：性別等", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("診療科２：医学的処置", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("診療科２：特定疾病", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("診療科３：診療科名", FieldType.SUUJI, 2, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("診療科３：人体の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("診療科３：性別等", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("診療科３：医学的処置", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("診療科３：特定疾病", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("予備", FieldType.KANJI, 80, false, Necessary.SHOURYAKU),
            new FieldDef("患者の状態", FieldType.SUUJI, 60, false, Necessary.SHOURYAKU_KANOU));
        // 労災（2020.5.14施行）
        private readonly FieldDefCollection _defs_rousai_2020 = new FieldDefCollection(
            new FieldDef("レコード識別情報", FieldType.EISUU, 2, true, Necessary.HISSU),
            new FieldDef("レセプト番号", FieldType.SUUJI, 6, false, Necessary.HISSU),
            new FieldDef("予備１", FieldType.SUUJI, 4, false, Necessary.SHOURYAKU),
            new FieldDef("予備２", FieldType.SUUJI, 5, false, Necessary.SHOURYAKU),
            new FieldDef("氏名", FieldType.EISUU | FieldType.KANJI, 40, false, Necessary.HISSU),
            new FieldDef("男女区分", FieldType.SUUJI, 1, true, Necessary.HISSU),
            new FieldDef("生年月日", FieldType.YYYYMMDD, 8, true, Necessary.HISSU),
            new FieldDef("予備３", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU),
            new FieldDef("入院年月日", FieldType.YYYYMMDD, 8, false, Necessary.HISSU_NYUIN),
            new FieldDef("病棟区分", FieldType.EISUU, 8, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("予備４", FieldType.SUUJI, 1, false, Necessary.SHOURYAKU),
            new FieldDef("予備５", FieldType.EISUU, 10, false, Necessary.SHOURYAKU),
            new FieldDef("病床数", FieldType.SUUJI, 4, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("カルテ番号等", FieldType.EISUU, 20, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("予備６", FieldType.SUUJI, 2, false, Necessary.SHOURYAKU),
            new FieldDef("予備７", FieldType.SUUJI, 1, false, Necessary.SHOURYAKU),
            new FieldDef("予備８", FieldType.SUUJI, 1, false, Necessary.SHOURYAKU),
            new FieldDef("予備９", FieldType.SUUJI, 2, false, Necessary.SHOURYAKU),
            new FieldDef("電算処理受付番号", FieldType.EISUU, 20, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("記録条件仕様年月情報", FieldType.YYYYMM, 6, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("請求情報", FieldType.EISUU | FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("診療科１：診療科名", FieldType.SUUJI, 2, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("診療科１：人体の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("診療科１：性別等", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("診療科１：医学的処置", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("診療科１：特定疾病", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("診療科２：診療科名", FieldType.SUUJI, 2, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("診療科２：人体の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("診療科２：性別等", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("診療科２：医学的処置", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("診療科２：特定疾病", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("診療科３：診療科名", FieldType.SUUJI, 2, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("診療科３：人体の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("診療科３：性別等", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("診療科３：医学的処置", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("診療科３：特定疾病", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("予備", FieldType.KANJI, 80, false, Necessary.SHOURYAKU),
            new FieldDef("患者の状態", FieldType.SUUJI, 60, false, Necessary.SHOURYAKU_KANOU));

        /// <summary>
        /// This field is assigned only in the constructor, through TryParse of column 6, and is
        /// read through SeinenGappi.
        /// </summary>
        private int seinenGappi;

        /// <summary>
        /// コンストラクタ
        /// </summary>
        /// <param name="line"></param>
        /// <param name="lineNo"></param>
        internal RERecord(string line, int lineNo)
            : base(line, lineNo)
        {
            // The base constructor has already run with the same line. The line is split on every
            // comma, and each column is read only when the line is long enough, so a short line
            // leaves later members unset instead of throwing. For example, a 5-column line sets
            // PaperId, ShinryoTsuki and Pname but not the birth date. Int32.TryParse writes 0 when
            // it fails, so a blank or non-numeric column gives 0. カルテ番号等 is an EISUU field of up
            // to 20 characters but is parsed as an int, so a value with letters, or too large for
            // Int32, leaves _pidnum at 0.
            string[] cols = line.Split(new char[] { ',' });

            // レセプト種別
            if (cols.Length > 2)
                Int32.TryParse(cols[2], out PaperId);

            // 診療年月
            if (cols.Length > 3)
                Int32.TryParse(cols[3], out ShinryoTsuki);

            // 氏名
            if (cols.Length > 4)
                Pname = cols[4];

            // 患者生年月日
            if (cols.Length > 6)
                Int32.TryParse(cols[6], out seinenGappi);

            // 入院年月日
            if (cols.Length > 8)
                Int32.TryParse(cols[8], out NyuinDate);

            // カルテ番号等
            if (cols.Length > 13)
                Int32.TryParse(cols[13], out _pidnum);
        }

        /// <summary>
        /// 氏名が正しく入力されているかチェック
        /// </summary>
        /// <param name="ew"></param>
        private void CheckName(ErrorWriter ew)
        {
            // スペースを含まない
            if (Pname.IndexOfAny(new char[] { ' ', '\u3000' }) == -1)
            {
                // IndexOfAny returns -1 only when the name contains neither an ASCII space nor the
                // full-width space U+3000. So "ABC DEF" passes and "ABCDEF" is reported. A single
                // space at the start or end also passes.
                ErrorOut(ew, ErrorID.RE_NAME_NO_SPACE, "氏名にスペースが入力されていません。", "");
            }
        }

        /// <summary>
        /// レコードをチェックする
        /// </summary>
        /// <param name="ew"></param>
        public override void Check(ErrorWriter ew)
        {
            // The base checks run first, so anything they report comes before the name error for
            // the same record.
            base.Check(ew);

            // The name test runs regardless of what the base checks reported, so one record can
            // produce errors of both kinds.
            CheckName(ew);
        }

        /// <summary>
        /// レコード識別情報を取得する
        /// </summary>
        /// <returns></returns>
        public override string GetShikibetsu()
        {
            // The fixed two-character tag matches the length-2 レコード識別情報 field that begins every
            // layout.
            return "RE";
        }

    }

}
