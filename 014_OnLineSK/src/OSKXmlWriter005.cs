/*
 * Builds one batch request XML for every record in an OnLineInfoArray. It writes a single shared
 * header and then one QualificationConfirmSearchInfo per record, in array order. The XML text is
 * saved on the array rather than on each record. GetReader pairs this writer with OSKXmlReader006.
 */
using System;
using System.Windows.Forms;
using System.Xml;
namespace OnLineSK
{
	/// <summary>
	/// 一括要求電文（資格・その他）　OQSmuquc01req
	/// </summary>
    /// 
    class OSKXmlWriter005 : OSKXmlWriter
    {
        protected OnLineInfoArray oliArr;
        private OnLineSKBase skbase;
        public OnLineInfoArray Info
        {
            get { return oliArr; }
        }

        public OSKXmlWriter005(OnLineInfoArray oliArr)
        {
            this.oliArr = oliArr;
        }

        public override DateTime StartTime
        {
            get
            {
                return oliArr.StartTime;
            }
        }

        public override XmlDocument MakeXMLCore(out string fileName)
        {
            XmlDocument doc = new XmlDocument();
            //宣言
            XmlDeclaration decl = doc.CreateXmlDeclaration("1.0", "UTF-8", "no");
            doc.AppendChild(decl);

            //ルート
            XmlElement xlement = doc.CreateElement("XmlMsg");
            // Unlike the individual request, the root gets no text of its own and contains only
            // the header and body elements.
            doc.AppendChild(xlement);

            //ヘッダ
            XmlElement mh = doc.CreateElement("MessageHeader");
            xlement.AppendChild(mh);
            XmlElement qc = doc.CreateElement("QualificationConfirmationDate");
            // The date is taken from the first record alone, so every record goes out under that
            // record's confirmation date.
            mh.AppendChild(qc);
            //照会対象日時
            qc.InnerText = oliArr[0].SKBase.ShikakuKakuninbi.ToString("yyyyMMdd");
            XmlElement mic = doc.CreateElement("MedicalInstitutionCode");
            mh.AppendChild(mic);
            mic.InnerText = OnLineSKBase.IryoukikanBango;
            XmlElement afi = doc.CreateElement("ArbitraryFileIdentifier");
            mh.AppendChild(afi);
            // The identifier has no per-patient part because one file covers the whole array.
            fileIdentifer = MakeFileIdentifer("OQSmuquc01req_");
            //ファイル識別子
            afi.InnerText = fileIdentifer;

            XmlElement mb = doc.CreateElement("MessageBody");
            xlement.AppendChild(mb);
            //基本情報
            foreach (OnLineInfo oli in oliArr)
            {
                XmlNode tmpBSInfo = MakeXML_QualificationConfirmSearchInfo(oli, doc);
                mb.AppendChild(tmpBSInfo);
            }

            // The file name is exactly the header identifier plus ".xml".
            fileName = fileIdentifer + ".xml";
            //保存電文XML
            oliArr.RequestXml = doc.InnerXml;
            //メモリ保存
            return doc;
        }

        public override OSKXmlReader GetReader()
        {
            return new OSKXmlReader006(this);
        }
    }
}
