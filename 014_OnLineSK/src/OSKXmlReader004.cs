/*
 * Reads the reply to the 003 writer's request and writes the results into that writer's
 * OnLineInfo. It fills the shared basic fields from the header and body, then fills the reference
 * number, the insurer number and a combined insured-card string.
 */
using Microsoft.VisualBasic;
using System.Xml;
namespace OnLineSK
{
	internal class OSKXmlReader004 : OSKXmlReader
	{
		private OnLineInfo oli;
		public OSKXmlReader004(OSKXmlWriter003 writer003)
		{
			this.fileIdentifer = writer003.FileIdentifer;
			this.oli = writer003.Info;
		}
		public override void Update()
		{
			XmlNode messageHeader = this.doc.SelectSingleNode("/XmlMsg/MessageHeader");
			XmlNode messageBody = this.doc.SelectSingleNode("/XmlMsg/MessageBody");
			base.UpdateBasicInfo(this.oli, messageHeader, messageBody);
			// Both ReferenceUpdate and ReferenceCurrent get the same reference number read from
			// the body.
			this.oli.ReferenceUpdate = (this.oli.ReferenceCurrent = Util.NodeValueStr(this.doc, "/XmlMsg/MessageBody/ReferenceNumberRegistrationInfo/ReferenceNumber"));
			XmlNode xmlNode = messageBody.SelectSingleNode("ReferenceNumberRegistrationInfo");
			this.oli.HobufUpdate.ho_no = Util.NodeValueStr(xmlNode, "InsurerNumber", this.oli.HobufUpdate.ho_no);
			// Narrow conversion turns full-width characters into half-width ones, so the insurer
			// and card values are stored in single-byte form.
			this.oli.HobufUpdate.ho_no = Strings.StrConv(this.oli.HobufUpdate.ho_no, VbStrConv.Narrow, 0);
			string symbol = "";
			string number = "";
			string branch = "";
			symbol = Util.NodeValueStr(xmlNode, "InsuredCardSymbol", "");
			number = Util.NodeValueStr(xmlNode, "InsuredIdentificationNumber", "");
			branch = Util.NodeValueStr(xmlNode, "InsuredBranchNumber", "");
			symbol = Strings.StrConv(symbol, VbStrConv.Narrow, 0);
			number = Strings.StrConv(number, VbStrConv.Narrow, 0);
			branch = Strings.StrConv(branch, VbStrConv.Narrow, 0);
			// The parts are joined with single spaces even when empty, e.g. "12", "345" and ""
			// give "12 345 ".
			this.oli.HobufUpdate.ho_hihono = symbol + " " + number + " " + branch;
		}
	}
}
