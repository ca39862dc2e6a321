/*
 * Builds one patient's home-visit eligibility inquiry on top of OSKXmlWriter001. It reuses that
 * class's constructor and search-info builder, adds the confirmation date to the header, and
 * appends a MedicalTreatmentFlag of "2" after the search info. MakeXMLCore both returns the
 * document and stores its text on oli.RequestXml. The reply arrives as a ZIP named after
 * ResXmlName and is read by OSKXmlReader026.
 */
using System.Xml;

namespace OnLineSK
{
	/// <summary>
	/// 個別要求電文資格確認（照会）_訪問診療等　OQSsihvq01req: the eligibility inquiry of one
	/// patient for a home visit; the reply comes back as a ZIP.
	/// </summary>
	class OSKXmlWriter025 : OSKXmlWriter001
	{
		public OSKXmlWriter025(OnLineInfo oli, OnLineInfoArray oliArr)
			: base(oli, oliArr)
		{
		}

		public override XmlDocument MakeXMLCore(out string fileName)
		{
			XmlDocument doc = new XmlDocument();
			XmlDeclaration decl = doc.CreateXmlDeclaration("1.0", "UTF-8", "no");
			doc.AppendChild(decl);

			XmlElement xlement = doc.CreateElement("XmlMsg");
			xlement.InnerText = "資格確認要求（訪問診療等） OQSsihvq01req OQS-IF-025";
			doc.AppendChild(xlement);

			//ヘッダ
			XmlElement mh = doc.CreateElement("MessageHeader");
			xlement.AppendChild(mh);
			XmlElement qc = doc.CreateElement("QualificationConfirmationDate");
			mh.AppendChild(qc);
			// The confirmation date comes from the patient's base record and is written as
			// yyyyMMdd.
			qc.InnerText = oli.SKBase.ShikakuKakuninbi.ToString("yyyyMMdd");
			XmlElement mic = doc.CreateElement("MedicalInstitutionCode");
			mh.AppendChild(mic);
			mic.InnerText = OnLineSKBase.IryoukikanBango;
			XmlElement afi = doc.CreateElement("ArbitraryFileIdentifier");
			mh.AppendChild(afi);
			fileIdentifer = MakeFileIdentifer_PID("OQSsihvq01req_", oli.PebufCurrent.pidnum);
			afi.InnerText = fileIdentifer;

			XmlElement mb = doc.CreateElement("MessageBody");
			xlement.AppendChild(mb);
			mb.AppendChild(this.MakeXML_QualificationConfirmSearchInfo(oli, doc));

			//MedicalTreatmentFlag 訪問診療等
			XmlElement mtf = doc.CreateElement("MedicalTreatmentFlag");
			// Here the flag is a direct child of MessageBody, not of the search-info element as in
			// the 021 request.
			mtf.InnerText = "2";
			mb.AppendChild(mtf);

			fileName = MakeFileIdentifer("OQSsihvq01req_") + ".xml";
			// Keeps the exact XML text that was sent on the patient's info object, alongside the
			// returned document.
			oli.RequestXml = doc.InnerXml;
			return doc;
		}

		public override OSKXmlReader GetReader()
		{
			return new OSKXmlReader026(this);
		}

		public override bool IsZIP
		{
			get { return true; }
		}

		/// <summary>
		/// The reply ZIP's name in the result folder.
		/// </summary>
		public override string ZIPName
		{
			// Swaps ".xml" for ".zip" in ResXmlName, so the ZIP follows the reply's name.
			get { return ResXmlName.Replace(".xml", ".zip"); }
		}
	}
}
