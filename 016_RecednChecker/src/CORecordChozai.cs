/*
 * Describes the layout of a three-field record: a fixed 2-character alphanumeric identifier, a
 * fixed 9-digit numeric code, and an optional kanji text of up to 76 units. The constructor passes
 * the raw line and its line number straight to the base class, and Defs exposes the layout.
 */
namespace RecednChecker
{
	/// <summary>
	/// 調剤レコード
	/// </summary>
	public class CORecordChozai : IChouzaiShohouRecord
	{
		#region フィールド	*************************************************
		/// <summary>
		/// 調剤レコードの定義情報
		/// </summary>
		readonly FieldDefCollection _defs = new FieldDefCollection(new FieldDef[]{
					new FieldDef("レコード識別情報",				FieldType.EISUU,
						2   ,true ,Necessary.HISSU),
					new FieldDef("コメントコード",				FieldType.SUUJI,
						9   ,true ,Necessary.HISSU),
					new FieldDef("文字データ",				FieldType.KANJI,
						76		,false ,Necessary.SHOURYAKU_KANOU),
				});
		#endregion

		#region コンストラクタ**********************************************
		/// <summary>
		/// コンストラクタ
		/// </summary>
		/// <param name="line">初期化に使用する行の文字列データ</param>
		/// <param name="lineNo">処理対象のレセプトデータファイルの何行目か</param>
		internal CORecordChozai(string line, int lineNo): base(line, lineNo) { }
		#endregion
		
		#region Override	****************************************************
		/// <summary>
		/// 各レコードクラスが持つ定義情報
		/// </summary>
		public override FieldDefCollection Defs
		{
			// Returns the collection held by this instance, which is built once per record object
			// when the record is created.
			get { return _defs; }
		}
		/// <summary>
		/// 識別子文字列を返すメソッド
		/// </summary>
		/// <returns>識別子文字列</returns>
		public override string GetShikibetsu()
		{
			return "";
		}
		#endregion
	}
}
