/*
 * Describes the GO record as four fixed field definitions and reports its identifier as "GO". Its
 * check is the base PelsaliaRecord check with nothing added.
 */
namespace RecednChecker
{
    /// <summary>
    /// 総括レコード
    /// </summary>
    public class GORecord : PelsaliaRecord
    {
        /// <summary>
        /// An instance field, so each GORecord builds its own copy of these definitions, unlike
        /// KIRecord's static layouts.
        /// </summary>
        private readonly FieldDefCollection _defs = new FieldDefCollection(
            new FieldDef("レコード識別情報", FieldType.EISUU, 2, true, Necessary.HISSU),
            new FieldDef("総件数", FieldType.SUUJI, 6, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("総合計点数", FieldType.SUUJI, 10, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("マルチボリューム識別情報", FieldType.SUUJI, 2, true, Necessary.HISSU));

        /// <summary>
        /// レコードのフィールド定義
        /// </summary>
        public override FieldDefCollection Defs { get { return this._defs; } }

        internal GORecord(string line, int lineNo)
            : base(line, lineNo)
        {
        }

        public override string GetShikibetsu()
        {
            return "GO";
        }

        public override void Check(ErrorWriter ew)
        {
            base.Check(ew);
        }
    }
}
