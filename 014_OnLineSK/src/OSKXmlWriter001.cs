/*
 * Builds the individual qualification-confirmation request XML for one patient record. The header
 * carries the confirmation date, the institution code and a file identifier, and the body holds a
 * single QualificationConfirmSearchInfo element. The finished XML text is stored back on the
 * record. GetReader pairs this writer with OSKXmlReader002, passing itself so the reader can reach
 * the same record and array.
 */
using System;
using System.Windows.Forms;
using System.Xml;
namespace OnLineSK
{
	/// <summary>
	/// 個別要求電文（照会）　OQSsiquc01req
	/// </summary>
    /// 
    class OSKXmlWriter001 : OSKXmlWriter
    {
        protected OnLineInfo oli;
        protected OnLineInfoArray oliArr;

        public OnLineInfo Info
        {
            get
            {
                return oli;
            }
        }

        public OnLineInfoArray InfoArr
        {
            get
            {
                return oliArr;
            }
        }

        /// <summary>
        /// Leaves oli and oliArr null; StartTime and MakeXMLCore both dereference oli, so it must
        /// be set before either is used.
        /// </summary>
        public OSKXmlWriter001()
        {
            ;
        }

        public OSKXmlWriter001(OnLineInfo oli, OnLineInfoArray oliArr)
        {
            this.oli = oli;
            this.oliArr = oliArr;
        }

        public override DateTime StartTime
        {
            get
            {
                return oli.StartTime;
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
            // The text is set before any child is appended, so the root ends up holding a text
            // node followed by MessageHeader and MessageBody.
            xlement.InnerText = "資格確認要求 OQSsiquc01req OQS-IF-001";   //OQSによる追加要素
            doc.AppendChild(xlement);

            //ヘッダ
            XmlElement mh = doc.CreateElement("MessageHeader");
            xlement.AppendChild(mh);
            XmlElement qc = doc.CreateElement("QualificationConfirmationDate");
            // The confirmation date is written as eight digits in year, month, day order.
            mh.AppendChild(qc);
            //照会対象日時
            qc.InnerText = oli.SKBase.ShikakuKakuninbi.ToString("yyyyMMdd");
            XmlElement mic = doc.CreateElement("MedicalInstitutionCode");
            mh.AppendChild(mic);
            mic.InnerText = OnLineSKBase.IryoukikanBango;
            XmlElement afi = doc.CreateElement("ArbitraryFileIdentifier");
            mh.AppendChild(afi);
            // The header identifier is built from the record's pidnum.
            fileIdentifer = MakeFileIdentifer_PID("OQSsiquc01req_", oli.PebufCurrent.pidnum);   //OQSは同一レセ電番号は同一日には存在しない前提で、ファイル識別子をレセ電番号にしている
            //ファイル識別子
            afi.InnerText = fileIdentifer;

            XmlElement mb = doc.CreateElement("MessageBody");
            xlement.AppendChild(mb);

            //QualificationConfirmSearchInfo
            XmlNode qcsi = this.MakeXML_QualificationConfirmSearchInfo(oli, doc);
            mb.AppendChild(qcsi);

            // The file name uses MakeFileIdentifer without the pidnum, so it can differ from the
            // identifier written in the header.
            fileName = MakeFileIdentifer("OQSsiquc01req_") + ".xml";
            //保存電文XML
            oli.RequestXml = doc.InnerXml;
            //メモリ保存
            return doc;
        }

        public override OSKXmlReader GetReader()
        {
            return new OSKXmlReader002(this);
        }
    }
}
