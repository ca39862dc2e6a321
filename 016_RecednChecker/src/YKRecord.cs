/*
 * Represents a YK line. The constructor reads the 審査支払機関 number and the claim month into public
 * read-only fields. Defs picks one of four static nine-column layouts by IsRousai and by the month
 * in AllReceiptsChozai.SeikyuTsuki. The rousai layouts mark the second column as a reserve. From
 * the threshold month on, the layouts hold the claim month as six-character YYYYMM instead of
 * five-character GYYMM. Check adds nothing beyond the base check.
 */
using System;

namespace RecednChecker
{
    public class YKRecord : PelsaliaRecord
    {
        /// <summary>
        /// Nine columns. The contact name is required even though it is not fixed length, and only
        /// the phone number may be left out.
        /// </summary>
        private static readonly FieldDefCollection _defs_cho = new FieldDefCollection(new FieldDef[] {
            new FieldDef("レコード識別情報", FieldType.EISUU, 2, true, Necessary.HISSU),
            new FieldDef("審査支払機関", FieldType.SUUJI, 1, true, Necessary.HISSU),
            new FieldDef("都道府県", FieldType.SUUJI, 2, true, Necessary.HISSU),
            new FieldDef("点数表", FieldType.SUUJI, 1, true, Necessary.HISSU),
            new FieldDef("薬局コード", FieldType.SUUJI, 7, true, Necessary.HISSU),
            new FieldDef("薬局連絡先名称", FieldType.KANJI, 40, false, Necessary.HISSU),
            new FieldDef("請求年月", FieldType.GYYMM, 5, true, Necessary.HISSU),
            new FieldDef("マルチボリューム識別情報", FieldType.SUUJI, 2, true, Necessary.HISSU),
            new FieldDef("電話番号", FieldType.EISUU, 15, false, Necessary.SHOURYAKU_KANOU)
            });

        /// <summary>
        /// Same as _defs_cho except the claim month, which is six characters of type YYYYMM.
        /// </summary>
        private static readonly FieldDefCollection _defs_cho_2020 = new FieldDefCollection(new FieldDef[] {
            new FieldDef("レコード識別情報", FieldType.EISUU, 2, true, Necessary.HISSU),
            new FieldDef("審査支払機関", FieldType.SUUJI, 1, true, Necessary.HISSU),
            new FieldDef("都道府県", FieldType.SUUJI, 2, true, Necessary.HISSU),
            new FieldDef("点数表", FieldType.SUUJI, 1, true, Necessary.HISSU),
            new FieldDef("薬局コード", FieldType.SUUJI, 7, true, Necessary.HISSU),
            new FieldDef("薬局連絡先名称", FieldType.KANJI, 40, false, Necessary.HISSU),
            new FieldDef("請求年月", FieldType.YYYYMM, 6, true, Necessary.HISSU),
            new FieldDef("マルチボリューム識別情報", FieldType.SUUJI, 2, true, Necessary.HISSU),
            new FieldDef("電話番号", FieldType.EISUU, 15, false, Necessary.SHOURYAKU_KANOU)
            });

        /// <summary>
        /// The second column is a reserve marked SHOURYAKU in place of the 審査支払機関 code; the rest
        /// matches _defs_cho.
        /// </summary>
        private static readonly FieldDefCollection _defs_rousai = new FieldDefCollection(new FieldDef[] {
            new FieldDef("レコード識別情報", FieldType.EISUU, 2, true, Necessary.HISSU),
            new FieldDef("予備１", FieldType.SUUJI, 1, false, Necessary.SHOURYAKU),
            new FieldDef("都道府県", FieldType.SUUJI, 2, true, Necessary.HISSU),
            new FieldDef("点数表", FieldType.SUUJI, 1, true, Necessary.HISSU),
            new FieldDef("薬局コード", FieldType.SUUJI, 7, true, Necessary.HISSU),
            new FieldDef("薬局連絡先名称", FieldType.KANJI, 40, false, Necessary.HISSU),
            new FieldDef("請求年月", FieldType.GYYMM, 5, true, Necessary.HISSU),
            new FieldDef("マルチボリューム識別情報", FieldType.SUUJI, 2, true, Necessary.HISSU),
            new FieldDef("電話番号", FieldType.EISUU, 15, false, Necessary.SHOURYAKU_KANOU)
            });

        /// <summary>
        /// Rousai layout with the six-character YYYYMM claim month.
        /// </summary>
        private static readonly FieldDefCollection _defs_rousai_2020 = new FieldDefCollection(new FieldDef[] {
            new FieldDef("レコード識別情報", FieldType.EISUU, 2, true, Necessary.HISSU),
            new FieldDef("予備１", FieldType.SUUJI, 1, false, Necessary.SHOURYAKU),
            new FieldDef("都道府県", FieldType.SUUJI, 2, true, Necessary.HISSU),
            new FieldDef("点数表", FieldType.SUUJI, 1, true, Necessary.HISSU),
            new FieldDef("薬局コード", FieldType.SUUJI, 7, true, Necessary.HISSU),
            new FieldDef("薬局連絡先名称", FieldType.KANJI, 40, false, Necessary.HISSU),
            new FieldDef("請求年月", FieldType.YYYYMM, 6, true, Necessary.HISSU),
            new FieldDef("マルチボリューム識別情報", FieldType.SUUJI, 2, true, Necessary.HISSU),
            new FieldDef("電話番号", FieldType.EISUU, 15, false, Necessary.SHOURYAKU_KANOU)
            });

        /// <summary>
        /// Parsed from the second field; it stays 0 when the line has only one field or the text is
        /// not an integer.
        /// </summary>
        public readonly int ShinsaShiharaiKikan;
        /// <summary>
        /// Parsed from the seventh field. It stays 0 unless the line has at least eight fields and
        /// that field is an integer.
        /// </summary>
        public readonly int SeikyuTsuki;

        /// <summary>
        /// Uses the month in AllReceiptsChozai.SeikyuTsuki, not this record's own SeikyuTsuki
        /// field. With 202005, a non-rousai record gets _defs_cho_2020. With 202004, a non-rousai
        /// record gets _defs_cho, while a rousai record already gets _defs_rousai_2020.
        /// </summary>
        public override FieldDefCollection Defs
        {
            get
            {
                if (IsRousai)
                {
                    if (AllReceiptsChozai.SeikyuTsuki >= 202004)
                    {
                        return YKRecord._defs_rousai_2020;
                    }
                    else
                    {
                        return YKRecord._defs_rousai;
                    }

                }
                else
                {
                    if (AllReceiptsChozai.SeikyuTsuki >= 202005)
                    {
                        return YKRecord._defs_cho_2020;
                    }
                    else
                    {
                        return YKRecord._defs_cho;
                    }
                }

            }
        }

        /// <summary>
        /// Splits the raw line on commas after the base constructor has run; no other fields are
        /// kept here.
        /// </summary>
        internal YKRecord(string line, int lineno)
            : base(line, lineno)
        {
            string[] fields = line.Split(',');
            if (fields.Length > 1)
            {
                int.TryParse(fields[1], out ShinsaShiharaiKikan);
            }
            // For example, "YK,1,13,4,1234567,name,202405,00" has eight fields, so SeikyuTsuki
            // becomes 202405. Dropping the last field leaves it at 0.
            if (fields.Length > 7)
            {
                int.TryParse(fields[6], out SeikyuTsuki);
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
            return "YK";
        }
    }
}
