/*
 * Describes and parses the RR record of a dispensing receipt. Defs gives the field checker one of
 * two column layouts, picked on each access from the global billing month. The constructor
 * separately pulls three numbers straight out of the comma-separated line: the form type, the
 * month of the first dosing day and the claimed points. A column that is present but not an
 * integer sets its value to 0. A missing column leaves Ten at 0 and the other two as the base
 * constructor left them.
 */
using System;

namespace RecednChecker
{
    public class RRRecordChozai : PelsaliaRecord
    {
        /// <summary>
        /// Claimed points from column 13 (請求点数), set only in the constructor and read by the
        /// receipt-level point checks.
        /// </summary>
        public readonly int Ten;

        /// <summary>
        /// Layout whose three date fields are 7-character GYYMMDD. Column positions are the same as
        /// in the 2020 layout, so the indexes read in the constructor hold for both.
        /// </summary>
        private static readonly FieldDefCollection _defs = new FieldDefCollection(new FieldDef[] {
            new FieldDef ("レコード識別情報", FieldType.EISUU, 2, true, Necessary.HISSU),
            new FieldDef ("回数(同一傷病について)", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef ("初回・継続の区分", FieldType.SUUJI, 1, true, Necessary.HISSU),
            new FieldDef ("業務災害、通勤災害の区分", FieldType.SUUJI, 1, true, Necessary.HISSU),
            new FieldDef ("帳票種別", FieldType.SUUJI, 1, true, Necessary.HISSU),
            new FieldDef ("年金証書番号", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef ("労働保険番号", FieldType.SUUJI, 14, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef ("傷病年月日", FieldType.GYYMMDD, 7, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef ("投薬期間－初日", FieldType.GYYMMDD, 7, true, Necessary.HISSU),
            new FieldDef ("投薬期間－末日", FieldType.GYYMMDD, 7, true, Necessary.HISSU),
            new FieldDef ("労働者の氏名（カナ）", FieldType.KANJI, 40, false, Necessary.HISSU),
            new FieldDef ("事業の名称", FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef ("事業場の所在地", FieldType.KANJI, 80, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef ("請求点数", FieldType.SUUJI, 8, false, Necessary.HISSU),
            new FieldDef ("合計額", FieldType.SUUJI, 9, false, Necessary.HISSU),
            new FieldDef ("処方せん受付回数", FieldType.SUUJI, 2, false, Necessary.HISSU)
        });

        // 令和2年対応 YYYYMMDD形式に戻る
        private static readonly FieldDefCollection _defs_2020 = new FieldDefCollection(new FieldDef[] {
            new FieldDef ("レコード識別情報", FieldType.EISUU, 2, true, Necessary.HISSU),
            new FieldDef ("回数(同一傷病について)", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef ("初回・継続の区分", FieldType.SUUJI, 1, true, Necessary.HISSU),
            new FieldDef ("業務災害、通勤災害の区分", FieldType.SUUJI, 1, true, Necessary.HISSU),
            new FieldDef ("帳票種別", FieldType.SUUJI, 1, true, Necessary.HISSU),
            new FieldDef ("年金証書番号", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef ("労働保険番号", FieldType.SUUJI, 14, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef ("傷病年月日", FieldType.YYYYMMDD, 8, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef ("投薬期間－初日", FieldType.YYYYMMDD, 8, true, Necessary.HISSU),
            new FieldDef ("投薬期間－末日", FieldType.YYYYMMDD, 8, true, Necessary.HISSU),
            new FieldDef ("労働者の氏名（カナ）", FieldType.KANJI, 40, false, Necessary.HISSU),
            new FieldDef ("事業の名称", FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef ("事業場の所在地", FieldType.KANJI, 80, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef ("請求点数", FieldType.SUUJI, 8, false, Necessary.HISSU),
            new FieldDef ("合計額", FieldType.SUUJI, 9, false, Necessary.HISSU),
            new FieldDef ("処方せん受付回数", FieldType.SUUJI, 2, false, Necessary.HISSU)
        });

        /// <summary>
        /// Chosen on every access from AllReceiptsChozai.SeikyuTsuki rather than once at
        /// construction. A billing month of 202004 or later gets the 8-digit YYYYMMDD dates, so
        /// 202003 still validates against _defs.
        /// </summary>
        public override FieldDefCollection Defs
        {
            get
            {
                // 令和2年対応
                if (AllReceiptsChozai.SeikyuTsuki >= 202004)
                {
                    return _defs_2020;
                }
                else
                {
                    return _defs;
                }
            }
        }

        internal RRRecordChozai(string line, int lineNo)
            : base(line, lineNo)
        {
            // Columns are counted by a plain comma split, and each index is read only if the split
            // produced that many columns.
            string[] spl = line.Split(',');
            if (spl.Length > 4)
                int.TryParse(spl[4], out PaperId);
            if (spl.Length > 8)
            {
                // Column 8 is the first day of the dosing period, and dividing by 100 drops the
                // day, so 20200415 in the YYYYMMDD layout gives 202004.
                int.TryParse(spl[8], out ShinryoTsuki);
                ShinryoTsuki /= 100;
            }
            if (spl.Length > 13)
                int.TryParse(spl[13], out Ten);
        }

        public override string GetShikibetsu()
        {
            return "RR";
        }
    }
}
