/*
 * Parses one comma-separated IY line into drug-usage fields and checks the drug against the master
 * data for its treatment month. The constructor fills the fields from fixed positions. Check then
 * looks up the drug master, first through the DBF lookup and then in the month's master, and stops
 * at the first failure: unknown code, discontinued before a billed day, or a usage amount that
 * does not match the drug's amount type. Once Check has found the master, every ErrorOut message
 * starts with the code and drug name. Defs depends on IsRousai and on SeikyuTsuki, which callers
 * set after construction.
 */
using System;
using RecednChecker.Master;

namespace RecednChecker
{
	public class IYRecord : ITekiyoRecord
	{
		int shinryoShikibetsu;
		int seikyuTsuki;
		int seinenGappi;

		readonly FutanHoken _FutanKubun;

		int dencd;
		int ten;
		int kaisuu;
		/// <summary>
		/// One slot per day of the month, with index 0 for day 1; a non-zero value means the drug
		/// was billed that day. The array stays all zero unless the line has more than 43 fields.
		/// </summary>
		int[] santeibi = new int[31];

		double Shiyouryou;

		/// <summary>
		/// Stays null until Check (or CheckHaishibiInRec) looks up the drug; ErrorOut adds the
		/// code-and-name prefix only when it is set.
		/// </summary>
		private RecednChecker.Master.RecordIyakuhin master = null;

		public override FieldDefCollection Defs
		{
			get
			{
				// Rousai lines use the layout that has a reserved column in place of 負担区分.
				// Otherwise a SeikyuTsuki up to 42404 selects _defs_ika_201004 and any larger
				// value selects _defs_ika_201204; seikyuTsuki is 0 until set, so an unset record
				// gets the 201004 layout.
				if (IsRousai) return _defs_rousai;
				else return (seikyuTsuki <= 42404) ? _defs_ika_201004 : _defs_ika_201204;
			}
		}

		public override FutanHoken FutanKubun
		{
			get
			{
				return _FutanKubun;
			}
		}

		/// <summary>
		/// Column order matches the positions the constructor reads: 0 identifier, 1 診療識別, 2 負担区分,
		/// 3 drug code, 4 usage, 5 points, 6 count, 7 to 12 three comment pairs, 13 to 43 days 1 to
		/// 31. 回数 is HISSU here, unlike in _defs_ika_201004.
		/// </summary>
		private readonly FieldDefCollection _defs_ika_201204 = new FieldDefCollection(
			new FieldDef("レコード識別情報", FieldType.EISUU, 2, true, Necessary.HISSU),
			new FieldDef("診療識別", FieldType.SUUJI, 2, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("負担区分", FieldType.EISUU, 1, true, Necessary.HISSU),
			new FieldDef("医薬品コード", FieldType.SUUJI, 9, true, Necessary.HISSU),
			new FieldDef("使用量", FieldType.EISUU, 11, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("点数", FieldType.SUUJI, 7, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("回数", FieldType.SUUJI, 3, false, Necessary.HISSU),
			new FieldDef("コメント１ コード", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("コメント１ 文字データ", FieldType.KANJI, 100, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("コメント２ コード", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("コメント２ 文字データ", FieldType.KANJI, 100, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("コメント３ コード", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("コメント３ 文字データ", FieldType.KANJI, 100, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("１日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("２日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("３日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("４日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("５日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("６日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("７日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("８日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("９日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("１０日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("１１日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("１２日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("１３日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("１４日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("１５日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("１６日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("１７日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("１８日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("１９日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("２０日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("２１日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("２２日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("２３日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("２４日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("２５日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("２６日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("２７日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("２８日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("２９日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("３０日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("３１日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU)
			);

		/// <summary>
		/// Has the same 44 columns as _defs_ika_201204, except that 回数 may be omitted.
		/// </summary>
		private readonly FieldDefCollection _defs_ika_201004 = new FieldDefCollection(
			new FieldDef("レコード識別情報", FieldType.EISUU, 2, true, Necessary.HISSU),
			new FieldDef("診療識別", FieldType.SUUJI, 2, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("負担区分", FieldType.EISUU, 1, true, Necessary.HISSU),
			new FieldDef("医薬品コード", FieldType.SUUJI, 9, true, Necessary.HISSU),
			new FieldDef("使用量", FieldType.EISUU, 11, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("点数", FieldType.SUUJI, 7, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("回数", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("コメント１ コード", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("コメント１ 文字データ", FieldType.KANJI, 100, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("コメント２ コード", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("コメント２ 文字データ", FieldType.KANJI, 100, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("コメント３ コード", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("コメント３ 文字データ", FieldType.KANJI, 100, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("１日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("２日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("３日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("４日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("５日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("６日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("７日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("８日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("９日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("１０日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("１１日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("１２日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("１３日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("１４日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("１５日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("１６日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("１７日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("１８日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("１９日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("２０日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("２１日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("２２日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("２３日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("２４日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("２５日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("２６日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("２７日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("２８日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("２９日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("３０日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("３１日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU)
			);

		/// <summary>
		/// Column 2 is a reserved 予備１ marked SHOURYAKU instead of 負担区分, and 回数 is HISSU.
		/// </summary>
		private readonly FieldDefCollection _defs_rousai = new FieldDefCollection(
			new FieldDef("レコード識別情報", FieldType.EISUU, 2, true, Necessary.HISSU),
			new FieldDef("診療識別", FieldType.SUUJI, 2, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("予備１", FieldType.EISUU, 1, false, Necessary.SHOURYAKU),
			new FieldDef("医薬品コード", FieldType.SUUJI, 9, true, Necessary.HISSU),
			new FieldDef("使用量", FieldType.EISUU, 11, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("点数", FieldType.SUUJI, 7, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("回数", FieldType.SUUJI, 3, false, Necessary.HISSU),
			new FieldDef("コメント１ コード", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("コメント１ 文字データ", FieldType.KANJI, 100, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("コメント２ コード", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("コメント２ 文字データ", FieldType.KANJI, 100, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("コメント３ コード", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("コメント３ 文字データ", FieldType.KANJI, 100, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("１日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("２日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("３日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("４日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("５日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("６日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("７日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("８日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("９日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("１０日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("１１日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("１２日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("１３日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("１４日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("１５日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("１６日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("１７日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("１８日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("１９日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("２０日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("２１日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("２２日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("２３日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("２４日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("２５日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("２６日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("２７日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("２８日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("２９日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("３０日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
			new FieldDef("３１日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU)
			);

		internal IYRecord(string line, int lineno)
			: base(line, lineno)
		{
			// Each field is read by position behind a length check, so a short line leaves the
			// later fields at 0. A value that TryParse rejects also becomes 0.
			var s = line.Split(new char[] { ',' });
			if (s.Length > 1)
			{
				// When the field starts with Z, every Z is removed, not only the first; for
				// example "Z21" parses as 21.
				if (s[1].StartsWith("Z")) s[1] = s[1].Replace("Z", "");
				int.TryParse(s[1], out shinryoShikibetsu);
			}
			// If the line has no third field, _FutanKubun keeps its default value.
			if (s.Length > 2) this._FutanKubun = GetFutanHoken(s[2]);
			if (s.Length > 3) int.TryParse(s[3], out dencd);
			if (s.Length > 4) double.TryParse(s[4], out Shiyouryou);
			if (s.Length > 5) int.TryParse(s[5], out ten);
			if (s.Length > 6) int.TryParse(s[6], out kaisuu);

			// The 31 day fields sit at positions 13 to 43, so they are read only when all of them
			// exist; a line that ends earlier yields no billed days at all.
			if (s.Length > 43)
			{
				for (int i = 0; i < 31; i++)
				{
					int.TryParse(s[i + 13], out santeibi[i]);
				}
			}
		}

		public override int ShinryoShikibetsu
		{
			get
			{
				return shinryoShikibetsu;
			}
		}

		/// <summary>
		/// Reports a record-level error with column 0. The code-and-name prefix is added only after
		/// Check has set master.
		/// </summary>
		public override void ErrorOut(ErrorWriter ew, ErrorID id, string message, string handling)
		{
			if (master != null)
			{

				ew.ErrorOut(
					id,
					ShinryoTsuki,
					PaperId,
					Line,
					Pidnum,
					Pname,
					GetShikibetsu(),
					0,
					"[" + Dencd + ":" + master.Name + "]" + message,
					handling
				);
			}
			else
			{
				ew.ErrorOut(
					id,
					ShinryoTsuki,
					PaperId,
					Line,
					Pidnum,
					Pname,
					GetShikibetsu(),
					0,
					message,
					handling
				);
			}
		}
		/// <summary>
		/// column is 1-based, so column 1 names Defs[0]. The name comes from whichever layout Defs
		/// selects at the time of the call.
		/// </summary>
		public override void ErrorOut(ErrorWriter ew, ErrorID id, int column, string message, string handling)
		{
			if (master != null)
			{
				ew.ErrorOut(
					id,
					ShinryoTsuki,
					PaperId,
					Line,
					Pidnum,
					Pname,
					GetShikibetsu(),
					column,
					"[" + Dencd + ":" + master.Name + "]" + Defs[column - 1].Name + ":" + message,
					handling
				);
			}
			else
			{
				ew.ErrorOut(
					id,
					ShinryoTsuki,
					PaperId,
					Line,
					Pidnum,
					Pname,
					GetShikibetsu(),
					column,
					Defs[column - 1].Name + ":" + message,
					handling
				);
			}
		}
		/// <summary>
		/// Tests whether the code is on the month's discontinued list and any billed day falls
		/// strictly after the listed date. Day i+1 of ShinryoTsuki is converted and packed as
		/// year*10000+month*100+day so that it compares with the stored YYYYMMDD as a plain number.
		/// A day equal to the listed date does not count, and the method returns false when the
		/// code is not listed or no day is billed.
		/// </summary>
		private bool CheckHaishibi()
		{
			if (MasterManager.Get(this.ShinryoTsuki).HaishiIyakuhin[Dencd] == null) return false;

			int haiValue = MasterManager.Get(ShinryoTsuki).HaishiIyakuhin[Dencd].YYYYMMDD;
			for (int i = 0; i < 31; i++)
			{
				if (Santeibi[i] != 0)
				{
					DateTime dt = ShinryobiToDateTime(ShinryoTsuki * 100 + (i + 1));
					int ymd = (dt.Year * 10000) + (dt.Month * 100) + (dt.Day);
					if (ymd > haiValue) return true;
				}
			}

			return false;
		}
		/// <summary>
		/// Uses the same day-by-day comparison as CheckHaishibi, but against the drug master's
		/// HaishiNengappi. It looks up master again in the DBF-first order that Check uses; Check
		/// calls it only after a master was found.
		/// </summary>
		private bool CheckHaishibiInRec()
		{
			var db = MasterManager.GetFromDbf(ShinryoTsuki, Dencd);
			if (db != null)
			{
				master = db.Iyakuhin[Dencd];
			}
			if (master == null)
			{
				master = MasterManager.Get(ShinryoTsuki).Iyakuhin[Dencd];
			}

			int haiValue = master.HaishiNengappi;
			for (int i = 0; i < 31; i++)
			{
				if (Santeibi[i] != 0)
				{
					DateTime dt = ShinryobiToDateTime(ShinryoTsuki * 100 + (i + 1));
					int ymd = (dt.Year * 10000) + (dt.Month * 100) + (dt.Day);
					if (ymd > haiValue) return true;
				}
			}
			return false;
		}

		/// <summary>
		/// Runs the base checks first. It then looks up master: the DBF lookup for this month and
		/// code first, and the month's master if that gives nothing.
		/// </summary>
		public override void Check(ErrorWriter ew)
		{
			base.Check(ew);

			var db = MasterManager.GetFromDbf(ShinryoTsuki, Dencd);
			if (db != null)
			{
				master = db.Iyakuhin[Dencd];
			}
			if (master == null)
			{
				master = MasterManager.Get(ShinryoTsuki).Iyakuhin[Dencd];
			}

			// With no master entry, the code is reported as discontinued if the discontinued list
			// has it and a billed day falls after its date; otherwise it is reported as not found.
			// Either way the remaining checks are skipped.
			if (master == null)
			{
				if (CheckHaishibi())
				{
					ErrorOut(ew, ErrorID.IY_DENCD_HAISHI,
						"[" + Dencd + ":" + MasterManager.Get(ShinryoTsuki).HaishiIyakuhin[Dencd].Name + "]廃止された医薬品です。", "");
					return;
				}
				ErrorOut(ew, ErrorID.IY_DENCD_NOT_FOUND, "[" + Dencd + "]医薬品の電算コードがマスタで見つかりません。", "");
				return;
			}
			// A drug that is found but was discontinued before a billed day is reported with its
			// discontinuation date, and the usage check is skipped.
			if (CheckHaishibiInRec())
			{
				ErrorOut(ew, ErrorID.IY_DENCD_HAISHI,
					"[" + Dencd + ":" + master.Name + "]" + master.HaishiNengappi + "に廃止されている医薬品が算定されています。", "");
				return;
			}

			CheckShiyouryou(ew);
		}

		/// <summary>
		/// A usage amount must be present exactly when the drug's KingakuShubetsu is 1. A blank or
		/// unparsable 使用量 reads as 0.0, so with KingakuShubetsu 1 it is reported as missing; with
		/// any other KingakuShubetsu, a value such as 1.5 is reported as present.
		/// </summary>
		private void CheckShiyouryou(ErrorWriter ew)
		{
			if (master.KingakuShubetsu == 1 && Shiyouryou == 0.0)
                ErrorOut(ew, ErrorID.IY_SHIYOURYOU_ZERO, "使用量が出力されていません。", "");
            
            if (master.KingakuShubetsu != 1 && Shiyouryou != 0.0)
                ErrorOut(ew, ErrorID.IY_SHIYOURYOU_NOT_ZERO, "使用量が出力されています。", "");
        }

		public override string GetShikibetsu()
		{
			return "IY";
		}

		/// <summary>
		/// Not read from the line; callers set it, and Defs depends on it.
		/// </summary>
		public override int SeikyuTsuki
		{
			get
			{
				return seikyuTsuki;
			}
			set
			{
				this.seikyuTsuki = value;
			}
		}
		public override int Dencd
		{
			get
			{
				return this.dencd;
			}
		}

		public override int Ten
		{
			get
			{
				return ten;
			}
		}

		public override int Kaisuu
		{
			get
			{
				return kaisuu;
			}
		}

		/// <summary>
		/// Returns the internal array itself, not a copy, so a caller's changes affect this record.
		/// </summary>
		public override int[] Santeibi
		{
			get
			{
				return santeibi;
			}
		}

		/// <summary>
		/// Not read from the line; callers set it.
		/// </summary>
		public override int SeinenGappi
		{
			get
			{
				return this.seinenGappi;
			}
			set
			{
				this.seinenGappi = value;
			}
		}
	}
}
