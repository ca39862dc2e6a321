/*
 * Builds the request that withdraws viewing of one patient's information for one kind of
 * treatment. The header carries the institution code and an identifier that includes the patient
 * number. The body takes insurance details from the inherited MakeXML_HokenInfo, then the birth
 * date and the constructor's flag. The XML text is also kept on oli.RequestXml, and
 * OSKXmlReader038 reads the reply.
 */
using System.Xml;

namespace OnLineSK
{
	/// <summary>
	/// 閲覧取消要求 OQSsicnq01req: withdraws the viewing of one patient's information for the given
	/// kind of treatment; the reply carries only a processing result.
	/// </summary>
	class OSKXmlWriter037 : OSKXmlWriter001
	{
		private int medicalTreatmentFlag;

		public OSKXmlWriter037(OnLineInfo oli, OnLineInfoArray oliArr, int medicalTreatmentFlag)
			: base(oli, oliArr)
		{
			this.medicalTreatmentFlag = medicalTreatmentFlag;
		}

		public override XmlDocument MakeXMLCore(out string fileName)
		{
			XmlDocument doc = new XmlDocument();
			XmlDeclaration decl = doc.CreateXmlDeclaration("1.0", "UTF-8", "no");
			doc.AppendChild(decl);

			XmlElement xlement = doc.CreateElement("XmlMsg");
			xlement.InnerText = "閲覧取消要求 OQSsicnq01req OQS-IF-037";
			doc.AppendChild(xlement);

			//ヘッダ
			XmlElement mh = doc.CreateElement("MessageHeader");
			xlement.AppendChild(mh);
			XmlElement mic = doc.CreateElement("MedicalInstitutionCode");
			mh.AppendChild(mic);
			mic.InnerText = OnLineSKBase.IryoukikanBango;
			XmlElement afi = doc.CreateElement("ArbitraryFileIdentifier");
			mh.AppendChild(afi);
			fileIdentifer = MakeFileIdentifer_PID("OQSsicnq01req_", oli.PebufCurrent.pidnum);
			afi.InnerText = fileIdentifer;

			//被保険者情報、生年月日、診療区分
			XmlElement mb = doc.CreateElement("MessageBody");
			xlement.AppendChild(mb);
			// The insurance elements go straight into the body, so they come before Birthdate and
			// MedicalTreatmentFlag.
			this.MakeXML_HokenInfo(oli, doc, mb, false, false);
			XmlElement b = doc.CreateElement("Birthdate");
			mb.AppendChild(b);
			b.InnerText = oli.PebufCurrent.pbirth.ToString("yyyyMMdd");
			XmlElement mtf = doc.CreateElement("MedicalTreatmentFlag");
			mb.AppendChild(mtf);
			// The flag is written as its decimal digits: 3 gives "3".
			mtf.InnerText = medicalTreatmentFlag.ToString();

			fileName = MakeFileIdentifer("OQSsicnq01req_") + ".xml";
			oli.RequestXml = doc.InnerXml;
			return doc;
		}

		public override OSKXmlReader GetReader()
		{
			return new OSKXmlReader038(this);
		}
	}
}
