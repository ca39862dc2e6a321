namespace OnLineSK
{
    /// <summary>
    /// Code values of the online eligibility messages.
    /// </summary>
    public static class OnLineConstants
    {
        /// <summary>
        /// 資格有効性 (QualificationValidity)
        /// </summary>
        public enum QualificationValidity
        {
            /// <summary>
            /// 該当資格なし
            /// </summary>
            INVALID = 4,
        }
    }
}
