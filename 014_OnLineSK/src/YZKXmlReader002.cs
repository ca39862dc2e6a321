using System;
using System.IO;
using System.Xml;

namespace OnLineSK
{
	/// <summary>
	/// 薬剤情報閲覧応答 YZKsiquc01res: the reply (XML, PDF or both) to YZKXmlWriter001. The files are
	/// kept per patient in the storage folders as YAKUZAI_pid_start_end.xml and
	/// YAKUZAI_pid_yyyyMMddHHmmss.pdf, or under SHINRYO_ when the request asked for treatment
	/// information (MedicalTreatmentFlag).
	/// </summary>
	internal class YZKXmlReader002 : OSKXmlReader
	{
		private OnLineInfo oli;

		public YZKXmlReader002(YZKXmlWriter001 writer001)
		{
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
			string prefix = (RequestedFlag(this.oli) != 0) ? "SHINRYO" : "YAKUZAI";
			string name;
			if (isPDF)
			{
				name = StampName(prefix, this.oli) + ".pdf";
			}
			else
			{
				// 提供期間: the months asked for, up to this month when no end was given
				string start = (this.oli.YJStart.Year > 1900) ? this.oli.YJStart.ToString("yyyyMM") : "0";
				string end = (this.oli.YJEnd.Year > 1900) ? this.oli.YJEnd.ToString("yyyyMM") : DateTime.Now.ToString("yyyyMM");
				name = prefix + "_" + this.oli.PebufCurrent.pidnum + "_" + start + "_" + end + ".xml";
			}
			string dest = StoreFile(orgFile, folder, this.oli, name, bMove);
			if (!isPDF)
			{
				this.oli.ResultXmlFile = dest;
			}
		}

		/// <summary>
		/// The MedicalTreatmentFlag the request was sent with (0 when it had none).
		/// </summary>
		internal static int RequestedFlag(OnLineInfo oli)
		{
			if (string.IsNullOrEmpty(oli.RequestXml))
			{
				return 0;
			}
			XmlDocument request = new XmlDocument();
			request.LoadXml(oli.RequestXml);
			return Util.NodeValueInt(request, "/XmlMsg/MessageBody/MedicalTreatmentFlag", 0);
		}

		internal static string StampName(string prefix, OnLineInfo oli)
		{
			return prefix + "_" + oli.PebufCurrent.pidnum + "_" + DateTime.Now.ToString("yyyyMMddHHmmss");
		}

		/// <summary>
		/// Moves or copies the file into the patient's folder under name, replacing a file of that
		/// name, and gives the new path.
		/// </summary>
		internal static string StoreFile(string orgFile, string folder, OnLineInfo oli, string name, bool bMove)
		{
			string destFolder = Util.MakeHozonFolder(folder, (int)oli.PebufCurrent.pidnum);
			Directory.CreateDirectory(destFolder);
			string dest = destFolder + "\\" + name;
			if (File.Exists(dest))
			{
				File.Delete(dest);
			}
			if (bMove)
			{
				File.Move(orgFile, dest);
			}
			else
			{
				File.Copy(orgFile, dest);
			}
			return dest;
		}
	}
}
