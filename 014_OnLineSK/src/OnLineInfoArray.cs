/*
 * A list of OnLineInfo entries that also holds the XML text and file name of each stage of one
 * exchange: request, upload, download and result. Of these fields, RequestXml has a property here,
 * and StartTime is a plain auto-property.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;

namespace OnLineSK
{
	/// <summary>
	/// OnLineInfoの配列
	/// </summary>
	public class OnLineInfoArray : List<OnLineInfo>
	{
		private string m_strRequestXml;
		private string m_strUploadXml;
		private string m_strDownloadXml;   // 結果XMLファイルの中身
		private string m_strResultXml;		// ResultOfQualificationConfirmationの下階層だけ。207, 207+, 009共通

		private string m_strRequestXmlFile;
		private string m_strUploadXmlFile;
		private string m_strDownloadXmlFile;  // 結果XMLファイル名
		private string m_strResultXmlFile;

		/// <summary>
		/// 作成したXMLファイルの中身
		/// </summary>
		public string RequestXml
		{
			get
			{
				return m_strRequestXml;
			}
			set
			{
				m_strRequestXml = value;
			}
		}

		/// <summary>
		/// オンライン診療等の参照要求を上げた時間
		/// </summary>
		public DateTime StartTime { get; set; }

	}
}
