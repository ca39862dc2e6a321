/*
 * Builds the second-step bulk download request for visit-care eligibility. The constructor reads a
 * previously saved 018 reply at once to get its reception number. MakeXMLCore then puts that
 * number, with the institution code, into a new XmlMsg document. It also derives the output file
 * name from the 018 identifier. The result is zipped, marked as bulk, and read back by an 020
 * reader built from this writer.
 */
using System;
using System.Xml;

namespace OnLineSK
{
    class OSKXmlWriter019 : OSKXmlWriter
    {
        /// <summary>
        /// 019 で必要になる018の情報を持つリーダー
        /// </summary>
        OSKXmlReader018 reader018;

        /// <summary>
        /// 受付番号
        /// </summary>
        string receptionNumber;

        string fileName_this;

        /// <summary>
        /// Defaults to the time of construction until SetStartTime replaces it.
        /// </summary>
        System.DateTime startTime = DateTime.Now;

        /// <summary>
        /// The constructor parses the 018 file, so a missing or malformed file fails here rather
        /// than when the XML is built.
        /// </summary>
        public OSKXmlWriter019(string fileName)
        {
            reader018 = new OSKXmlReader018(fileName);
            reader018.Update();
            receptionNumber = reader018.ReceptionNumber;
            fileName_this = fileName;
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
            XmlDocument doc = new XmlDocument();
            XmlDeclaration XMLDeclaration = doc.CreateXmlDeclaration("1.0", "UTF-8", "no");
            doc.AppendChild(XMLDeclaration);

            XmlElement XmlMsg = doc.CreateElement("XmlMsg");
            // This text is set before the header and body are appended, so the root holds a text
            // node followed by both elements.
            XmlMsg.InnerText = "同意済資格情報一括取得ダウンロード要求（訪問診療等） OQSmuhvq02req OQS-IF-019";
            doc.AppendChild(XmlMsg);

            XmlElement MessageHeader = doc.CreateElement("MessageHeader");
            XmlMsg.AppendChild(MessageHeader);

            XmlElement MedicalInstitutionCode = doc.CreateElement("MedicalInstitutionCode");
            MessageHeader.AppendChild(MedicalInstitutionCode);
            MedicalInstitutionCode.InnerText = OnLineSKBase.IryoukikanBango;

            XmlElement MessageBody = doc.CreateElement("MessageBody");
            XmlMsg.AppendChild(MessageBody);

            XmlElement ReceptionNumber = doc.CreateElement("ReceptionNumber");
            MessageBody.AppendChild(ReceptionNumber);
            ReceptionNumber.InnerText = receptionNumber;

            // Swaps the 01req prefix for 02req, e.g. "OQSmuhvq01req_X" becomes
            // "OQSmuhvq02req_X.xml".
            fileName = reader018.FileIdentifer.Replace("OQSmuhvq01req_", "OQSmuhvq02req_") + ".xml";

            return doc;
        }

        public override bool IsZIP
        {
            get { return true; }
        }

        public override string ZIPName
        {
            // Replace changes every ".xml" in the path, not only the extension.
            get { return fileName_this.Replace(".xml", ".zip"); }
        }

        public override OSKXmlReader GetReader()
        {
            return new OSKXmlReader020(this);
        }

        public override bool IsIkkatsu
        {
            get { return true; }
        }
    }
}
