using System.Xml;

namespace OnLineSK
{
	/// <summary>
	/// Reads the reply to the bulk reference-number registration (009), which gives only a reception
	/// number, and chains the request for its result (011).
	/// </summary>
	internal class OSKXmlReader010 : OSKXmlReader
	{
		private OnLineInfoArray oliArr;
		private string receptionNumber = null;

		public OSKXmlReader010(OSKXmlWriter009 writer009)
		{
			this.oliArr = writer009.Info;
			this.fileIdentifer = writer009.FileIdentifer;
		}

		public OnLineInfoArray Info
		{
			get { return this.oliArr; }
		}

		public string ReceptionNumber
		{
			get { return this.receptionNumber; }
		}

		public override void Update()
		{
			this.receptionNumber = Util.NodeValueStr(this.doc, "/XmlMsg/MessageBody/ReceptionNumber");
		}

		public override OSKXmlWriter GetNextWriter()
		{
			return new OSKXmlWriter011(this);
		}
	}
}
