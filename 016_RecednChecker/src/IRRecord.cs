/*
 * Describes and parses the IR record, the medical institution information line. Its field layout
 * is chosen from four FieldDefCollections by two things: whether the receipt is rousai, and the
 * billing month held in AllReceiptsIka.SeikyuTsuki. The constructor passes the line and line
 * number to the base class and also pulls two numeric fields straight from the comma-split text.
 * Check adds nothing, so all validation comes from the base class.
 */
using System;
using RecednChecker.Master;

namespace RecednChecker
{
	public class IRRecord : PelsaliaRecord
	{
		/// <summary>
		/// Taken from the second comma field; it stays 0 when that field is missing or not numeric.
		/// On a rousai line this position holds 予備１ rather than 審査支払機関.
		/// </summary>
		public readonly int ShinsaShiharaiKikan;
		public readonly int SeikyuTsuki;

		// 項目追加（2009/12/08）
		// 注：仕様#13ファイル形式仕様書（補足用訂正版）ver1.9.5での項目長、項目順
		public override FieldDefCollection Defs
		{
			// Rousai layouts switch to the 2020 form from billing month 202004 and the medical
			// layouts from 202005. The test reads AllReceiptsIka.SeikyuTsuki, not this record's
			// own SeikyuTsuki. For example, 202004 selects _defs_rousai_2020 for a rousai receipt
			// but still _defs_ika otherwise.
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

		#region readme
		// 医科入院外と労災で共通項目の長さが変更されたため、
		// ファイル形式仕様書（補足用訂正版）ver1.9.5 記載の項目順
		// IRレコードを追加。
		#endregion

		private readonly int[] fMaxLen = new int[] { 2, 1, 2, 1, 7, 2, 40, 5, 2, 15 };

		/// <summary>
		/// These ten-entry arrays run parallel, by position, to the fields of _defs_ika. fMaxLen
		/// holds the lengths, fNessesary is false only for 予備 and 電話番号, and fFixed is false for 予備,
		/// 医療機関名称 and 電話番号.
		/// </summary>
		private readonly bool[] fNessesary = new bool[] {true,true,true,true,true,false,true,true,true,false};

		private readonly bool[] fFixed =   new bool[] {true,true,true,true,true,false,false,true, true,false};

		private readonly string[] fName = new string[] { "レコード識別情報", "審査支払機関", "都道府県", "点数表", "医療機関コード", "予備",
																									    "医療機関名称", "請求年月", "マルチボリューム識別情報", "電話番号" };
		#region [医科]
		/// <summary>
		/// Medical layout before the 2020 switch, with 請求年月 as a 5-character GYYMM value.
		/// </summary>
		private readonly FieldDefCollection _defs_ika = new FieldDefCollection(new FieldDef[] 
			{
				new FieldDef("レコード識別情報", FieldType.EISUU, 2, true, Necessary.HISSU),

				new FieldDef("審査支払機関", FieldType.SUUJI, 1, true, Necessary.HISSU),

				new FieldDef("都道府県", FieldType.SUUJI, 2, true, Necessary.HISSU),

				new FieldDef("点数表", FieldType.SUUJI, 1, true, Necessary.HISSU),

				new FieldDef("医療機関コード", FieldType.SUUJI, 7, true, Necessary.HISSU),

				// 予備の長さを2桁にした。
				new FieldDef("予備", FieldType.SUUJI, 2, false, Necessary.SHOURYAKU),

				new FieldDef("医療機関名称", FieldType.KANJI, 40, false, Necessary.HISSU),

				new FieldDef("請求年月", FieldType.GYYMM, 5, true, Necessary.HISSU),

				new FieldDef("マルチボリューム識別情報", FieldType.SUUJI, 2, true, Necessary.HISSU),

            
				// "電話番号"
				// 2008/11/15 '15桁に修正
				new FieldDef("電話番号", FieldType.EISUU, 15, false, Necessary.SHOURYAKU_KANOU)
			});
		#endregion

		#region [医科(2020年5月診療分以降)]
		/// <summary>
		/// Same as _defs_ika except that 請求年月 becomes a 6-digit YYYYMM field.
		/// </summary>
		private readonly FieldDefCollection _defs_ika_2020 = new FieldDefCollection(new FieldDef[]
			{
				new FieldDef("レコード識別情報", FieldType.EISUU, 2, true, Necessary.HISSU),

					new FieldDef("審査支払機関", FieldType.SUUJI, 1, true, Necessary.HISSU),

					new FieldDef("都道府県", FieldType.SUUJI, 2, true, Necessary.HISSU),

					new FieldDef("点数表", FieldType.SUUJI, 1, true, Necessary.HISSU),

					new FieldDef("医療機関コード", FieldType.SUUJI, 7, true, Necessary.HISSU),

					// 予備の長さを2桁にした。
					new FieldDef("予備", FieldType.SUUJI, 2, false, Necessary.SHOURYAKU),

					new FieldDef("医療機関名称", FieldType.KANJI, 40, false, Necessary.HISSU),

					new FieldDef("請求年月", FieldType.YYYYMM, 6, true, Necessary.HISSU),

					new FieldDef("マルチボリューム識別情報", FieldType.SUUJI, 2, true, Necessary.HISSU),


					// "電話番号"
					// 2008/11/15 '15桁に修正
					new FieldDef("電話番号", FieldType.EISUU, 15, false, Necessary.SHOURYAKU_KANOU)
				});
		#endregion

		#region [労災]
		/// <summary>
		/// Rousai layout. Position 1 is the optional 予備１ instead of 審査支払機関; otherwise it matches
		/// _defs_ika, including the 5-character 請求年月.
		/// </summary>
		private readonly FieldDefCollection _defs_rousai = new FieldDefCollection(new FieldDef[] 
			{
				new FieldDef("レコード識別情報", FieldType.EISUU, 2, true, Necessary.HISSU),

				new FieldDef("予備１", FieldType.SUUJI, 1, false, Necessary.SHOURYAKU),

				new FieldDef("都道府県", FieldType.SUUJI, 2, true, Necessary.HISSU),

				new FieldDef("点数表", FieldType.SUUJI, 1, true, Necessary.HISSU),

				new FieldDef("医療機関コード", FieldType.SUUJI, 7, true, Necessary.HISSU),

				// 医科入院外では、未使用項目が移動して来たため'予備の長さを2桁にした。
				new FieldDef("予備２", FieldType.SUUJI, 2, false, Necessary.SHOURYAKU),

				new FieldDef("医療機関名称", FieldType.KANJI, 40, false, Necessary.HISSU),

				new FieldDef("請求年月", FieldType.GYYMM, 5, true, Necessary.HISSU),

				// 医科入院外では、未使用項目が公化されたため
				// マルチボリューム識別情報のPos変更。
				new FieldDef("マルチボリューム識別情報", FieldType.SUUJI, 2, true, Necessary.HISSU),

				// "電話番号"
				// 2008/11/15 '15桁に修正
				new FieldDef("電話番号", FieldType.EISUU, 15, false, Necessary.SHOURYAKU_KANOU)
			});
		#endregion

		/// <summary>
		/// Rousai layout from 202004 on: same as _defs_rousai, but with a 6-digit YYYYMM 請求年月.
		/// </summary>
		private readonly FieldDefCollection _defs_rousai_2020 = new FieldDefCollection(new FieldDef[]
		{
					new FieldDef("レコード識別情報", FieldType.EISUU, 2, true, Necessary.HISSU),

					new FieldDef("予備１", FieldType.SUUJI, 1, false, Necessary.SHOURYAKU),

					new FieldDef("都道府県", FieldType.SUUJI, 2, true, Necessary.HISSU),

					new FieldDef("点数表", FieldType.SUUJI, 1, true, Necessary.HISSU),

					new FieldDef("医療機関コード", FieldType.SUUJI, 7, true, Necessary.HISSU),

					// 医科入院外では、未使用項目が移動して来たため'予備の長さを2桁にした。
					new FieldDef("予備２", FieldType.SUUJI, 2, false, Necessary.SHOURYAKU),

					new FieldDef("医療機関名称", FieldType.KANJI, 40, false, Necessary.HISSU),

					new FieldDef("請求年月", FieldType.YYYYMM, 6, true, Necessary.HISSU),

					// 医科入院外では、未使用項目が公化されたため
					// マルチボリューム識別情報のPos変更。
					new FieldDef("マルチボリューム識別情報", FieldType.SUUJI, 2, true, Necessary.HISSU),

					// "電話番号"
					// 2008/11/15 '15桁に修正
					new FieldDef("電話番号", FieldType.EISUU, 15, false, Necessary.SHOURYAKU_KANOU)
		});

		internal IRRecord(string line, int lineno)
			: base(line, lineno)
		{
			// The line is split here independently of the base class. A line with fewer than 8
			// fields leaves SeikyuTsuki at 0.
			string[] sl = line.Split(',');

			if (sl.Length > 1)
			{
				int.TryParse(sl[1], out ShinsaShiharaiKikan);
			}
			if (sl.Length > 7)
			{
				// The raw text is parsed, so the number's form follows the layout. A YYYYMM value
				// such as 202005 parses to 202005, while a GYYMM field gives a 5-digit number.
				int.TryParse(sl[7], out SeikyuTsuki);
			}

		}

		public override void Check(ErrorWriter ew)
		{
			base.Check(ew);
		}

		public override string GetShikibetsu()
		{
			// Fixed identifier for this record type.
			return "IR";
		}
	}
}
