using System.Windows.Forms;

namespace OnLineSK
{
	/// <summary>
	/// upload時の一括取得結果（013, 023)
	/// </summary>
	public class IkkatsuUploadResult
	{
		/// <summary>
		/// 013 or 023
		/// </summary>
		public enum IkkatsuType
		{
			/// <summary>
			/// 委託先請求情報
			/// </summary>
			Itaku = 1,

			/// <summary>
			/// 資格確認（保険）
			/// </summary>
			Shikaku = 2,

			/// <summary>
			/// 訪問
			/// </summary>
			Houmon = 4,
			/// <summary>
			/// オンライン診療
			/// </summary>
			Online = 8,
		}

		// フィールド
		private string fileName;
		private int resultKind;
		private OSKXmlReader014 reader014;
		private IkkatsuType type;


		// プロパティ
		/// <summary>
		/// 結果XMLファイル名
		/// </summary>
		public string FileName
		{
			get
			{
				return fileName;
			}
		}

		/// <summary>
		/// 結果区分
		/// </summary>
		public int ResultKind
		{
			get
			{
				return resultKind;
			}
		}

		/// <summary>
		/// 一括取得upload時の結果情報
		/// </summary>
		/// <param name="fileName">結果ファイル名</param>
		/// <param name="type">013or023のどちらか</param>
		public IkkatsuUploadResult(string fileName, IkkatsuType type)
		{
			this.fileName = fileName;
			// ResultKind is the enum's numeric value, 1, 2, 4 or 8, which are single bits.
			this.resultKind = (int)type;
			this.type = type;
			// The file is read at construction, so a missing or unreadable result file fails here
			// rather than on later property access.
			ReadXml();
		}

		/// <summary>
		/// 結果XMLを再読込する
		/// </summary>
		public void ReadXml()
		{
			// A new reader replaces the old one, so the reception number and time always come from
			// the file as it is now.
			reader014 = new OSKXmlReader014(fileName);
			reader014.Update();
		}

		/// <summary>
		/// 受付番号
		/// </summary>
		public string ReceptionNumber
		{
			get
			{
				return reader014.ReceptionNumber;
			}
		}

		/// <summary>
		/// 受付日時
		/// </summary>
		public string ReceptionDateTime
		{
			get
			{
				return reader014.ReceptionDateTime;
			}
		}

	}
}
