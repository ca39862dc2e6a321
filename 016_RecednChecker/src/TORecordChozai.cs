/*
 * Describes the fixed-width field layout of a TO record and holds two variants of it, one general
 * and one for rousai. The constructor passes the raw line and its number to the base class, and
 * Defs picks a variant from IsRousai.
 */
namespace RecednChecker
{
    /// <summary>
    /// 「特定器材情報TOレコード」の内容を表すクラスです。
    /// </summary>
    public class TORecordChozai : IChouzaiShohouRecord
    {
        #region IShohouRecord メンバ
        /// <summary>
        /// Layout used when IsRousai is false, where the second field is the required one-character
        /// 負担区分.
        /// </summary>
        static readonly FieldDefCollection _defs_cho = new FieldDefCollection(
            new FieldDef("レコード識別情報", FieldType.EISUU, 2, true, Necessary.HISSU),
            new FieldDef("負担区分", FieldType.EISUU, 1, true, Necessary.HISSU),
            new FieldDef("特定器材コード", FieldType.SUUJI, 9, true, Necessary.HISSU),
            new FieldDef("使用量", FieldType.EISUU, 9, false, Necessary.HISSU),
            new FieldDef("単位コード", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("単価", FieldType.EISUU, 11, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("特定器材名称", FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU));
        /// <summary>
        /// Has the same seven fields as _defs_cho except the second, which is an omittable reserve
        /// field named 予備１. Because it is an instance field, each record builds its own collection.
        /// </summary>
        private readonly FieldDefCollection _defs_rousai = new FieldDefCollection(
            new FieldDef("レコード識別情報", FieldType.EISUU, 2, true, Necessary.HISSU),
            new FieldDef("予備１", FieldType.EISUU, 1, false, Necessary.SHOURYAKU),
            new FieldDef("特定器材コード", FieldType.SUUJI, 9, true, Necessary.HISSU),
            new FieldDef("使用量", FieldType.EISUU, 9, false, Necessary.HISSU),
            new FieldDef("単位コード", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("単価", FieldType.EISUU, 11, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("特定器材名称", FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU));

        /// <summary>
        /// Stores nothing itself; the line text and line number go straight to the base
        /// constructor.
        /// </summary>
        internal TORecordChozai(string line, int lineNo) : base(line, lineNo) { }

        public override FieldDefCollection Defs
        {
            // Evaluated on every read, so the layout follows IsRousai at the time of access.
            get { return IsRousai ? _defs_rousai : _defs_cho; }
        }

        public override string GetShikibetsu()
        {
            // This two-character value fits the two-character width of the レコード識別情報 field.
            return "TO";
        }
        #endregion
    }
}
