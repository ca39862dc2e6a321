/*
 * Builds the online-consultation variant of the individual request. It reuses the base writer's
 * record and array but writes its own root text and identifier prefix, and adds a
 * MedicalTreatmentFlag after the search info. Its own MakeXML_QualificationConfirmSearchInfo
 * writes insurance info, the birthdate, an arbitrary identifier that is also saved on the record,
 * and two display flags. GetReader pairs it with OSKXmlReader028.
 */
using System.Windows.Forms;
using System.Xml;

namespace OnLineSK
{
	/// <summary>
	/// 個別要求電文資格確認（照会）_オンライン診療・服薬指導等　OQSsionq01req
	/// </summary>
    /// 
    class OSKXmlWriter027 : OSKXmlWriter001
    {
        /// <summary>
        /// Holds the file name from the most recent MakeXMLCore call; this class only assigns it.
        /// </summary>
        private string fileName_this;

        public OSKXmlWriter027(OnLineInfo oli, OnLineInfoArray oliArr)
            : base(oli, oliArr)
        {
            ;
        }

        public override XmlDocument MakeXMLCore(out string fileName)
        {
            XmlDocument doc = new XmlDocument();
            //宣言
            XmlDeclaration decl = doc.CreateXmlDeclaration("1.0", "UTF-8", "no");
            doc.AppendChild(decl);

            //ルート
            XmlElement xlement = doc.CreateElement("XmlMsg");
            //何の電文か
            xlement.InnerText = "資格確認要求（オンライン診療等） OQSsionq01req OQS-IF-027";   //OQSによる追加要素
            doc.AppendChild(xlement);

            //ヘッダ
            XmlElement mh = doc.CreateElement("MessageHeader");
            xlement.AppendChild(mh);
            XmlElement qc = doc.CreateElement("QualificationConfirmationDate");
            mh.AppendChild(qc);
            //照会対象日時
            qc.InnerText = oli.SKBase.ShikakuKakuninbi.ToString("yyyyMMdd");
            XmlElement mic = doc.CreateElement("MedicalInstitutionCode");
            mh.AppendChild(mic);
            mic.InnerText = OnLineSKBase.IryoukikanBango;
            XmlElement afi = doc.CreateElement("ArbitraryFileIdentifier");
            mh.AppendChild(afi);
            // The header identifier uses the same pidnum-based scheme as the base writer, under
            // this request's own prefix.
            fileIdentifer = MakeFileIdentifer_PID("OQSsionq01req_", oli.PebufCurrent.pidnum);   //OQSは同一レセ電番号は同一日には存在しない前提で、ファイル識別子をレセ電番号にしている
            //ファイル識別子
            afi.InnerText = fileIdentifer;

            XmlElement mb = doc.CreateElement("MessageBody");
            xlement.AppendChild(mb);

            //QualificationConfirmSearchInfo
            XmlNode qcsi = this.MakeXML_QualificationConfirmSearchInfo(oli, doc);
            mb.AppendChild(qcsi);

            //MedicalTreatmentFlag
            XmlElement mtf = doc.CreateElement("MedicalTreatmentFlag");
            // A fixed value, written after the search info so it follows that element inside
            // MessageBody.
            mtf.InnerText = "3";
            mb.AppendChild(mtf);

            // Like the base writer, the file name omits the pidnum, so it can differ from the
            // header identifier.
            fileName = MakeFileIdentifer("OQSsionq01req_") + ".xml";
            fileName_this = fileName;

            //保存電文XML
            oli.RequestXml = doc.InnerXml;

            return doc;
        }

        /// <summary>
        /// Declared without override, so calls made through this class, including the one in
        /// MakeXMLCore above, use this version.
        /// </summary>
        protected XmlNode MakeXML_QualificationConfirmSearchInfo(OnLineInfo oli, XmlDocument doc)
        {
            XmlElement qcsi = doc.CreateElement("QualificationConfirmSearchInfo");

            //被保険者情報
            this.MakeXML_HokenInfo(oli, doc, qcsi, false, false);

            //生年月日
            XmlElement b = doc.CreateElement("Birthdate");
            qcsi.AppendChild(b);
            // The birthdate uses the same eight-digit year, month, day format as the header date.
            b.InnerText = oli.PebufCurrent.pbirth.ToString("yyyyMMdd");

            //全種レセ電任意記入欄
            XmlElement ai = doc.CreateElement("ArbitraryIdentifier");
            qcsi.AppendChild(ai);
            // The identifier is generated once and that single value goes into both the XML and
            // the record, so the two always agree.
            string tmpArbitraryIdentifer = MakeArbitraryIdentifer(oli);
            ai.InnerText = tmpArbitraryIdentifer;
            oli.ArbitraryFileIdentifier = tmpArbitraryIdentifer;

            //限度額適用認定証関連情報提供フラグ
            XmlElement c = doc.CreateElement("LimitApplicationCertificateRelatedDisplayFlg");
            // The flag text is whatever the record's value gives from ToString, so this element
            // can differ between patients.
            c.InnerText = oli.GendogakutekiyoNinteishoTeikyo.ToString();
            qcsi.AppendChild(c);

            //特定疾病療養受療証一覧表示フラグ
            XmlElement d = doc.CreateElement("SpecificDiseasesCertificateListDisplayFlg");
            // Unlike the previous flag, this one is always "1" whatever the record holds.
            d.InnerText = "1";  //1固定
            qcsi.AppendChild(d);

            return qcsi;
        }

        public override OSKXmlReader GetReader()
        {
            // Returns the reader for this request's response, built from this writer.
            return new OSKXmlReader028(this);
        }
    }
}
