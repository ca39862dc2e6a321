using System;

namespace RecednChecker
{
    /// <summary>
    /// 主フィールドの定義情報
    /// </summary>
    public class FieldDef
    {
        /// <summary>
        /// フィールド名
        /// </summary>
        public readonly string Name;
        /// <summary>
        /// フィールド型
        /// </summary>
        public readonly FieldType Type;
        /// <summary>
        /// バイト数
        /// </summary>
        public readonly int MaxLength;
        /// <summary>
        /// 固定長フィールドか
        /// </summary>
        public readonly bool Fixed;
        /// <summary>
        /// 必須属性
        /// </summary>
        public readonly Necessary Necessary;
        /// <summary>
        /// コンストラクタ
        /// </summary>
        /// <param name="Name">フィールド名</param>
        /// <param name="Type">フィールド型</param>
        /// <param name="MaxLength">バイト数</param>
        /// <param name="Fixed">固定長フィールドか</param>
        /// <param name="Necessary">必須属性</param>
        public FieldDef(
            string Name,
            FieldType Type,
            int MaxLength,
            bool Fixed,
            Necessary Necessary)
        {
            // All members are readonly, so a definition cannot change after construction and the
            // layout arrays can be shared.
            this.Name = Name;
            this.Type = Type;
            this.MaxLength = MaxLength;
            this.Fixed = Fixed;
            this.Necessary = Necessary;
        }
    }
    /// <summary>
    /// 主フィールド定義情報のコレクション
    /// </summary>
    public class FieldDefCollection
    {
        /// <summary>
        /// 主フィールドの定義情報配列
        /// </summary>
        protected readonly FieldDef[] fields;
        /// <summary>
        /// コンストラクタ
        /// </summary>
        /// <param name="fields">主フィールドの定義配列</param>
        public FieldDefCollection(params FieldDef[] fields)
        {
            // The array is kept by reference, not copied, so field order in the caller's array is
            // the column order used by the indexer.
            this.fields = fields;
        }
        /// <summary>
        /// インデクサで主フィールドの定義情報にアクセスする
        /// </summary>
        public FieldDef this[int index]
        {
            // index is zero-based; callers that hold one-based column numbers must subtract one.
            get { return fields[index]; }
        }
        /// <summary>
        /// 配列の長さ
        /// </summary>
        public int Length
        {
            get { return fields.Length; }
        }
    }
}
