using System.IO;
using System.Xml;

namespace OnLineSK
{
	/// <summary>
	/// オンライン資格確認
	/// 委託先資格情報の一括取得応答 OQSmutic01res (OQS-IF-014): the reception number and time of a
	/// bulk acquisition request. Also the base of the home-visit (018) and online (022) replies,
	/// which have the same form. The files are kept in the bulk storage folder.
	/// </summary>
	internal class OSKXmlReader014 : OSKXmlReader, IIkkatsuReader
	{
		protected string receptionNumber = null;
		protected string receptionDateTime = null;

		protected OSKXmlReader014()
		{
		}

		public OSKXmlReader014(OSKXmlWriter013 writer013)
		{
			this.fileIdentifer = writer013.FileIdentifer;
		}

		/// <summary>
		/// 結果ファイルを指定するコンストラクタ; the file must exist and be well-formed.
		/// </summary>
		public OSKXmlReader014(string fileName)
		{
			LoadXML(fileName);
		}

		/// <summary>
		/// 受付番号
		/// </summary>
		public string ReceptionNumber
		{
			get { return this.receptionNumber; }
		}

		/// <summary>
		/// 受付日時
		/// </summary>
		public string ReceptionDateTime
		{
			get { return this.receptionDateTime; }
		}

		public override void Update()
		{
			if (this.doc == null)
			{
				return;
			}
			this.receptionNumber = Util.NodeValueStr(this.doc, "/XmlMsg/MessageBody/ReceptionNumber");
			this.receptionDateTime = Util.NodeValueStr(this.doc, "/XmlMsg/MessageBody/ReceptionDateTime");
		}

		public void CopyToHozonFolder(string orgFile, string multiFolder)
		{
			ToHozonFolder(orgFile, multiFolder, false);
		}

		public void MoveToHozonFolder(string orgFile, string multiFolder)
		{
			ToHozonFolder(orgFile, multiFolder, true);
		}

		/// <summary>
		/// A file of the same name in the folder is replaced.
		/// </summary>
		private void ToHozonFolder(string orgFile, string multiFolder, bool bMove)
		{
			string filePath = multiFolder + "\\" + Path.GetFileName(orgFile);
			if (File.Exists(filePath))
			{
				File.Delete(filePath);
			}
			if (bMove)
			{
				File.Move(orgFile, filePath);
			}
			else
			{
				File.Copy(orgFile, filePath);
			}
		}
	}

	/// <summary>
	/// 同意済資格情報一括取得応答（訪問診療等） OQSmuhvq01res (OQS-IF-018)
	/// </summary>
	internal class OSKXmlReader018 : OSKXmlReader014
	{
		public OSKXmlReader018(OSKXmlWriter017 writer017)
		{
			this.fileIdentifer = writer017.FileIdentifer;
		}

		public OSKXmlReader018(string fileName)
			: base(fileName)
		{
		}
	}

	/// <summary>
	/// 同意済資格情報一括取得応答（オンライン診療等） OQSmuonq01res (OQS-IF-022)
	/// </summary>
	internal class OSKXmlReader022 : OSKXmlReader014
	{
		public OSKXmlReader022(OSKXmlWriter021 writer021)
		{
			this.fileIdentifer = writer021.FileIdentifer;
		}

		public OSKXmlReader022(string fileName)
			: base(fileName)
		{
		}
	}
}
