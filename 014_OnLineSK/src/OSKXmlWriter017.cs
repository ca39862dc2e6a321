/*
 * Builds the request document that asks for consented records within a date range, with
 * MedicalTreatmentFlag set to 2 and IsIkkatsu reporting a bulk request. MakeXMLCore fills in the
 * institution code, a generated file identifier and the range, and returns the file name through
 * its out parameter. GetReader pairs the request with an OSKXmlReader018 that holds this writer.
 */
using System;
using System.Linq;
using System.Xml;
using System.Windows.Forms;

namespace OnLineSK
{
    class OSKXmlWriter017 : OSKXmlWriter
    {
        string fileName_this;
        DateTime from, to;
        /// <summary>
        /// Defaults to the moment the object is built; SetStartTime can replace it.
        /// </summary>
        DateTime startTime = DateTime.Now;
        /// <summary>
        /// The range is kept as given; nothing checks that from comes before to.
        /// </summary>
        public OSKXmlWriter017(DateTime from, DateTime to)
        {
            this.from = from;
            this.to = to;
        }
        public override DateTime StartTime
        {
            get
            {
                return startTime;
            }
        }
        public override void SetStartTime(DateTime startTime)
        {
            this.startTime = startTime;
        }
        
        public override XmlDocument MakeXMLCore(out string fileName)
        {
            XmlDocument newXml;
            XmlDeclaration newXmlDec;
            XmlElement newMessage;
            XmlElement newHeader;
            XmlElement newHeaderItem;
            XmlElement newBody;
            XmlElement newconfirmSearchInfo;
            XmlElement newconfirmSearchInfoItem;

            newXml = new XmlDocument();
            newXmlDec = newXml.CreateXmlDeclaration("1.0", "UTF-8", "no");
            newXml.AppendChild(newXmlDec);

            newMessage = newXml.CreateElement("XmlMsg");
            // The root gets a text node before its child elements are appended, so that text comes
            // first inside XmlMsg.
            newMessage.InnerText = "同意済資格情報一括取得要求（訪問診療等） OQSmuhvq01req OQS-IF-017";
            newXml.AppendChild(newMessage);

            /* MessageHeader */
            newHeader = newXml.CreateElement("MessageHeader");
            newMessage.AppendChild(newHeader);

            /* MedicalInstitutionCode */
            newHeaderItem = newXml.CreateElement("MedicalInstitutionCode");
            newHeader.AppendChild(newHeaderItem);
            newHeaderItem.InnerText = OnLineSKBase.IryoukikanBango;

            /* ArbitraryFileIdentifier */
            newHeaderItem = newXml.CreateElement("ArbitraryFileIdentifier");
            newHeader.AppendChild(newHeaderItem);
            // The file name is the identifier too: the download (019) and its unpacking find this
            // request's reply by it.
            fileIdentifer = MakeFileIdentifer("OQSmuhvq01req_");
            newHeaderItem.InnerText = fileIdentifer;

            /* MessageBody */
            newBody = newXml.CreateElement("MessageBody");
            newMessage.AppendChild(newBody);

            /* QualificationConfirmSearchInfo */
            newconfirmSearchInfoItem = newXml.CreateElement("QualificationConfirmSearchInfo");
            newBody.AppendChild(newconfirmSearchInfoItem);

            newconfirmSearchInfo = newXml.CreateElement("ConsentDateFrom");
            newconfirmSearchInfoItem.AppendChild(newconfirmSearchInfo);
            // Both bounds go out as eight digits for year, month and day, dropping any time of
            // day.
            newconfirmSearchInfo.InnerText = from.ToString("yyyyMMdd");

            newconfirmSearchInfo = newXml.CreateElement("ConsentDateTo");
            newconfirmSearchInfoItem.AppendChild(newconfirmSearchInfo);
            newconfirmSearchInfo.InnerText = to.ToString("yyyyMMdd");

            /* MedicalTreatmentFlag */
            newconfirmSearchInfo = newXml.CreateElement("MedicalTreatmentFlag");
            newconfirmSearchInfoItem.AppendChild(newconfirmSearchInfo);
            newconfirmSearchInfo.InnerText ="2" ;

            // The file name is the identifier plus .xml; it is returned to the caller and also
            // kept in fileName_this.
            fileName = fileIdentifer + ".xml";
            fileName_this = fileName;
            return newXml;
        }
        public override OSKXmlReader GetReader()
        {
            return new OSKXmlReader018(this);
        }
        public override bool IsIkkatsu
        {
            get
            {
                return true;
            }
        }
    }
}
