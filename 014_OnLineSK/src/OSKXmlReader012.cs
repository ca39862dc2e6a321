/*
 * Reads a withdrawal response and matches each BulkRegistrationUnit to the records carried over
 * from the OSKXmlWriter011 request, using the reference number as the key. Each matched record
 * then receives the response's basic information.
 */
using System.Windows.Forms;
using System.Xml;
namespace OnLineSK
{
	/// <summary>
	/// 一件取下げ 応答電文（資格情報のお知らせ取下げ応答）　OQSkakeuke01ans
	/// </summary>
    /// 
    class OSKXmlReader012 : OSKXmlReader
    {
        OnLineInfoArray oliArr = null;

        /// <summary>
        /// The file identifier and record array come from the writer that sent the request, so the
        /// response is checked against that request's records.
        /// </summary>
        public OSKXmlReader012(OSKXmlWriter011 writer011)
        {
            this.fileIdentifer = writer011.FileIdentifer;
            this.oliArr = writer011.Info;
        }

        public override void Update()
        {
            // Update reads the inherited doc, which must already hold the parsed response.
            XmlNode mh = doc.SelectSingleNode("/XmlMsg/MessageHeader");

            //基本情報
            XmlNodeList nodeList = doc.SelectNodes("/XmlMsg/MessageBody/BulkRegistrationUnit");
            foreach (XmlNode node in nodeList)
            {
                string referenceCurrent = Util.NodeValueStr(node, "ReferenceNumberRegistrationInfo/ReferenceNumber");
                // Every record whose ReferenceUpdate equals this number is updated, so duplicate
                // numbers all receive the same data, and a unit that matches nothing is skipped.
                for (int i = 0; i < this.oliArr.Count; i++)
                {
                    OnLineInfo oli = this.oliArr[i];
                    if (oli.ReferenceUpdate == referenceCurrent)
                    {
                        XmlNode bsi = node.SelectSingleNode("ReferenceNumberRegistrationInfo");
                        // The update runs only when the unit actually has a
                        // ReferenceNumberRegistrationInfo element.
                        if (bsi != null)
                        {
                            this.UpdateBasicInfo(oli, mh, node);
                        }
                    }
                }
            }
        }
    }
}
