/*
 * Builds a request document from what an OSKXmlReader010 has read. The constructor copies that
 * reader's file identifier, reception number and info array; MakeXMLCore writes the institution
 * code and reception number into an XmlMsg document and returns the file name; GetReader pairs
 * this writer with an OSKXmlReader012.
 */
using System;
using System.Xml;

namespace OnLineSK
{
	class OSKXmlWriter011 : OSKXmlWriter
	{
		#region properties

		OnLineInfoArray oliArr;

		public OnLineInfoArray Info
		{
			get
			{
				return oliArr;
			}
		}

		string receptionNumber;

		public override DateTime StartTime
		{
			get
			{
				// Read through the shared info array, so it reflects the reader's Info at call
				// time.
				return oliArr.StartTime;
			}
		}

		public override string ReceptionNumber
		{
			get
			{
				return receptionNumber;
			}
		}

		#endregion

		public OSKXmlWriter011(OSKXmlReader010 reader010)
		{
			// Sets the inherited field from the reader, so MakeFileIdentifer below builds on the
			// same identifier.
			fileIdentifer = reader010.FileIdentifer;
			receptionNumber = reader010.ReceptionNumber;
			oliArr = reader010.Info;
		}

		public override XmlDocument MakeXMLCore(out string fileName)
		{
			XmlDocument doc = new XmlDocument();

			XmlDeclaration XMLd = doc.CreateXmlDeclaration("1.0", "UTF-8", "no");
			doc.AppendChild(XMLd);

			XmlElement XmlMsg = doc.CreateElement("XmlMsg");
			doc.AppendChild(XmlMsg);

			XmlElement MessageHeader = doc.CreateElement("MessageHeader");
			XmlMsg.AppendChild(MessageHeader);

			XmlElement MedicalInstitutionCode = doc.CreateElement("MedicalInstitutionCode");
			MessageHeader.AppendChild(MedicalInstitutionCode);
			MedicalInstitutionCode.InnerText = OnLineSKBase.IryoukikanBango;

			XmlElement MessageBody = doc.CreateElement("MessageBody");
			XmlMsg.AppendChild(MessageBody);

			XmlElement ReceptionNumber = doc.CreateElement("ReceptionNumber");
			MessageBody.AppendChild(ReceptionNumber);
			ReceptionNumber.InnerText = receptionNumber;

			// The name is returned through the out parameter alongside the document.
			fileName = MakeFileIdentifer("OQSmuimm02req_") + ".xml";
			return doc;
		}

		public override OSKXmlReader GetReader()
		{
			// Each call creates a new OSKXmlReader012 bound to this writer.
			return new OSKXmlReader012(this);
		}
	}
}
