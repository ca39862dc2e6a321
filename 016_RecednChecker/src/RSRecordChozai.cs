/*
 * Describes the pharmacy-side header record of dispensing data as one of two 11-field layouts.
 * Each read of Defs picks the layout from the static billing month held on AllReceiptsChozai. The
 * layouts differ only in the submission-date field: 7 digits in the GYYMMDD type before the
 * switch, and 8 digits in YYYYMMDD from then on.
 */
namespace RecednChecker
{
    /// <summary>
    /// 調剤用リーダークラスレコード
    /// </summary>
	public class RSRecordChozai : RSRecord
	{
		#region コンストラクタ ********************************************
        /// <summary>
        /// Passes the raw line and its line number to the base class unchanged.
        /// </summary>
        internal RSRecordChozai(string line, int lineNo)
            : base(line, lineNo) { }
		#endregion

		#region Override		*************************************************
        public override FieldDefCollection Defs
        {
            get
            {
                // The month is read from the shared static at every access, so the layout follows
                // whatever value it holds at that moment. With 202004 or later the 8-digit date
                // layout is used; with 202003 the older one is.
                if (AllReceiptsChozai.SeikyuTsuki >= 202004) { return _defs_override_2020; }
                return _defs_override;
            }
        }
		#endregion
		#region FieldDef	*************************************************
        /// <summary>
        /// Static, so one collection is shared by every instance. The second field is the
        /// 7-character submission date.
        /// </summary>
        static readonly FieldDefCollection _defs_override = new FieldDefCollection(new FieldDef[]{
            new FieldDef("レコード識別情報",				FieldType.EISUU,
                2   ,true ,Necessary.HISSU),
            new FieldDef("請求書提出年月日",				FieldType.GYYMMDD,
                7		,true ,Necessary.HISSU),
            new FieldDef("都道府県労働局コード",				FieldType.SUUJI,
                2		,false ,Necessary.SHOURYAKU_KANOU),
            new FieldDef("労働基準監督署コード",				FieldType.SUUJI,
                2		,false ,Necessary.SHOURYAKU_KANOU),
            new FieldDef("指定薬局の番号",				FieldType.SUUJI,
                8		,true ,Necessary.HISSU),
            new FieldDef("郵便番号",				FieldType.SUUJI,
                7		,false ,Necessary.SHOURYAKU_KANOU),
            new FieldDef("指定薬局所在地",				FieldType.KANJI,
                80		,false ,Necessary.HISSU),
            new FieldDef("指定薬局開設者氏名",				FieldType.KANJI,
                40		,false ,Necessary.HISSU),
            new FieldDef("請求金額",				FieldType.SUUJI,
                9		,false ,Necessary.HISSU),
            new FieldDef("内訳書添付枚数",				FieldType.SUUJI,
                3		,false ,Necessary.HISSU),
            new FieldDef("マルチボリューム識別情報",				FieldType.SUUJI,
                2   ,true ,Necessary.HISSU),
            });
        /// <summary>
        /// Identical to _defs_override except for the second field, which here is an 8-digit
        /// YYYYMMDD date. Any edit to the other fields has to be made in both collections.
        /// </summary>
        static readonly FieldDefCollection _defs_override_2020 = new FieldDefCollection(new FieldDef[]{
            new FieldDef("レコード識別情報",				FieldType.EISUU,
                2   ,true ,Necessary.HISSU),
            new FieldDef("請求書提出年月日",				FieldType.YYYYMMDD,
                8		,true ,Necessary.HISSU),
            new FieldDef("都道府県労働局コード",				FieldType.SUUJI,
                2		,false ,Necessary.SHOURYAKU_KANOU),
            new FieldDef("労働基準監督署コード",				FieldType.SUUJI,
                2		,false ,Necessary.SHOURYAKU_KANOU),
            new FieldDef("指定薬局の番号",				FieldType.SUUJI,
                8		,true ,Necessary.HISSU),
            new FieldDef("郵便番号",				FieldType.SUUJI,
                7		,false ,Necessary.SHOURYAKU_KANOU),
            new FieldDef("指定薬局所在地",				FieldType.KANJI,
                80		,false ,Necessary.HISSU),
            new FieldDef("指定薬局開設者氏名",				FieldType.KANJI,
                40		,false ,Necessary.HISSU),
            new FieldDef("請求金額",				FieldType.SUUJI,
                9		,false ,Necessary.HISSU),
            new FieldDef("内訳書添付枚数",				FieldType.SUUJI,
                3		,false ,Necessary.HISSU),
            new FieldDef("マルチボリューム識別情報",				FieldType.SUUJI,
                2   ,true ,Necessary.HISSU),
            });
		#endregion
	}
}
