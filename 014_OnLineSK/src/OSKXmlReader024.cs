/*
 * Reads a bulk reply document and splits it into one OnLineInfo per result. Each result also gets
 * its own XML message, built from the shared header and that result alone. One constructor loads
 * the document from a file, and the other keeps the paired writer and its reception number. Update
 * extends the base reader by copying four search-range values from the request section.
 */
using System.Linq;
using System.Xml;
using System.Windows.Forms;

namespace OnLineSK
{
    class OSKXmlReader024 : OSKXmlReader016
    {
        OSKXmlWriter023 writer023;
        /// <summary>
        /// Takes the reception number from the writer that sent the request; this constructor loads
        /// no document itself.
        /// </summary>
        public OSKXmlReader024(OSKXmlWriter023 writer023)
        {
            this.writer023 = writer023;
            this.receptionNumber = writer023.ReceptionNumber;
        }
        /// <summary>
        /// Loads the file at once; XmlDocument.Load throws if the file is missing or not
        /// well-formed, so no object is built around a bad document.
        /// </summary>
        public OSKXmlReader024(string fileName)
        {
            Logger.LogOut("OSKXmlReader024 Constructor In fileName=");
            this.xmlPath = fileName;
            doc = new XmlDocument();
            Logger.LogOut("OSKXmlReader024 Constructor Before doc.Load");
            doc.Load(fileName);
            Logger.LogOut("OSKXmlReader024 Constructor After doc.Load");
        }
        /// <summary>
        /// Every ResultList under every BulkConfirmUnit yields one entry, each starting from a
        /// clone of baseOli. ReferenceNumber and QualificationValidity come from the enclosing
        /// unit, so all results in one unit share them. Each ResultList must have a
        /// ResultOfQualificationConfirmation child, since its InnerXml is read without a null
        /// check.
        /// </summary>
        public override OnLineInfoArray MakeOnlineInfoArray(OnLineSKBase skbase, OnLineInfo baseOli)
        {
            OnLineInfoArray olInfoArray = new OnLineInfoArray();
            XmlNodeList bulkConfirmUnits = doc.SelectNodes("/XmlMsg/MessageBody/BulkConfirmUnit");
            foreach (XmlNode bulkConfirmUnit in bulkConfirmUnits)
            {
                XmlNodeList resultLists = bulkConfirmUnit.SelectNodes("ResultList");
                foreach (XmlNode resultList in resultLists)
                {
                    OnLineInfo oli = new OnLineInfo(skbase);
                    baseOli.ClonePH(ref oli);
                    XmlNode roq = resultList.SelectSingleNode("ResultOfQualificationConfirmation");
                    UpdatePerb(oli, roq);
                    UpdateHobuf(oli, roq);
                    oli.SetNode(roq);
                    oli.SetXML(this.doc);
                    oli.MakeChangeInfo();
                    // The new document repeats the source MessageHeader and holds only this
                    // result, so ResultXml stands on its own. The source must contain
                    // /XmlMsg/MessageHeader, because its InnerXml is read without a null check.
                    XmlDocument newDoc = new XmlDocument();
                    XmlElement newMessage = newDoc.CreateElement("XmlMsg");
                    newDoc.AppendChild(newMessage);
                    string header = doc.SelectSingleNode("/XmlMsg/MessageHeader").InnerXml;
                    XmlElement newHead = newDoc.CreateElement("MessageHeader");
                    newHead.InnerXml = header;
                    newMessage.AppendChild(newHead);

                    XmlElement newBody = newDoc.CreateElement("MessageBody");
                    newMessage.AppendChild(newBody);
                    XmlElement newRoqResult = newDoc.CreateElement("ResultList");
                    newBody.AppendChild(newRoqResult);

                    XmlElement newRoq = newDoc.CreateElement("ResultOfQualificationConfirmation");
                    newRoq.InnerXml=roq.InnerXml;
                    newRoqResult.AppendChild(newRoq);
                    // The MedicalTicketInfo nodes are moved under a single
                    // PublicExpenseResultList. Appending the same wrapper again inside the loop
                    // only moves it to the end, so it appears once, and only when at least one
                    // ticket exists. The selection is copied first, as removing nodes from it
                    // during the loop would skip some.
                    XmlNodeList mtLists = newRoq.SelectNodes("MedicalTicketInfo");
                    
                    XmlElement newMTListResult = newDoc.CreateElement("PublicExpenseResultList");
                    foreach(XmlNode mtNode in mtLists.Cast<XmlNode>().ToList())
                    {
                        newRoq.RemoveChild(mtNode);
                        newMTListResult.AppendChild(mtNode);
                        newRoq.AppendChild(newMTListResult);
                    }
                    // ChildNodeNameConv runs on the regrouped copy, after the ticket nodes have
                    // moved under PublicExpenseResultList.
                    ChildNodeNameConv(newDoc, newRoq);
                    oli.ResultXml = newDoc.InnerXml;
                    oli.ReferenceUpdate = Util.NodeValueStr(bulkConfirmUnit, "ReferenceNumber"); 
                    oli.Result = Util.NodeValueInt(bulkConfirmUnit, "QualificationValidity", oli.Result);
                    oli.Reason = Util.NodeValueStr(roq, "ReasonOfLoss", "");
                    olInfoArray.Add(oli);
                }
            }
            return olInfoArray;
        }

        /// <summary>
        /// Runs the base update first, then overwrites each of the four values only when its node
        /// exists, so a missing node keeps the previous value. The text is stored as written,
        /// without parsing.
        /// </summary>
        public override void Update()
        {
            base.Update();
            XmlNode node;
            node = doc.SelectSingleNode("/XmlMsg/MessageBody/QualificationConfirmSearchInfo/ConsentDateFrom");
            if (node != null)
            {
                consentDateFrom = node.InnerText;
            }
            node = doc.SelectSingleNode("/XmlMsg/MessageBody/QualificationConfirmSearchInfo/ConsentDateTo");
            if (node != null)
            {
                consentDateTo = node.InnerText;
            }
            node = doc.SelectSingleNode("/XmlMsg/MessageBody/QualificationConfirmSearchInfo/ExaminationDateFrom");
            if (node != null)
            {
                examinationDateFrom = node.InnerText;
            }
            node = doc.SelectSingleNode("/XmlMsg/MessageBody/QualificationConfirmSearchInfo/ExaminationDateTo");
            if (node != null)
            {
                examinationDateTo = node.InnerText;
            }
        }
    }
}
