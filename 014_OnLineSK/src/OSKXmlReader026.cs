/*
 * Reads the result of the visit-care application-list request, reusing the 002 reader's parsing.
 */
namespace OnLineSK
{
    /// <summary>
    /// 訪問診療等 申請一覧取得の実行結果を読むXMLリーダー
    /// </summary>
    class OSKXmlReader026 : OSKXmlReader002
    {
        /// <summary>
        /// デフォルトコンストラクタ(申請一覧)
        /// </summary>
        public OSKXmlReader026()
        {
        }

        /// <summary>
        /// Takes the identifier, info and info array from the 025 writer, so the base parsing fills
        /// the writer's own objects.
        /// </summary>
        public OSKXmlReader026(OSKXmlWriter025 writer025)
        {
            fileIdentifer = writer025.FileIdentifer;
            oli = writer025.Info;
            oliArr = writer025.InfoArr;
        }

        /// <summary>
        /// エラーコード
        /// </summary>
        public string ErrorCode
        {
            get { return oli.ErrorCode; }
        }

        /// <summary>
        /// 更新
        /// </summary>
        public override void Update()
        {
            // Adds no steps of its own; all the reading is done by the 002 reader.
            base.Update();
        }
    }
}
