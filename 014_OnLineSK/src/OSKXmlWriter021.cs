/*
 * Builds the bulk request for consented eligibility of online-treatment patients over a consent
 * range and an examination range. The constructor stores the four bounds. MakeXMLCore writes them
 * as yyyyMMdd elements through AddDate, with MedicalTreatmentFlag fixed at "3". It also makes a
 * file identifier that both the header and the returned file name use. GetReader pairs the request
 * with OSKXmlReader022.
 */
using System;
using System.Xml;

namespace OnLineSK
{
	/// <summary>
	/// 同意済資格情報一括取得要求（オンライン診療等） OQSmuonq01req OQS-IF-021: the patients who
	/// consented between the consent dates and were seen between the examination dates.
	/// </summary>
	class OSKXmlWriter021 : OSKXmlWriter
	{
		private DateTime consentFrom, consentTo, examinationFrom, examinationTo;
		/// <summary>
		/// Defaults to construction time until SetStartTime overwrites it.
		/// </summary>
		private DateTime startTime = DateTime.Now;

		public OSKXmlWriter021(DateTime consentFrom, DateTime consentTo, DateTime examinationFrom, DateTime examinationTo)
		{
			this.consentFrom = consentFrom;
			this.consentTo = consentTo;
			this.examinationFrom = examinationFrom;
			this.examinationTo = examinationTo;
		}

		public override DateTime StartTime
		{
			get { return startTime; }
		}

		public override void SetStartTime(DateTime startTime)
		{
			this.startTime = startTime;
		}

		public override XmlDocument MakeXMLCore(out string fileName)
		{
			XmlDocument doc = new XmlDocument();
			XmlDeclaration decl = doc.CreateXmlDeclaration("1.0", "UTF-8", "no");
			doc.AppendChild(decl);
			XmlElement xmlMsg = doc.CreateElement("XmlMsg");
			xmlMsg.InnerText = "同意済資格情報一括取得要求（オンライン診療等） OQSmuonq01req OQS-IF-021";
			doc.AppendChild(xmlMsg);

			// ヘッダ
			XmlElement messageHeader = doc.CreateElement("MessageHeader");
			xmlMsg.AppendChild(messageHeader);
			XmlElement medicalInstitutionCode = doc.CreateElement("MedicalInstitutionCode");
			messageHeader.AppendChild(medicalInstitutionCode);
			medicalInstitutionCode.InnerText = OnLineSKBase.IryoukikanBango;
			XmlElement arbitraryFileIdentifier = doc.CreateElement("ArbitraryFileIdentifier");
			messageHeader.AppendChild(arbitraryFileIdentifier);
			fileIdentifer = MakeFileIdentifer("OQSmuonq01req_");
			arbitraryFileIdentifier.InnerText = fileIdentifer;

			// ボディ
			XmlElement messageBody = doc.CreateElement("MessageBody");
			xmlMsg.AppendChild(messageBody);
			XmlElement searchInfo = doc.CreateElement("QualificationConfirmSearchInfo");
			messageBody.AppendChild(searchInfo);
			// The dates are appended in this order, consent range before examination range, inside
			// QualificationConfirmSearchInfo.
			AddDate(doc, searchInfo, "ConsentDateFrom", consentFrom);
			AddDate(doc, searchInfo, "ConsentDateTo", consentTo);
			AddDate(doc, searchInfo, "ExaminationDateFrom", examinationFrom);
			AddDate(doc, searchInfo, "ExaminationDateTo", examinationTo);
			// オンライン診療等
			XmlElement flag = doc.CreateElement("MedicalTreatmentFlag");
			searchInfo.AppendChild(flag);
			// Unlike the home-visit request, the flag sits inside QualificationConfirmSearchInfo,
			// after the four dates.
			flag.InnerText = "3";

			fileName = fileIdentifer + ".xml";
			return doc;
		}

		private static void AddDate(XmlDocument doc, XmlElement parent, string name, DateTime date)
		{
			XmlElement element = doc.CreateElement(name);
			parent.AppendChild(element);
			// Only the date part is written as eight digits; the time of day is dropped.
			element.InnerText = date.ToString("yyyyMMdd");
		}

		public override OSKXmlReader GetReader()
		{
			return new OSKXmlReader022(this);
		}

		public override bool IsIkkatsu
		{
			get { return true; }
		}
	}
}
