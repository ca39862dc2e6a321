/*
 * Builds a small request XML holding the medical institution code and a reception number. The file
 * identifier and the info array come from an OSKXmlWriter005, and the reception number comes from
 * an OSKXmlReader006, so both must exist before construction. MakeXMLCore writes
 * XmlMsg/MessageHeader/MedicalInstitutionCode and XmlMsg/MessageBody/ReceptionNumber and names the
 * file with the OQSmuquc02req_ prefix. GetReader pairs this writer with an OSKXmlReader008 for the
 * next step.
 */
using System;
using System.Xml;

namespace OnLineSK
{
	internal class OSKXmlWriter007 : OSKXmlWriter
	{
		OnLineInfoArray oliArr;

		string receptionNumber;

		public OnLineInfoArray Info
		{
			get { return this.oliArr; }
		}

		public override DateTime StartTime
		{
			// Reads through the info array taken from the 005 writer, so both writers report that
			// array's start time.
			get { return this.oliArr.StartTime; }
		}

		public override string ReceptionNumber
		{
			get { return this.receptionNumber; }
		}

		// constructor
		public OSKXmlWriter007(OSKXmlWriter005 writer005, OSKXmlReader006 reader006)
		{
			this.fileIdentifer = writer005.FileIdentifer;
			this.receptionNumber = reader006.ReceptionNumber;
			this.oliArr = writer005.Info;
		}

		public override XmlDocument MakeXMLCore(out string fileName)
		{
			XmlDocument xDoc = new XmlDocument();
			XmlDeclaration xDec = xDoc.CreateXmlDeclaration("1.0", "UTF-8", "no");
			xDoc.AppendChild(xDec);

			XmlElement xmlMsg = xDoc.CreateElement("XmlMsg");
			xDoc.AppendChild(xmlMsg);

			XmlElement messageHeader = xDoc.CreateElement("MessageHeader");
			xmlMsg.AppendChild(messageHeader);

			XmlElement miCode = xDoc.CreateElement("MedicalInstitutionCode");
			messageHeader.AppendChild(miCode);
			miCode.InnerText = OnLineSKBase.IryoukikanBango;

			XmlElement messageBody = xDoc.CreateElement("MessageBody");
			xmlMsg.AppendChild(messageBody);

			XmlElement rNumber = xDoc.CreateElement("ReceptionNumber");
			messageBody.AppendChild(rNumber);
			rNumber.InnerText = this.receptionNumber;

			// The file name and the identifier come from the fileIdentifer value copied in the
			// constructor, via the inherited MakeFileIdentifer.
			fileName = MakeFileIdentifer("OQSmuquc02req_") + ".xml";

			return xDoc;
		}

		public override OSKXmlReader GetReader()
		{
			return new OSKXmlReader008(this);
		}
	}
}
