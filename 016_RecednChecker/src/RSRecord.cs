/*
 * Supplies field layouts for the RS record and its AS variant, both built from a raw line and a
 * line number passed down to PelsaliaRecord. Each time Defs is read, RSRecord picks one of two
 * static definition tables based on the billing month in AllReceiptsIka.SeikyuTsuki, so that value
 * has to be set before records are checked. ASRecord reuses RSRecord's construction and Check, but
 * it always returns its own single table and the code "AS".
 */
namespace RecednChecker
{
    public class RSRecord : PelsaliaRecord
    {
        public override FieldDefCollection Defs
        {
            get
            {
                // SeikyuTsuki is compared as a yyyymm number: 202003 selects _defs, while 202004
                // or any later month selects _defs_2020; the two tables differ only in the
                // submission date field.
                if (AllReceiptsIka.SeikyuTsuki >= 202004)
                {
                    return _defs_2020;
                }
                else {
                    return _defs;
                }
            }
        }

        #region 3.2.3 RS―― レセプト情報・提出者情報レコードの記述要領

        private readonly int[] fMaxLen = { 2, 1, 7, 2, 2, 2, 7, 7, 80, 40, 4, 9, 3, 2 };

        private readonly bool[] fNessesary = { true, true, true, false, false, true, false, true, true, true, true, false, true};

        private readonly bool[] fFixed = { true, true, true, false, false, true, false, false, false, true, false, false, true};

        private readonly string[] fName = {
				  "レコード識別情報"// レコード識別情報
				, "病院・診療所の区分"// 病院・診療所の区分
				, "請求書提出年月日"// 請求書提出年月日
				, "都道府県労働局コード"// 予備１ ⇒ 都道府県労働局コード
				, "労働基準監督署コード"// 予備２ ⇒ 労働基準監督署コード
				, "指定病院などの番号"// 指定病院など整理番号
				, "郵便番号"// 郵便番号
				, "医療機関所在地"// 医療機関所在地
				, "医療機関責任者氏名"// 医療機関責任者氏名
				, "労災診療費単価"// 労災診療費単価
				, "請求金額"// 請求金額
				, "内訳書添付枚数"// 内訳書添付枚数
				, "マルチボリューム識別情報" // 予備３

        };
		 	/// <summary>
		 	/// Layout for months before the switch, where the submission date is 7 characters in
		 	/// GYYMMDD form; it is static, so every instance shares one table.
		 	/// </summary>
		 	private static readonly FieldDefCollection _defs = new FieldDefCollection(
					 new FieldDef("レコード識別情報", FieldType.EISUU, 2, true, Necessary.HISSU)
					, new FieldDef("病院・診療所の区分", FieldType.SUUJI, 1, true, Necessary.HISSU)
					, new FieldDef("請求書提出年月日", FieldType.GYYMMDD, 7, true, Necessary.HISSU)
					, new FieldDef("都道府県労働局コード", FieldType.SUUJI, 2, false, Necessary.SHOURYAKU_KANOU)// 予備１ ⇒ 都道府県労働局コード
					, new FieldDef("労働基準監督署コード", FieldType.SUUJI, 2, false, Necessary.SHOURYAKU_KANOU)// 予備２ ⇒ 労働基準監督署コード
					, new FieldDef("指定病院等の番号", FieldType.SUUJI, 7, true, Necessary.HISSU)
					, new FieldDef("郵便番号", FieldType.SUUJI, 7, false, Necessary.SHOURYAKU_KANOU)
					, new FieldDef("医療機関所在地", FieldType.KANJI, 80, false, Necessary.HISSU)
					, new FieldDef("医療機関責任者氏名", FieldType.KANJI, 40, false, Necessary.HISSU)
					, new FieldDef("労災診療費単価", FieldType.SUUJI, 4, true, Necessary.HISSU) // レセ単に存在しない
					, new FieldDef("請求金額", FieldType.SUUJI, 9, false, Necessary.HISSU) // レセ単に存在しない
					, new FieldDef("内訳書添付枚数", FieldType.SUUJI, 3, false, Necessary.HISSU) // レセ単に存在しない
					, new FieldDef("マルチボリューム識別情報", FieldType.SUUJI, 2, true, Necessary.HISSU) // 予備３

		);

    /// <summary>
    /// Same thirteen fields as _defs except the submission date, which here is 8 characters in
    /// YYYYMMDD form.
    /// </summary>
    private static readonly FieldDefCollection _defs_2020 = new FieldDefCollection(
				 new FieldDef("レコード識別情報", FieldType.EISUU, 2, true, Necessary.HISSU)
				, new FieldDef("病院・診療所の区分", FieldType.SUUJI, 1, true, Necessary.HISSU)
				, new FieldDef("請求書提出年月日", FieldType.YYYYMMDD, 8, true, Necessary.HISSU)
				, new FieldDef("都道府県労働局コード", FieldType.SUUJI, 2, false, Necessary.SHOURYAKU_KANOU)// 予備１ ⇒ 都道府県労働局コード
				, new FieldDef("労働基準監督署コード", FieldType.SUUJI, 2, false, Necessary.SHOURYAKU_KANOU)// 予備２ ⇒ 労働基準監督署コード
				, new FieldDef("指定病院等の番号", FieldType.SUUJI, 7, true, Necessary.HISSU)
				, new FieldDef("郵便番号", FieldType.SUUJI, 7, false, Necessary.SHOURYAKU_KANOU)
				, new FieldDef("医療機関所在地", FieldType.KANJI, 80, false, Necessary.HISSU)
				, new FieldDef("医療機関責任者氏名", FieldType.KANJI, 40, false, Necessary.HISSU)
				, new FieldDef("労災診療費単価", FieldType.SUUJI, 4, true, Necessary.HISSU) // レセ単に存在しない
				, new FieldDef("請求金額", FieldType.SUUJI, 9, false, Necessary.HISSU) // レセ単に存在しない
				, new FieldDef("内訳書添付枚数", FieldType.SUUJI, 3, false, Necessary.HISSU) // レセ単に存在しない
				, new FieldDef("マルチボリューム識別情報", FieldType.SUUJI, 2, true, Necessary.HISSU) // 予備３

		);
        #endregion

        /// <summary>
        /// Only passes the line and its number on to PelsaliaRecord; this constructor does no
        /// parsing of its own.
        /// </summary>
        internal RSRecord(string line, int lineNo)
            : base(line, lineNo)
        {
        }

 		/// <summary>
 		/// Returns a constant record code; ASRecord overrides it to return "AS".
 		/// </summary>
 		public override string GetShikibetsu(){ return "RS"; }
        /// <summary>
        /// Adds no checks of its own and just runs the base check, which ASRecord inherits
        /// unchanged.
        /// </summary>
        public override void Check(ErrorWriter ew)
        {
            base.Check(ew);
        }
    }

    /// <summary>
    /// AS variant of the RS record whose layout does not depend on the billing month.
    /// </summary>
    public class ASRecord : RSRecord
    {
        #region 3.2.3 AS―― レセプト情報・提出者情報レコードの記述要領
 
        /// <summary>
        /// Matches _defs_2020 in types and lengths, but fields 4 and 5 keep their 予備 names, and the
        /// last field is not flagged and may be omitted instead of being required.
        /// </summary>
        private static readonly FieldDefCollection _defs = new FieldDefCollection(
				 new FieldDef("レコード識別情報", FieldType.EISUU, 2, true, Necessary.HISSU)
				, new FieldDef("病院・診療所の区分", FieldType.SUUJI, 1, true, Necessary.HISSU)
				, new FieldDef("請求書提出年月日", FieldType.YYYYMMDD, 8, true, Necessary.HISSU)
				, new FieldDef("予備１", FieldType.SUUJI, 2, false, Necessary.SHOURYAKU_KANOU)// 予備１ ⇒ 都道府県労働局コード
				, new FieldDef("予備２", FieldType.SUUJI, 2, false, Necessary.SHOURYAKU_KANOU)// 予備２ ⇒ 労働基準監督署コード
				, new FieldDef("指定病院等の番号", FieldType.SUUJI, 7, true, Necessary.HISSU)
				, new FieldDef("郵便番号", FieldType.SUUJI, 7, false, Necessary.SHOURYAKU_KANOU)
				, new FieldDef("医療機関所在地", FieldType.KANJI, 80, false, Necessary.HISSU)
				, new FieldDef("医療機関責任者氏名", FieldType.KANJI, 40, false, Necessary.HISSU)
				, new FieldDef("労災診療費単価", FieldType.SUUJI, 4, true, Necessary.HISSU) // レセ単に存在しない
				, new FieldDef("請求金額", FieldType.SUUJI, 9, false, Necessary.HISSU) // レセ単に存在しない
				, new FieldDef("内訳書添付枚数", FieldType.SUUJI, 3, false, Necessary.HISSU) // レセ単に存在しない
				, new FieldDef("予備３", FieldType.SUUJI, 2, false, Necessary.SHOURYAKU_KANOU) // マルチボリューム

				);

        #endregion

        /// <summary>
        /// Overrides RSRecord.Defs, so the SeikyuTsuki switch never applies to AS records.
        /// </summary>
        public override FieldDefCollection Defs
        {
            get
            {
                return _defs;
            }
        }

        /// <summary>
        /// Chains through RSRecord's constructor to PelsaliaRecord with the same line and line
        /// number.
        /// </summary>
        internal ASRecord(string line, int lineNo)
            : base(line, lineNo)
        {
        }
 		public override string GetShikibetsu(){ return "AS"; }
    }
}
