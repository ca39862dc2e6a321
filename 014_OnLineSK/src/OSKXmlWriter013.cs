/*
 * Builds the OQS-IF-013 bulk request for one treatment month. The header holds the institution
 * code and a newly made file identifier, and the body holds the month as yyyyMM. MakeXMLCore
 * returns the document and passes back a file name formed from that identifier. GetReader pairs
 * the request with an OSKXmlReader014, and StartTime holds the construction time until
 * SetStartTime replaces it.
 */
using System;
using System.Xml;

namespace OnLineSK
{
	/// <summary>
	/// オンライン資格確認
	/// 委託先資格情報の一括取得要求 OQSmutic01req
	/// OQS-IF-013
	/// </summary>
	class OSKXmlWriter013 : OSKXmlWriter
	{
		private DateTime month;
		private DateTime startTime = DateTime.Now;

		public OSKXmlWriter013(DateTime month)
		{
			this.month = month;
		}

		public override DateTime StartTime
		{
			get
			{
				return startTime;
			}
		}

		public override void SetStartTime(DateTime startTime)
		{
			this.startTime = startTime;
		}

		/// <summary>
		/// XMLファイルを作成
		/// </summary>
		/// <param name="fileName">作成したXMLファイル名</param>
		/// <returns>XMLファイル</returns>
		public override XmlDocument MakeXMLCore(out string fileName)
		{
			//
			// XMLファイルヘッダー
			//
			XmlDocument doc = new XmlDocument();
			XmlDeclaration decl = doc.CreateXmlDeclaration(@"1.0", @"UTF-8", @"no");
			doc.AppendChild(decl);
			XmlElement xmlMsg = doc.CreateElement(@"XmlMsg");
			// This text becomes the first child of XmlMsg, ahead of the MessageHeader and
			// MessageBody added below.
			xmlMsg.InnerText = "委託先資格情報の一括取得要求 OQSmutic01req OQS-IF-013";
			doc.AppendChild(xmlMsg);

			//
			// MessageHeader
			//
			// ヘッダ
			XmlElement messageHeader = doc.CreateElement(@"MessageHeader");
			xmlMsg.AppendChild(messageHeader);
			// 医療機関コード
			XmlElement medicalInstitutionCode = doc.CreateElement(@"MedicalInstitutionCode");
			messageHeader.AppendChild(medicalInstitutionCode);
			medicalInstitutionCode.InnerText = OnLineSKBase.IryoukikanBango;       // 医療機関コード
			// リクエストファイル識別番号
			XmlElement arbitraryFileIdentifier = doc.CreateElement(@"ArbitraryFileIdentifier");
			messageHeader.AppendChild(arbitraryFileIdentifier);
			// The identifier is stored in the inherited field, which the file name at the end
			// reuses, so it has to be set before that step.
			fileIdentifer = MakeFileIdentifer("OQSmutic01req_");
			arbitraryFileIdentifier.InnerText = fileIdentifer;     // リクエストファイル識別番号

			//
			// MessageBody
			//
			// ボディ
			XmlElement messageBody = doc.CreateElement(@"MessageBody");
			xmlMsg.AppendChild(messageBody);
			//　資格確認一括検索情報
			XmlElement qualificationConfirmSearchInfo = doc.CreateElement(@"QualificationConfirmSearchInfo");
			messageBody.AppendChild(qualificationConfirmSearchInfo);
			//　資格確認月度
			XmlElement medicalTreatmentMonth = doc.CreateElement(@"MedicalTreatmentMonth");
			qualificationConfirmSearchInfo.AppendChild(medicalTreatmentMonth);
			// Only the year and month are kept and the day and time are dropped, so every day of a
			// given month gives the same six digits.
			medicalTreatmentMonth.InnerText = month.ToString("yyyyMM");



			//
			// 最後にファイル名を設定
			//
			// the identifier, by which the download (015) and its unpacking find this request's reply
			fileName = fileIdentifer + ".xml";

			return doc;
		}

		/// <summary>
		/// OSKXmlReaderを取得する
		/// </summary>
		/// <returns></returns>
		public override OSKXmlReader GetReader()
		{
			return new OSKXmlReader014(this);
		}

		public override bool IsIkkatsu
		{
			get
			{
				return true;
			}
		}

	}
}
