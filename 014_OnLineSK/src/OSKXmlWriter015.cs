/*
 * Builds the download request for the result of an earlier bulk request. The constructor reads the
 * given reply file with OSKXmlReader014 and keeps its reception number. MakeXMLCore puts that
 * number in the body beside the institution code, and takes the request's file name from the
 * reply's file identifier. The answer is expected as a ZIP named after the given file, and
 * OSKXmlReader016 reads it.
 */
using System;
using System.Xml;

namespace OnLineSK
{
	/// <summary>
	/// オンライン資格確認
	/// 委託先資格情報の一括取得ダウンロード要求 OQSmutic02req
	/// OQS-IF-015: asks for the result of an 013 request, named by the reception number in its 014
	/// reply file; the result comes back as a ZIP.
	/// </summary>
	class OSKXmlWriter015 : OSKXmlWriter
	{
		private OSKXmlReader014 reader014;
		private string receptionNumber;
		private string fileName_this;
		/// <summary>
		/// Defaults to the moment the writer is constructed; SetStartTime replaces it.
		/// </summary>
		private DateTime startTime = DateTime.Now;

		public OSKXmlWriter015(string fileName)
		{
			reader014 = new OSKXmlReader014(fileName);
			// The reply is parsed once, before its reception number is taken, so the number stays
			// fixed for this writer's lifetime.
			reader014.Update();
			receptionNumber = reader014.ReceptionNumber;
			fileName_this = fileName;
		}

		public override DateTime StartTime
		{
			get { return startTime; }
		}

		public override void SetStartTime(DateTime startTime)
		{
			this.startTime = startTime;
		}

		public override string ReceptionNumber
		{
			get { return receptionNumber; }
		}

		public override XmlDocument MakeXMLCore(out string fileName)
		{
			XmlDocument doc = new XmlDocument();
			XmlDeclaration decl = doc.CreateXmlDeclaration("1.0", "UTF-8", "no");
			doc.AppendChild(decl);
			XmlElement xmlMsg = doc.CreateElement("XmlMsg");
			xmlMsg.InnerText = "委託先資格情報の一括取得ダウンロード要求 OQSmutic02req OQS-IF-015";
			doc.AppendChild(xmlMsg);

			// ヘッダ
			XmlElement messageHeader = doc.CreateElement("MessageHeader");
			xmlMsg.AppendChild(messageHeader);
			XmlElement medicalInstitutionCode = doc.CreateElement("MedicalInstitutionCode");
			messageHeader.AppendChild(medicalInstitutionCode);
			medicalInstitutionCode.InnerText = OnLineSKBase.IryoukikanBango;

			// ボディ
			XmlElement messageBody = doc.CreateElement("MessageBody");
			xmlMsg.AppendChild(messageBody);
			XmlElement rNumber = doc.CreateElement("ReceptionNumber");
			messageBody.AppendChild(rNumber);
			rNumber.InnerText = receptionNumber;

			// The 013 prefix is swapped for the 015 one, so an identifier "OQSmutic01req_X" gives
			// "OQSmutic02req_X.xml". An identifier without that prefix only gains ".xml".
			fileName = reader014.FileIdentifer.Replace("OQSmutic01req_", "OQSmutic02req_") + ".xml";
			return doc;
		}

		public override bool IsZIP
		{
			get { return true; }
		}

		public override string ZIPName
		{
			// Every ".xml" in the given path becomes ".zip", so "A.xml" gives "A.zip".
			get { return fileName_this.Replace(".xml", ".zip"); }
		}

		public override OSKXmlReader GetReader()
		{
			return new OSKXmlReader016(this);
		}

		public override bool IsIkkatsu
		{
			get { return true; }
		}
	}
}
