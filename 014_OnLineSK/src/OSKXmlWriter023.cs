/*
 * Builds the OQS-IF-023 download request that follows a 022 result. The constructor reads that
 * result file at once and keeps its reception number, which is the only data in the body; the
 * header carries just the institution code. The request file name and the ZIP name both come from
 * the 022 side, and GetReader pairs the request with an OSKXmlReader024.
 */
using System;
using System.Xml;

namespace OnLineSK
{
	/// <summary>
	/// オンライン資格確認
	/// 同意済資格情報一括取得ダウンロード要求（オンライン診療等）
	/// OQSmuonq02req OQS-IF-023
	/// </summary>
	class OSKXmlWriter023 : OSKXmlWriter
	{
		// フィールド
		private OSKXmlReader022 reader022;
		private string receptionNumber;
		private string fileName_this;
		private DateTime startTime = DateTime.Now;

		public OSKXmlWriter023(string fileName)
		{
			reader022 = new OSKXmlReader022(fileName);
			reader022.Update();
			receptionNumber = reader022.ReceptionNumber;
			fileName_this = fileName;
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

		public override XmlDocument MakeXMLCore(out string fileName)
		{
			//
			// XMLファイルヘッダー
			//
			XmlDocument doc = new XmlDocument();
			XmlDeclaration decl = doc.CreateXmlDeclaration(@"1.0", @"UTF-8", @"no");
			doc.AppendChild(decl);
			XmlElement xmlMsg = doc.CreateElement(@"XmlMsg");
			xmlMsg.InnerText = "同意済資格情報一括取得ダウンロード要求（オンライン診療等）OQSmuonq02req OQS-IF-023";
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
			medicalInstitutionCode.InnerText = OnLineSKBase.IryoukikanBango;        // 医療機関コード

			//
			// MessageBody
			//
			// ボディ
			XmlElement messageBody = doc.CreateElement(@"MessageBody");
			xmlMsg.AppendChild(messageBody);
			// 受付番号
			XmlElement rNumber = doc.CreateElement(@"ReceptionNumber");
			messageBody.AppendChild(rNumber);
			rNumber.InnerText = receptionNumber;				// 受付番号

			//
			// 最後にファイル名を設定
			//
			fileName = reader022.FileIdentifer.Replace("OQSmuonq01req_", "OQSmuonq02req_") + ".xml";

			// The file name above swaps the OQSmuonq01req_ prefix of the 022 identifier for
			// OQSmuonq02req_, so OQSmuonq01req_X becomes OQSmuonq02req_X.xml. An identifier
			// without that prefix passes through unchanged.
			return doc;
		}

		/// <summary>
		/// ZIPファイルが必要か
		/// </summary>
		public override bool IsZIP
		{
			get
			{
				return true;
			}
		}

		/// <summary>
		/// ZIPファイル名を返す
		/// </summary>
		public override string ZIPName
		{
			get
			{
				// String.Replace changes every ".xml" in the constructor's file name, not just the
				// extension, so "r.xml" gives "r.zip".
				return fileName_this.Replace(".xml", ".zip");  
			}
		}

		/// <summary>
		/// OSKXmlReaderを取得する
		/// </summary>
		/// <returns></returns>
		public override OSKXmlReader GetReader()
		{
			return new OSKXmlReader024(this);
		}

		public override bool IsIkkatsu		// 一括
		{
			get
			{
				return true;
			}
		}

	}
}
