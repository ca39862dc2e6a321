using System.Xml;

namespace OnLineSK
{
	/// <summary>
	/// 一括照会 結果応答 OQSmuquc02res: the results of a bulk inquiry (005), one BulkConfirmUnit per
	/// patient, matched to the patients by the ArbitraryIdentifier each was sent with.
	/// </summary>
	internal class OSKXmlReader008 : OSKXmlReader
	{
		private OnLineInfoArray oliArr;

		public OSKXmlReader008(OSKXmlWriter007 writer007)
		{
			this.fileIdentifer = writer007.FileIdentifer;
			this.oliArr = writer007.Info;
		}

		public override void Update()
		{
			if (this.doc == null)
			{
				return;
			}
			XmlNode headerNode = this.doc.SelectSingleNode("/XmlMsg/MessageHeader");
			foreach (XmlNode unit in this.doc.SelectNodes("/XmlMsg/MessageBody/BulkConfirmUnit"))
			{
				string arbitraryIdentifier = Util.NodeValueStr(unit, "ArbitraryIdentifier");
				XmlNode resNode = unit.SelectSingleNode("ResultList/ResultOfQualificationConfirmation");
				foreach (OnLineInfo oli in this.oliArr)
				{
					if (oli.ArbitraryFileIdentifier != arbitraryIdentifier)
					{
						continue;
					}
					this.UpdateBasicInfo(oli, headerNode, unit);
					if (resNode != null)
					{
						oli.SetNode(resNode);
						UpdateHobuf(oli, resNode);
						UpdatePerb(oli, resNode);
						oli.MakeChangeInfo();
					}
				}
			}
		}
	}
}
