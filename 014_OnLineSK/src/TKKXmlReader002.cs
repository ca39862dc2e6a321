/*
 * Reads the health-checkup viewing reply and files it per patient. Update returns at once when no
 * document is loaded; otherwise it passes the header and body nodes to UpdateBasicInfo. The copy
 * and move entry points share ToHozonFolder, which names the file and stores it through
 * YZKXmlReader002's helpers. Only an XML file's new path is recorded on oli.ResultXmlFile.
 */
using System;
using System.Xml;

namespace OnLineSK
{
	/// <summary>
	/// 特定健診情報閲覧応答 TKKsiquc01res: the reply (XML, PDF or both) to TKKXmlWriter001, kept per
	/// patient in the storage folders as KENSHIN_pid_yyyyMMdd.xml and KENSHIN_pid_yyyyMMddHHmmss.pdf.
	/// </summary>
	internal class TKKXmlReader002 : OSKXmlReader
	{
		private OnLineInfo oli;

		public TKKXmlReader002(TKKXmlWriter001 writer001)
		{
			// The patient info and file identifier are taken from the writer that sent the
			// request.
			this.oli = writer001.Info;
			this.fileIdentifer = writer001.FileIdentifer;
		}

		public override void Update()
		{
			if (this.doc == null)
			{
				return;
			}
			XmlNode headerNode = this.doc.SelectSingleNode("/XmlMsg/MessageHeader");
			XmlNode bodyNode = this.doc.SelectSingleNode("/XmlMsg/MessageBody");
			this.UpdateBasicInfo(this.oli, headerNode, bodyNode);
		}

		public void CopyToHozonFolder(string orgFile, string folder, bool isPDF)
		{
			ToHozonFolder(orgFile, folder, isPDF, false);
		}

		public void MoveToHozonFolder(string orgFile, string folder, bool isPDF)
		{
			ToHozonFolder(orgFile, folder, isPDF, true);
		}

		private void ToHozonFolder(string orgFile, string folder, bool isPDF, bool bMove)
		{
			string name;
			if (isPDF)
			{
				name = YZKXmlReader002.StampName("KENSHIN", this.oli) + ".pdf";
			}
			else
			{
				// The XML name carries only the day, so a second XML stored for the same patient
				// on the same day replaces the first. A PDF's name carries the time down to the
				// second.
				name = "KENSHIN_" + this.oli.PebufCurrent.pidnum + "_" + DateTime.Now.ToString("yyyyMMdd") + ".xml";
			}
			string dest = YZKXmlReader002.StoreFile(orgFile, folder, this.oli, name, bMove);
			if (!isPDF)
			{
				// A PDF leaves ResultXmlFile untouched, so it keeps pointing at the last stored
				// XML.
				this.oli.ResultXmlFile = dest;
			}
		}
	}
}
