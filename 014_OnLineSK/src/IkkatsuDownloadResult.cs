namespace OnLineSK
{
	/// <summary>
	/// download時の一括取得結果（015, 019, 023）
	/// </summary>
	public class IkkatsuDownloadResult
	{
		/// <summary>
		/// 015, 019 or 023; the values are the kind bits of ReadMultiDownloadResult
		/// </summary>
		public enum IkkatsuType
		{
			/// <summary>
			/// 委託先請求情報
			/// </summary>
			Itaku = 1,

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
		private OSKXmlReader016 reader016;

		/// <summary>
		/// 結果XMLファイル名
		/// </summary>
		public string FileName
		{
			get { return fileName; }
		}

		/// <summary>
		/// 結果区分
		/// </summary>
		public int ResultKind
		{
			get { return resultKind; }
		}

		/// <summary>
		/// 一括取得download時の結果情報; the file is read here, by the reader of its kind
		/// </summary>
		/// <param name="fileName">結果ファイル名</param>
		/// <param name="type">015, 019, 023のいずれか</param>
		public IkkatsuDownloadResult(string fileName, IkkatsuType type)
		{
			this.fileName = fileName;
			this.resultKind = (int)type;
			if (type == IkkatsuType.Houmon)
			{
				reader016 = new OSKXmlReader020(fileName);
			}
			else if (type == IkkatsuType.Online)
			{
				reader016 = new OSKXmlReader024(fileName);
			}
			else
			{
				reader016 = new OSKXmlReader016(fileName);
			}
			reader016.Update();
		}

		/// <summary>
		/// 受付番号
		/// </summary>
		public string ReceptionNumber
		{
			get { return reader016.ReceptionNumber; }
		}

		/// <summary>
		/// 処理実行日時
		/// </summary>
		public string ProcessExecutionTime
		{
			get { return reader016.ProcessExecutionTime; }
		}

		/// <summary>
		/// 診療年月
		/// </summary>
		public string MedicalTreatmentMonth
		{
			get { return reader016.MedicalTreatmentMonth; }
		}

		/// <summary>
		/// 同意日（開始、終了）
		/// </summary>
		public string ConsentDateFrom
		{
			get { return reader016.ConsentDateFrom; }
		}

		public string ConsentDateTo
		{
			get { return reader016.ConsentDateTo; }
		}

		/// <summary>
		/// 受診日（開始、終了）
		/// </summary>
		public string ExaminationDateFrom
		{
			get { return reader016.ExaminationDateFrom; }
		}

		public string ExaminationDateTo
		{
			get { return reader016.ExaminationDateTo; }
		}
	}
}
