/*
 * Parses an SN line's payer type, confirmation category and 枝番 from fixed positions and supplies
 * its single column layout. Check adds nothing beyond the base checks, and SNRecordChozai reuses
 * everything unchanged.
 */
using System;

namespace RecednChecker
{
	public class SNRecord : PelsaliaRecord
	{
		public readonly int Shubetsu;
		public readonly int KakuninKubun;

		readonly string Edaban;

		public override FieldDefCollection Defs
		{
			get
			{
				return _defs;
			}
		}

		private readonly FieldDefCollection _defs = new FieldDefCollection
		(
			new FieldDef("レコード識別情報", FieldType.EISUU, 2, true, Necessary.HISSU),
			new FieldDef("負担者種別", FieldType.SUUJI, 1, true, Necessary.HISSU),
			new FieldDef("確認区分", FieldType.SUUJI, 2, true, Necessary.HISSU),
			new FieldDef("保険者番号等(資格確認)", FieldType.EISUU, 8, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("被保険者証(手帳)等の記号(資格確認)", FieldType.EISUU | FieldType.KANJI, 38, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("被保険者証(手帳)等の番号(資格確認)", FieldType.EISUU | FieldType.KANJI, 38, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("枝番", FieldType.EISUU, 2, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("受給者番号", FieldType.SUUJI, 7, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("予備", FieldType.SUUJI, 1, false, Necessary.SHOURYAKU_KANOU)
		);

		internal SNRecord(string line, int lineNo)
			: base(line, lineNo)
		{
			var s = line.Split(new char[] { ',' });
			if (s.Length > 1) int.TryParse(s[1], out Shubetsu);
			if (s.Length > 2) int.TryParse(s[2], out KakuninKubun);
			// 枝番 is at position 6, but it is read only when the line has more than seven fields;
			// otherwise Edaban stays null.
			if (s.Length > 7) Edaban=s[6];
		}

		public override void Check(ErrorWriter ew)
		{
			base.Check(ew);
		}

		public override string GetShikibetsu()
		{
			return "SN";
		}
	}

	public class SNRecordChozai : SNRecord
	{
		internal SNRecordChozai(string line, int lineNo)
			: base(line, lineNo)
		{
		}
	}
}
