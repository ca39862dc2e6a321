/*
 * Defines the Necessary levels used in field definitions and the record type for SY lines.
 * SYRecord reads no fields itself and adds nothing to the base check. It picks one of four field
 * layouts by IsRousai and by the claim month in AllReceiptsIka.SeikyuTsuki.
 */
namespace RecednChecker
{
    /// <summary>
    /// Fourth argument of each FieldDef. In the layouts shown, reserve columns use SHOURYAKU and
    /// optional codes or text use SHOURYAKU_KANOU.
    /// </summary>
    public enum Necessary
    {
        HISSU,
        SHOURYAKU,
        SHOURYAKU_KANOU,
        HISSU_NYUIN
    }

    /// <summary>
    /// 傷病名情報レコードチェック
    /// </summary>
    public class SYRecord: PelsaliaRecord
    {
        /// <summary>
        /// These are instance fields, unlike the static layouts in SHRecord and YKRecord, so every
        /// SYRecord builds its own four collections.
        /// </summary>
        private readonly FieldDefCollection _defs_ika = new FieldDefCollection(new FieldDef[] {
            new FieldDef("レコード識別情報", FieldType.EISUU, 2, true, Necessary.HISSU),
            new FieldDef("傷病名コード", FieldType.SUUJI, 7, true, Necessary.HISSU),
            new FieldDef("診療開始日", FieldType.GYYMMDD, 7, true, Necessary.HISSU),
            new FieldDef("転記区分", FieldType.SUUJI, 1, true, Necessary.HISSU),
            new FieldDef("修飾語コード", FieldType.EISUU, 80, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("傷病名称", FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("主傷病", FieldType.SUUJI, 2, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("補足コメント", FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU)
            });

        /// <summary>
        /// Differs from _defs_ika only in the start date, which is eight-character YYYYMMDD instead
        /// of seven-character GYYMMDD.
        /// </summary>
        private readonly FieldDefCollection _defs_ika_2020 = new FieldDefCollection(new FieldDef[] {
            new FieldDef("レコード識別情報", FieldType.EISUU, 2, true, Necessary.HISSU),
            new FieldDef("傷病名コード", FieldType.SUUJI, 7, true, Necessary.HISSU),
            new FieldDef("診療開始日", FieldType.YYYYMMDD, 8, true, Necessary.HISSU),
            new FieldDef("転記区分", FieldType.SUUJI, 1, true, Necessary.HISSU),
            new FieldDef("修飾語コード", FieldType.EISUU, 80, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("傷病名称", FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("主傷病", FieldType.SUUJI, 2, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("補足コメント", FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU)
            });


        /// <summary>
        /// The fourth column is a reserve marked SHOURYAKU in place of 転記区分, and the start date
        /// keeps the GYYMMDD form.
        /// </summary>
        private readonly FieldDefCollection _defs_rousai = new FieldDefCollection(new FieldDef[] {
            new FieldDef("レコード識別情報", FieldType.EISUU, 2, true, Necessary.HISSU),
            new FieldDef("傷病名コード", FieldType.SUUJI, 7, true, Necessary.HISSU),
            new FieldDef("診療開始日", FieldType.GYYMMDD, 7, true, Necessary.HISSU),
            new FieldDef("予備１", FieldType.SUUJI, 1, false, Necessary.SHOURYAKU),
            new FieldDef("修飾語コード", FieldType.EISUU, 80, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("傷病名称", FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("主傷病", FieldType.SUUJI, 2, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("補足コメント", FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU)
            });

        /// <summary>
        /// Rousai layout with the eight-character YYYYMMDD start date.
        /// </summary>
        private readonly FieldDefCollection _defs_rousai_2020 = new FieldDefCollection(new FieldDef[] {
            new FieldDef("レコード識別情報", FieldType.EISUU, 2, true, Necessary.HISSU),
            new FieldDef("傷病名コード", FieldType.SUUJI, 7, true, Necessary.HISSU),
            new FieldDef("診療開始日", FieldType.YYYYMMDD, 8, true, Necessary.HISSU),
            new FieldDef("予備１", FieldType.SUUJI, 1, false, Necessary.SHOURYAKU),
            new FieldDef("修飾語コード", FieldType.EISUU, 80, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("傷病名称", FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("主傷病", FieldType.SUUJI, 2, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("補足コメント", FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU)
            });



        /// <summary>
        /// Passes the line and its number to the base constructor; no fields are read here.
        /// </summary>
        internal SYRecord(string line, int lineNo)
            : base(line,lineNo)
        {
        }

        /// <summary>
        /// The two thresholds differ by one month: rousai switches at 202004 and others at 202005.
        /// For example, with SeikyuTsuki 202004 a rousai record gets _defs_rousai_2020, while a
        /// non-rousai record still gets the GYYMMDD layout _defs_ika.
        /// </summary>
        public override FieldDefCollection Defs
        {
            get
            {
                if (IsRousai)
                {
                    if (AllReceiptsIka.SeikyuTsuki >= 202004)
                    {
                        return _defs_rousai_2020;
                    }
                    else
                    {
                        return _defs_rousai;
                    }
                }
                else
                {
                    if (AllReceiptsIka.SeikyuTsuki >= 202005)
                    {
                        return _defs_ika_2020;
                    }
                    else
                    {
                        return _defs_ika;
                    }
                }                    

            }
        }

        /// <summary>
        /// Adds nothing beyond the base check.
        /// </summary>
        public override void Check(ErrorWriter ew)
        {
            base.Check(ew);
        }

        public override string GetShikibetsu()
        {
            return "SY";
        }
    }
}
