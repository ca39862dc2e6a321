/*
 * Describes the column layout of one dispensing-type HO record so that it can be checked: the
 * constructor passes the raw line and its line number up to HORecord, and the Defs override
 * supplies the fourteen field definitions below.
 */
namespace RecednChecker
{
    /// <summary>
    /// 調剤用
    /// </summary>
    public class HORecordChozai : HORecord
    {
				/// <summary>
				/// Each entry gives a field name, the allowed character types, a maximum length, a
				/// flag, and whether the field is required, may be omitted or is omitted; both 予備
				/// entries are of the omitted kind.
				/// </summary>
				private readonly FieldDefCollection _defs = new FieldDefCollection(
					 new FieldDef("レコード識別情報", FieldType.EISUU, 2, true, Necessary.HISSU)
					, new FieldDef("保険者番号", FieldType.EISUU, 8, true, Necessary.HISSU)
					, new FieldDef("被保険者証(手帳)の記号", FieldType.EISUU | FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU)
					, new FieldDef("被保険者証(手帳)の番号", FieldType.EISUU | FieldType.KANJI, 40, false, Necessary.HISSU)
					, new FieldDef("処方せん受付回数", FieldType.SUUJI, 2, false, Necessary.HISSU)
					, new FieldDef("合計点数", FieldType.SUUJI, 8, false, Necessary.HISSU)
					, new FieldDef("予備", FieldType.SUUJI, 5, false, Necessary.SHOURYAKU)
					, new FieldDef("職務上の事由", FieldType.SUUJI, 1, false, Necessary.SHOURYAKU_KANOU)
					, new FieldDef("証明書番号", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU)
					, new FieldDef("一部負担金", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU)
					, new FieldDef("予備", FieldType.SUUJI, 1, false, Necessary.SHOURYAKU)
					, new FieldDef("減免区分", FieldType.SUUJI, 1, false, Necessary.SHOURYAKU_KANOU)
					, new FieldDef("減額割合", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU)
					, new FieldDef("減額金額", FieldType.SUUJI, 6, false, Necessary.SHOURYAKU_KANOU)
				);

			
				internal HORecordChozai(string line, int lineNo) : base(line, lineNo)
        {
        }

				/// <summary>
				/// 各レコードクラスが持つ定義情報
				/// </summary>
				public override FieldDefCollection Defs
				{
					get { return _defs; }
				}
    }
}
