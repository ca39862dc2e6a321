/*
 * Reads an OQS-IF-020 bulk reply and turns each result in it into its own OnLineInfo. The string
 * constructor loads the file at once, while the writer019 constructor only copies the reception
 * number and loads nothing. MakeOnlineInfoArray fills a copy of the base info from each
 * ResultOfQualificationConfirmation and stores a small standalone XmlMsg holding just that result.
 * Both Update and MakeOnlineInfoArray read the consent date range from the search info.
 */
using System.Linq;
using System.Xml;

namespace OnLineSK
{
	/// <summary>
	/// オンライン資格確認
	/// 委託先資格情報の一括取得応答結果取得要求 OQSmutic03req
	/// OQS-IF-020
	/// </summary>
	class OSKXmlReader020 : OSKXmlReader016
	{
		private OSKXmlWriter019 writer019;

		/// <summary>
		/// コンストラクタ
		/// </summary>
		/// <param name="writer019">OQSmutic03req</param>
		public OSKXmlReader020(OSKXmlWriter019 writer019)
		{
			this.writer019 = writer019;
			receptionNumber = writer019.ReceptionNumber;
		}

		/// <summary>
		/// 結果ファイルを指定するコンストラクタ
		/// </summary>
		/// <param name="fileName"></param>
		public OSKXmlReader020(string fileName)
		{
			Logger.LogOut("OSKXmlReader020 Constructor In fileName=");
			xmlPath = fileName;
			doc = new XmlDocument();
			Logger.LogOut("OSKXmlReader020 Constructor Before doc.Load");
			// XmlDocument.Load throws here on a missing file or malformed XML, so a bad path fails
			// during construction.
			doc.Load(fileName);
			Logger.LogOut("OSKXmlReader020 Constructor After doc.Load");
		}

		/// <summary>
		/// 結果XMLファイルにあるinfoからOnLineInfoArrayを作る
		/// </summary>
		/// <param name="skbase"></param>
		/// <param name="baseOli">配列の0番にもらうoliに患者情報、送信者情報をいれる。</param>
		/// <returns></returns>
		public override OnLineInfoArray MakeOnlineInfoArray(OnLineSKBase skbase, OnLineInfo baseOli)
		{
			OnLineInfoArray ret = new OnLineInfoArray();
			// With no BulkConfirmUnit the loops are skipped and an empty array comes back, but the
			// consent dates below are still read.
			XmlNodeList nlBody = doc.SelectNodes(@"/XmlMsg/MessageBody/BulkConfirmUnit");
			foreach (XmlNode xn in nlBody)
			{
				XmlNodeList result = xn.SelectNodes("ResultList");
				// A unit may hold several ResultList nodes, and each one yields its own
				// OnLineInfo, so two units with three lists between them give three entries.
				foreach (XmlNode xnResult in result)
				{
					var oli = new OnLineInfo(skbase);
					baseOli.ClonePH(ref oli);
					// ResultOfQualificationConfirmation
					var n = xnResult.SelectSingleNode("ResultOfQualificationConfirmation");
					OSKXmlReader.UpdatePerb(oli, n);
					OSKXmlReader.UpdateHobuf(oli, n);
					// xmlを更新
					oli.SetNode(n);
					oli.SetXML(doc);
					oli.MakeChangeInfo();
					// 結果XMLを保存
					XmlDocument newDoc = new XmlDocument();
					XmlElement xmlMsg = newDoc.CreateElement(@"XmlMsg");
					newDoc.AppendChild(xmlMsg);

					// ヘッダー
					var mhText = doc.SelectSingleNode(@"/XmlMsg/MessageHeader").InnerXml;
					XmlElement messageHeader = newDoc.CreateElement(@"MessageHeader");
					messageHeader.InnerXml = mhText;
					xmlMsg.AppendChild(messageHeader);

					// ボディー
					XmlElement messageBody = newDoc.CreateElement(@"MessageBody");
					xmlMsg.AppendChild(messageBody);
					// ResultList
					XmlElement resultList = newDoc.CreateElement(@"ResultList");
					messageBody.AppendChild(resultList);
					// ResultOfQualificationConfirmation
					var resultOfQC = newDoc.CreateElement(@"ResultOfQualificationConfirmation");
					resultOfQC.InnerXml = n.InnerXml;
					resultList.AppendChild(resultOfQC);
					// 公害を取る
					var mktis = resultOfQC.SelectNodes(@"MedicalTicketInfo");      // 複数ある
					// PublicExpenseResultList
					var perl = newDoc.CreateElement(@"PublicExpenseResultList");
					// ToList takes a snapshot of the nodes before they are removed from
					// resultOfQC. Two MedicalTicketInfo nodes end up together under one
					// PublicExpenseResultList at the end of resultOfQC; with none, no
					// PublicExpenseResultList is added.
					foreach (XmlNode xnMti in mktis.Cast<XmlNode>().ToList())
					{
						resultOfQC.RemoveChild(xnMti);        // 子ノードを削除
						perl.AppendChild(xnMti);
						resultOfQC.AppendChild(perl);
					}

					ChildNodeNameConv(newDoc, resultOfQC);
					oli.ResultXml = newDoc.InnerXml;
					// ReferenceNumber and QualificationValidity are looked up on the unit node xn,
					// and ReasonOfLoss on the result node n.
					oli.ReferenceUpdate = Util.NodeValueStr(xn, @"ReferenceNumber");
					oli.Result = Util.NodeValueInt(xn, @"QualificationValidity", oli.Result);
					oli.Reason = Util.NodeValueStr(n, @"ReasonOfLoss", "");

					ret.Add(oli);
				}
			}

			{
				// These are the same lookups as in Update; a missing node leaves the field with
				// its earlier value.
				XmlNode xnConsentDateFrom = doc.SelectSingleNode("/XmlMsg/MessageBody/QualificationConfirmSearchInfo/ConsentDateFrom");
				if (xnConsentDateFrom != null)
					consentDateFrom = xnConsentDateFrom.InnerText;

				XmlNode xnConsentDateTo = doc.SelectSingleNode("/XmlMsg/MessageBody/QualificationConfirmSearchInfo/ConsentDateTo");
				if (xnConsentDateTo != null)
					consentDateTo = xnConsentDateTo.InnerText;
			}

			return ret;
		}

		/// <summary>
		/// 結果ファイルの取得できる情報を取得する
		/// </summary>
		public override void Update()
		{
			// The base values are read first, and the consent range is added after them.
			base.Update();

			XmlNode xnConsentDateFrom = doc.SelectSingleNode("/XmlMsg/MessageBody/QualificationConfirmSearchInfo/ConsentDateFrom");
			if (xnConsentDateFrom != null)
				consentDateFrom = xnConsentDateFrom.InnerText;

			XmlNode xnConsentDateTo = doc.SelectSingleNode("/XmlMsg/MessageBody/QualificationConfirmSearchInfo/ConsentDateTo");
			if (xnConsentDateTo != null)
				consentDateTo = xnConsentDateTo.InnerText;

		}


	}
}
