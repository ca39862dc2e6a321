/*
 * Parses an RR line, taking the form type, treatment month, subtotal points and subtotal amount
 * from fixed comma-separated positions, and supplies the column layout used for its field checks.
 * The layout depends on the global AllReceiptsIka.SeikyuTsuki, not on anything in this line. The
 * two layouts differ only in their three date columns: seven-digit GYYMMDD below 202004, and
 * eight-digit YYYYMMDD from 202004 on.
 */
using System;

namespace RecednChecker
{
	public class RRRecord : PelsaliaRecord
	{
		/// <summary>
		/// Read from position 16, 小計点数; it is 0 if the field is missing or unparsable.
		/// </summary>
		public readonly int Ten;
		/// <summary>
		/// Read from position 18, 小計金額（ロ）; it is 0 if the field is missing or unparsable.
		/// </summary>
		public readonly int Kingaku;

		public override FieldDefCollection Defs
		{
			get
			{
				// This is evaluated on every read, so the layout follows
				// AllReceiptsIka.SeikyuTsuki as it stands at that moment.
				if (AllReceiptsIka.SeikyuTsuki >= 202004)
				{
					return _defs_2020;
				}
				else
				{
					return _defs;
				}
			}
		}

		private readonly FieldDefCollection _defs = new FieldDefCollection
		(
			new FieldDef("レコード識別情報", FieldType.EISUU, 2, true, Necessary.HISSU),
			new FieldDef("回数(同一傷病について)", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("業務災害、通勤災害の区分", FieldType.SUUJI, 1, true, Necessary.HISSU),
			new FieldDef("帳票種別", FieldType.SUUJI, 1, true, Necessary.HISSU),
			new FieldDef("年金証書番号", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("労働保険番号", FieldType.SUUJI, 14, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("傷病年月日", FieldType.GYYMMDD, 7, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("新継再別", FieldType.SUUJI, 1, true, Necessary.HISSU),
			new FieldDef("転記事由", FieldType.SUUJI, 1, true, Necessary.HISSU),
			new FieldDef("療養期間－初日", FieldType.GYYMMDD, 7, true, Necessary.HISSU),
			new FieldDef("療養期間－末日", FieldType.GYYMMDD, 7, true, Necessary.HISSU),
			new FieldDef("診療実日数", FieldType.SUUJI, 3, false, Necessary.HISSU),
			new FieldDef("労働者の氏名（カナ）", FieldType.KANJI, 40, false, Necessary.HISSU),
			new FieldDef("事業の名称", FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("事業場の所在地", FieldType.KANJI, 80, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("傷病の経過", FieldType.KANJI, 100, false, Necessary.HISSU),
			new FieldDef("小計点数", FieldType.SUUJI, 8, false, Necessary.HISSU),
			new FieldDef("小計点数金額換算（イ）", FieldType.SUUJI, 9, false, Necessary.HISSU),
			new FieldDef("小計金額（ロ）", FieldType.SUUJI, 9, false, Necessary.HISSU),
			new FieldDef("食事療養合計回数", FieldType.SUUJI, 2, false, Necessary.HISSU_NYUIN),
			new FieldDef("食事療養合計金額", FieldType.SUUJI, 8, false, Necessary.HISSU_NYUIN),
			new FieldDef("合計額（イ）＋（ロ）＋（ハ）", FieldType.SUUJI, 9, false, Necessary.HISSU)
		);

		private readonly FieldDefCollection _defs_2020 = new FieldDefCollection
		(
			new FieldDef("レコード識別情報", FieldType.EISUU, 2, true, Necessary.HISSU),
			new FieldDef("回数(同一傷病について)", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("業務災害、通勤災害の区分", FieldType.SUUJI, 1, true, Necessary.HISSU),
			new FieldDef("帳票種別", FieldType.SUUJI, 1, true, Necessary.HISSU),
			new FieldDef("年金証書番号", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("労働保険番号", FieldType.SUUJI, 14, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("傷病年月日", FieldType.YYYYMMDD, 8, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("新継再別", FieldType.SUUJI, 1, true, Necessary.HISSU),
			new FieldDef("転記事由", FieldType.SUUJI, 1, true, Necessary.HISSU),
			new FieldDef("療養期間－初日", FieldType.YYYYMMDD, 8, true, Necessary.HISSU),
			new FieldDef("療養期間－末日", FieldType.YYYYMMDD, 8, true, Necessary.HISSU),
			new FieldDef("診療実日数", FieldType.SUUJI, 3, false, Necessary.HISSU),
			new FieldDef("労働者の氏名（カナ）", FieldType.KANJI, 40, false, Necessary.HISSU),
			new FieldDef("事業の名称", FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("事業場の所在地", FieldType.KANJI, 80, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("傷病の経過", FieldType.KANJI, 100, false, Necessary.HISSU),
			new FieldDef("小計点数", FieldType.SUUJI, 8, false, Necessary.HISSU),
			new FieldDef("小計点数金額換算（イ）", FieldType.SUUJI, 9, false, Necessary.HISSU),
			new FieldDef("小計金額（ロ）", FieldType.SUUJI, 9, false, Necessary.HISSU),
			new FieldDef("食事療養合計回数", FieldType.SUUJI, 2, false, Necessary.HISSU_NYUIN),
			new FieldDef("食事療養合計金額", FieldType.SUUJI, 8, false, Necessary.HISSU_NYUIN),
			new FieldDef("合計額（イ）＋（ロ）＋（ハ）", FieldType.SUUJI, 9, false, Necessary.HISSU)
		);

		internal RRRecord(string line, int lineNo)
			: base(line, lineNo)
		{
			var s = line.Split(new char[] { ',' });
			// Position 3 is 帳票種別 in both layouts.
			if (s.Length > 3) int.TryParse(s[3], out this.PaperId);
			if (s.Length > 10)
			{
				// Position 10 is 療養期間－末日, and integer division by 100 drops its last two digits,
				// so 12345678 becomes 123456. An unparsable field gives 0, and a line with ten or
				// fewer fields keeps whatever value the base constructor left.
				int.TryParse(s[10], out this.ShinryoTsuki);
				this.ShinryoTsuki /= 100;
			}

			if (s.Length > 16) int.TryParse(s[16], out Ten);
			if (s.Length > 18) int.TryParse(s[18], out Kingaku);
		}

		public override string GetShikibetsu()
		{
			return "RR";
		}
	}
}
