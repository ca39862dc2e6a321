/*
 * Represents one comma-separated RE line of a dispensing receipt file: it supplies the field
 * layout used to check the line and copies a few values out of the raw text. Defs picks one of
 * four 41-slot layouts from two inputs, IsRousai and the numeric month in
 * AllReceiptsChozai.SeikyuTsuki, and it reads both again on every access. The constructor does its
 * own split and copies fields by fixed position into members of this class and of RERecord. A
 * short line simply leaves the unread members at their defaults. All four layouts keep the same
 * slot order and count, so the positional reads land on the same slots whichever layout Defs
 * returns.
 */
using System;

namespace RecednChecker
{
    /// <summary>
    /// RE record for a dispensing receipt. It adds the facility name and address from the line,
    /// keeps a private integer copy of the birth-date slot, and exposes the layout that matches the
    /// record kind and billing month.
    /// </summary>
    public class RERecordChozai : RERecord
    {
        /// <summary>
        /// Raw text of slot 12, which all four layouts label as the facility name (KANJI, 40). It
        /// stays null when the line has 12 or fewer comma-separated fields.
        /// </summary>
        private string iryoukikanMeisho;
        /// <summary>
        /// Read-only view of the value copied in the constructor; nothing in this class changes it
        /// afterwards.
        /// </summary>
        public string IryoukikanMeisho
        {
            get { return iryoukikanMeisho; }
        }
        /// <summary>
        /// Raw text of slot 13, labelled as the facility address (KANJI, 80) in every layout. It
        /// stays null when the line has 13 or fewer fields.
        /// </summary>
        private string iryoukikanJusho;
        /// <summary>
        /// Read-only view of the value copied in the constructor.
        /// </summary>
        public string IryoukikanJusho
        {
            get { return iryoukikanJusho; }
        }

        /// <summary>
        /// Digits of slot 6 (生年月日) held as an int, so the 7-character form and the 8-character form
        /// give numbers of different size. It is 0 when the slot is missing or is not an integer.
        /// No member of this class exposes it.
        /// </summary>
        private int seinenGappi;

        /// <summary>
        /// Rousai layout used before the cut-over month. Slots 2, 3, 7, 8, 36 and 40 are reserve
        /// fields marked SHOURYAKU, and dates are 5-character GYYMM or 7-character GYYMMDD. This is
        /// an instance field, so each record builds its own collection.
        /// </summary>
        readonly FieldDefCollection _defs_rousai = new FieldDefCollection(new[]
            {
                new FieldDef("レコード識別情報", FieldType.EISUU, 2, true, Necessary.HISSU),
                new FieldDef("レセプト番号", FieldType.SUUJI, 6, false, Necessary.HISSU),
                new FieldDef("予備１", FieldType.SUUJI, 4, false, Necessary.SHOURYAKU),
                new FieldDef("予備２", FieldType.GYYMM, 5, false, Necessary.SHOURYAKU),
                new FieldDef("労働者の氏名", FieldType.EISUU|FieldType.KANJI, 40, false, Necessary.HISSU),
                new FieldDef("男女区分", FieldType.SUUJI, 1,true, Necessary.HISSU),
                new FieldDef("生年月日", FieldType.GYYMMDD, 7, true, Necessary.HISSU),
                new FieldDef("予備３", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU),
                new FieldDef("予備４", FieldType.EISUU, 10, false, Necessary.SHOURYAKU),
                new FieldDef("医療機関名称・所在地 コード 都道府県", FieldType.SUUJI,2, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("医療機関名称・所在地 コード 点数表", FieldType.SUUJI,1, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("医療機関名称・所在地 コード 医療機関", FieldType.SUUJI,7, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("医療機関名称・所在地 名称", FieldType.KANJI,40, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("医療機関名称・所在地 所在地", FieldType.KANJI,80, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("保険医師氏名 氏名１", FieldType.EISUU|FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("保険医師氏名 氏名２", FieldType.EISUU|FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("保険医師氏名 氏名３", FieldType.EISUU|FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("保険医師氏名 氏名４", FieldType.EISUU|FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("保険医師氏名 氏名５", FieldType.EISUU|FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("保険医師氏名 氏名６", FieldType.EISUU|FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("保険医師氏名 氏名７", FieldType.EISUU|FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("保険医師氏名 氏名８", FieldType.EISUU|FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("保険医師氏名 氏名９", FieldType.EISUU|FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("保険医師氏名 氏名１０", FieldType.EISUU|FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("保険医師氏名 氏名１１", FieldType.EISUU|FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("保険医師氏名 氏名１２", FieldType.EISUU|FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("保険医師氏名 氏名１３", FieldType.EISUU|FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("保険医師氏名 氏名１４", FieldType.EISUU|FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("保険医師氏名 氏名１５", FieldType.EISUU|FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("保険医師氏名 氏名１６", FieldType.EISUU|FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("保険医師氏名 氏名１７", FieldType.EISUU|FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("保険医師氏名 氏名１８", FieldType.EISUU|FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("保険医師氏名 氏名１９", FieldType.EISUU|FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("保険医師氏名 氏名２０", FieldType.EISUU|FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("麻薬免許番号", FieldType.KANJI,40, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("調剤録番号等", FieldType.EISUU,20, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("予備５", FieldType.SUUJI, 1, false, Necessary.SHOURYAKU),
                new FieldDef("電算処理受付番号", FieldType.SUUJI,30, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("記録条件仕様年月情報", FieldType.GYYMM,5, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("請求情報", FieldType.EISUU|FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("予備６",FieldType.SUUJI,1, false, Necessary.SHOURYAKU)
            });

        /// <summary>
        /// Rousai layout from the cut-over month on. It matches _defs_rousai slot for slot except
        /// that 予備２, 生年月日 and 記録条件仕様年月情報 widen to YYYYMM (6) and YYYYMMDD (8). Indexes therefore do
        /// not shift between the two.
        /// </summary>
        readonly FieldDefCollection _defs_rousai_2020 = new FieldDefCollection(new[]
            {
                new FieldDef("レコード識別情報", FieldType.EISUU, 2, true, Necessary.HISSU),
                new FieldDef("レセプト番号", FieldType.SUUJI, 6, false, Necessary.HISSU),
                new FieldDef("予備１", FieldType.SUUJI, 4, false, Necessary.SHOURYAKU),
                new FieldDef("予備２", FieldType.YYYYMM, 6, false, Necessary.SHOURYAKU),
                new FieldDef("労働者の氏名", FieldType.EISUU|FieldType.KANJI, 40, false, Necessary.HISSU),
                new FieldDef("男女区分", FieldType.SUUJI, 1,true, Necessary.HISSU),
                new FieldDef("生年月日", FieldType.YYYYMMDD, 8, true, Necessary.HISSU),
                new FieldDef("予備３", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU),
                new FieldDef("予備４", FieldType.EISUU, 10, false, Necessary.SHOURYAKU),
                new FieldDef("医療機関名称・所在地 コード 都道府県", FieldType.SUUJI,2, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("医療機関名称・所在地 コード 点数表", FieldType.SUUJI,1, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("医療機関名称・所在地 コード 医療機関", FieldType.SUUJI,7, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("医療機関名称・所在地 名称", FieldType.KANJI,40, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("医療機関名称・所在地 所在地", FieldType.KANJI,80, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("保険医師氏名 氏名１", FieldType.EISUU|FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("保険医師氏名 氏名２", FieldType.EISUU|FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("保険医師氏名 氏名３", FieldType.EISUU|FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("保険医師氏名 氏名４", FieldType.EISUU|FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("保険医師氏名 氏名５", FieldType.EISUU|FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("保険医師氏名 氏名６", FieldType.EISUU|FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("保険医師氏名 氏名７", FieldType.EISUU|FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("保険医師氏名 氏名８", FieldType.EISUU|FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("保険医師氏名 氏名９", FieldType.EISUU|FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("保険医師氏名 氏名１０", FieldType.EISUU|FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("保険医師氏名 氏名１１", FieldType.EISUU|FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("保険医師氏名 氏名１２", FieldType.EISUU|FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("保険医師氏名 氏名１３", FieldType.EISUU|FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("保険医師氏名 氏名１４", FieldType.EISUU|FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("保険医師氏名 氏名１５", FieldType.EISUU|FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("保険医師氏名 氏名１６", FieldType.EISUU|FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("保険医師氏名 氏名１７", FieldType.EISUU|FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("保険医師氏名 氏名１８", FieldType.EISUU|FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("保険医師氏名 氏名１９", FieldType.EISUU|FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("保険医師氏名 氏名２０", FieldType.EISUU|FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("麻薬免許番号", FieldType.KANJI,40, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("調剤録番号等", FieldType.EISUU,20, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("予備５", FieldType.SUUJI, 1, false, Necessary.SHOURYAKU),
                new FieldDef("電算処理受付番号", FieldType.SUUJI,30, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("記録条件仕様年月情報", FieldType.YYYYMM,6, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("請求情報", FieldType.EISUU|FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("予備６",FieldType.SUUJI,1, false, Necessary.SHOURYAKU)
            });

        /// <summary>
        /// Non-rousai dispensing layout before the cut-over month. It is static and shared by every
        /// record. Unlike the rousai tables, slots 2 and 3 hold レセプト種別 and 調剤年月 as HISSU fields
        /// with the true flag, slot 37 is 検索番号, and slot 40 is 一部負担金区分.
        /// </summary>
        readonly static FieldDefCollection _defs_cho = new FieldDefCollection(new[]
            {
                new FieldDef("レコード識別情報", FieldType.EISUU, 2, true, Necessary.HISSU),
                new FieldDef("レセプト番号", FieldType.SUUJI, 6, false, Necessary.HISSU),
                new FieldDef("レセプト種別", FieldType.SUUJI, 4, true, Necessary.HISSU),
                new FieldDef("調剤年月", FieldType.GYYMM, 5, true, Necessary.HISSU),
                new FieldDef("氏名", FieldType.EISUU|FieldType.KANJI, 40, false, Necessary.HISSU),
                new FieldDef("男女区分",FieldType.SUUJI,1,true, Necessary.HISSU),
                new FieldDef("生年月日",FieldType.GYYMMDD, 7, true, Necessary.HISSU),
                new FieldDef("給付割合",FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("レセプト特記事項",FieldType.EISUU,10, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("医療機関名称・所在地 コード 都道府県",FieldType.SUUJI,2, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("医療機関名称・所在地 コード 点数表",FieldType.SUUJI,1, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("医療機関名称・所在地 コード 医療機関",FieldType.SUUJI,7, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("医療機関名称・所在地 名称",FieldType.KANJI,40, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("医療機関名称・所在地 所在地",FieldType.KANJI,80, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("保険医師氏名 氏名１", FieldType.EISUU|FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("保険医師氏名 氏名２", FieldType.EISUU|FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("保険医師氏名 氏名３", FieldType.EISUU|FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("保険医師氏名 氏名４", FieldType.EISUU|FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("保険医師氏名 氏名５", FieldType.EISUU|FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("保険医師氏名 氏名６", FieldType.EISUU|FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("保険医師氏名 氏名７", FieldType.EISUU|FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("保険医師氏名 氏名８", FieldType.EISUU|FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("保険医師氏名 氏名９", FieldType.EISUU|FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("保険医師氏名 氏名１０", FieldType.EISUU|FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("保険医師氏名 氏名１１", FieldType.EISUU|FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("保険医師氏名 氏名１２", FieldType.EISUU|FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("保険医師氏名 氏名１３", FieldType.EISUU|FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("保険医師氏名 氏名１４", FieldType.EISUU|FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("保険医師氏名 氏名１５", FieldType.EISUU|FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("保険医師氏名 氏名１６", FieldType.EISUU|FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("保険医師氏名 氏名１７", FieldType.EISUU|FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("保険医師氏名 氏名１８", FieldType.EISUU|FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("保険医師氏名 氏名１９", FieldType.EISUU|FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("保険医師氏名 氏名２０", FieldType.EISUU|FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("麻薬免許番号", FieldType.KANJI,40, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("調剤録番号等", FieldType.EISUU,20, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("予備", FieldType.SUUJI, 1, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("検索番号", FieldType.SUUJI,30, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("記録条件仕様年月情報", FieldType.GYYMM,5, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("請求情報", FieldType.EISUU|FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("一部負担金区分",FieldType.SUUJI,1, false, Necessary.SHOURYAKU_KANOU)
            });

        /// <summary>
        /// Non-rousai layout from the cut-over month on. It is identical to _defs_cho except that
        /// 調剤年月 and 記録条件仕様年月情報 become YYYYMM (6) and 生年月日 becomes YYYYMMDD (8).
        /// </summary>
        readonly static FieldDefCollection _defs_cho_2020 = new FieldDefCollection(new[]
            {
                new FieldDef("レコード識別情報", FieldType.EISUU, 2, true, Necessary.HISSU),
                new FieldDef("レセプト番号", FieldType.SUUJI, 6, false, Necessary.HISSU),
                new FieldDef("レセプト種別", FieldType.SUUJI, 4, true, Necessary.HISSU),
                new FieldDef("調剤年月", FieldType.YYYYMM, 6, true, Necessary.HISSU),
                new FieldDef("氏名", FieldType.EISUU|FieldType.KANJI, 40, false, Necessary.HISSU),
                new FieldDef("男女区分",FieldType.SUUJI,1,true, Necessary.HISSU),
                new FieldDef("生年月日",FieldType.YYYYMMDD, 8, true, Necessary.HISSU),
                new FieldDef("給付割合",FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("レセプト特記事項",FieldType.EISUU,10, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("医療機関名称・所在地 コード 都道府県",FieldType.SUUJI,2, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("医療機関名称・所在地 コード 点数表",FieldType.SUUJI,1, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("医療機関名称・所在地 コード 医療機関",FieldType.SUUJI,7, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("医療機関名称・所在地 名称",FieldType.KANJI,40, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("医療機関名称・所在地 所在地",FieldType.KANJI,80, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("保険医師氏名 氏名１", FieldType.EISUU|FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("保険医師氏名 氏名２", FieldType.EISUU|FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("保険医師氏名 氏名３", FieldType.EISUU|FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("保険医師氏名 氏名４", FieldType.EISUU|FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("保険医師氏名 氏名５", FieldType.EISUU|FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("保険医師氏名 氏名６", FieldType.EISUU|FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("保険医師氏名 氏名７", FieldType.EISUU|FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("保険医師氏名 氏名８", FieldType.EISUU|FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("保険医師氏名 氏名９", FieldType.EISUU|FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("保険医師氏名 氏名１０", FieldType.EISUU|FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("保険医師氏名 氏名１１", FieldType.EISUU|FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("保険医師氏名 氏名１２", FieldType.EISUU|FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("保険医師氏名 氏名１３", FieldType.EISUU|FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("保険医師氏名 氏名１４", FieldType.EISUU|FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("保険医師氏名 氏名１５", FieldType.EISUU|FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("保険医師氏名 氏名１６", FieldType.EISUU|FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("保険医師氏名 氏名１７", FieldType.EISUU|FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("保険医師氏名 氏名１８", FieldType.EISUU|FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("保険医師氏名 氏名１９", FieldType.EISUU|FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("保険医師氏名 氏名２０", FieldType.EISUU|FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("麻薬免許番号", FieldType.KANJI,40, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("調剤録番号等", FieldType.EISUU,20, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("予備", FieldType.SUUJI, 1, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("検索番号", FieldType.SUUJI,30, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("記録条件仕様年月情報", FieldType.YYYYMM,6, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("請求情報", FieldType.EISUU|FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
                new FieldDef("一部負担金区分",FieldType.SUUJI,1, false, Necessary.SHOURYAKU_KANOU)
            });

        /// <summary>
        /// Chooses the layout on each read rather than once in the constructor, so the result
        /// follows whatever IsRousai and SeikyuTsuki hold at that moment.
        /// </summary>
        public override FieldDefCollection Defs
        {
            get
            {
                // Rousai and non-rousai records switch to the wider date layouts at different
                // months, so the kind is tested first.
                if (IsRousai)
                {
                    // SeikyuTsuki compares as a plain yyyymm integer: 202003 is below 202004 and
                    // selects _defs_rousai, while 202004 or any later value selects
                    // _defs_rousai_2020.
                    if (AllReceiptsChozai.SeikyuTsuki < 202004) return _defs_rousai;
                    return _defs_rousai_2020;
                }
                else
                {
                    // The non-rousai cut-over is one month later. A SeikyuTsuki of 202004 still
                    // selects _defs_cho, while 202005 selects _defs_cho_2020, so in that one month
                    // the two record kinds are checked with different date widths.
                    if (AllReceiptsChozai.SeikyuTsuki < 202005) return _defs_cho;
                    return _defs_cho_2020;
                }
            }
        }

        /// <summary>
        /// The base constructor runs first with the same line and line number. The body then fills
        /// in the members that are read by position.
        /// </summary>
        internal RERecordChozai(string line, int lineNo) : base(line, lineNo)
        {
            // Splits on every comma with no quote handling, so each index below counts commas from
            // the start of the line. Index 0 is the two-character identifier.
            var fs = line.Split(',');
            // Each length guard makes sure the index exists before it is read. For example, a line
            // of 5 fields sets PaperId, ShinryoTsuki and Pname and leaves everything else
            // untouched.
            if (fs.Length > 2)
            {
                // Slot 2 is レセプト種別 in the non-rousai layouts and 予備１ in the rousai ones.
                // int.TryParse writes 0 when the text is empty or not an integer, so a present but
                // blank slot resets PaperId to 0.
                int.TryParse(fs[2], out PaperId);
            }

            if (fs.Length > 3)
            {
                // Slot 3 is 調剤年月 (5 or 6 digits) for non-rousai records and 予備２ for rousai ones.
                // Its digits are kept as an int, so a 6-digit yyyymm string becomes the same
                // 6-digit number, and blank or non-numeric text gives 0.
                int.TryParse(fs[3], out ShinryoTsuki);
            }

            if (fs.Length > 4)
            {
                // Slot 4 is the patient or worker name field. It is copied as raw text, with any
                // padding or spaces kept.
                Pname = fs[4];
            }

            if (fs.Length > 6)
            {
                // Slot 6 (生年月日) is parsed like the other numeric slots, so blank or non-numeric
                // text gives 0.
                int.TryParse(fs[6], out seinenGappi);
            }

            if (fs.Length > 12)
            {
                // Slot 12 comes after the 9 to 11 facility code slots, which this constructor does
                // not read.
                iryoukikanMeisho = fs[12];
            }

            if (fs.Length > 13)
            {
                // Slot 13 is the 80-character address field that follows the name.
                iryoukikanJusho = fs[13];
            }

            // Slot 35 is the last field read. Slots 14 to 33 hold the twenty 保険医師氏名 entries and
            // slot 34 is 麻薬免許番号, none of which are copied here.
            if (fs.Length > 35)
            {
                // Slot 35 is 調剤録番号等, a 20-character EISUU field parsed into _pidnum as an int.
                // Text that is not all digits, or a number above 2147483647 (ten or more digits in
                // most cases), leaves _pidnum at 0.
                int.TryParse(fs[35], out this._pidnum);
            }
        }

        /// <summary>
        /// Returns the fixed code "RE", which matches the two-character identifier defined in slot
        /// 0 of every layout. It does not look at the parsed line.
        /// </summary>
        public override string GetShikibetsu()
        {
            return "RE";
        }
    }
}
