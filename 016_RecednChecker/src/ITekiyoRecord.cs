namespace RecednChecker
{
    /// <summary>
    /// 摘要欄のレコード(SI、IY、TO、CO、RI)の親となるレコード。
    /// Receipt sets the billing month, kouki flag and birth date on it when it is added, and Shoho
    /// groups these records by treatment class and totals their points.
    /// </summary>
    public abstract class ITekiyoRecord : PelsaliaRecord
    {
        /// <summary>
        /// 後期高齢者のレセプトならTrue
        /// </summary>
        public bool IsKouki;

        internal ITekiyoRecord(string line, int lineNo) : base(line, lineNo) { }

        /// <summary>診療識別(0は前の処方の続き)</summary>
        public abstract int ShinryoShikibetsu { get; }
        /// <summary>負担区分</summary>
        public abstract FutanHoken FutanKubun { get; }
        /// <summary>請求月</summary>
        public abstract int SeikyuTsuki { get; set; }
        /// <summary>電算コード</summary>
        public abstract int Dencd { get; }
        /// <summary>点数</summary>
        public abstract int Ten { get; }
        /// <summary>回数</summary>
        public abstract int Kaisuu { get; }
        /// <summary>1日から31日までの算定日情報</summary>
        public abstract int[] Santeibi { get; }
        /// <summary>生年月日</summary>
        public abstract int SeinenGappi { get; set; }
    }
}
