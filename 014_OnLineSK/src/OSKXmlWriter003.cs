using System;
using System.Xml;

namespace OnLineSK
{
	/// <summary>
	/// 照会番号登録要求（個別） OQSsiimm01req: registers one patient's reference number, the single
	/// counterpart of OSKXmlWriter009.
	/// </summary>
	class OSKXmlWriter003 : OSKXmlWriter
	{
		protected OnLineInfo oli;

		public OnLineInfo Info
		{
			get { return oli; }
		}

		public OSKXmlWriter003(OnLineInfo oli)
		{
			this.oli = oli;
		}

		/// <summary>
		/// Replies are timed from the patient record's StartTime.
		/// </summary>
		public override DateTime StartTime
		{
			get { return oli.StartTime; }
		}

		public override XmlDocument MakeXMLCore(out string fileName)
		{
			XmlDocument doc = new XmlDocument();
			XmlDeclaration decl = doc.CreateXmlDeclaration("1.0", "UTF-8", "no");
			doc.AppendChild(decl);

			XmlElement root = doc.CreateElement("XmlMsg");
			root.InnerText = "照会番号登録要求 OQSsiimm01req OQS-IF-003";
			doc.AppendChild(root);

			// ヘッダー
			XmlElement headerNode = doc.CreateElement("MessageHeader");
			root.AppendChild(headerNode);
			XmlElement elementA = doc.CreateElement("MedicalInstitutionCode");
			headerNode.AppendChild(elementA);
			elementA.InnerText = OnLineSKBase.IryoukikanBango;
			XmlElement elementB = doc.CreateElement("ArbitraryFileIdentifier");
			headerNode.AppendChild(elementB);
			// The identifier is made during MakeXMLCore, so FileIdentifer and the file name exist
			// only after this call.
			this.fileIdentifer = this.MakeFileIdentifer("OQSsiimm01req_");
			elementB.InnerText = this.fileIdentifer;

			// MessageBody
			XmlElement messageBodyNode = doc.CreateElement("MessageBody");
			root.AppendChild(messageBodyNode);
			XmlElement registrationNode = doc.CreateElement("ReferenceNumberRegistrationInfo");
			messageBodyNode.AppendChild(registrationNode);
			XmlElement referenceNumberElement = doc.CreateElement("ReferenceNumber");
			registrationNode.AppendChild(referenceNumberElement);
			// As in the bulk request, a patient with no reference number is registered under the
			// patient number.
			if (String.IsNullOrEmpty(oli.ReferenceUpdate))
			{
				// A patient number of 101 gives the reference "101", which is also stored back on
				// the record.
				oli.ReferenceUpdate = oli.PebufCurrent.pidnum.ToString();
			}
			referenceNumberElement.InnerText = oli.ReferenceUpdate;
			this.MakeXML_HokenInfo(oli, doc, registrationNode, false, false);

			fileName = this.fileIdentifer + ".xml";
			oli.RequestXml = doc.InnerXml;
			return doc;
		}

		public override OSKXmlReader GetReader()
		{
			return new OSKXmlReader004(this);
		}
	}
}
