// Stand-in for the online eligibility (オンライン資格確認) terminal that 014_OnLineSK talks to through
// folders. It answers each request file that appears in the request folder with a reply in the result
// folder, built from the request and from a register of insured persons (an XML file that stands in for
// the eligibility service's data: one Person per insurance record, holding the elements of a reply
// record, the person's MedicalSubsidies, PrescriptionInfo and SpecificHealthCheckupInfo). Reference
// numbers that are registered are written back into the register. It also writes the readings of the
// face-recognition card reader (card). Replies are written aside and moved into place, so a folder
// watcher sees whole files; each request file is removed once answered. A host (the example, the
// tests) starts it beside the library: Start answers until Stop, ReadCard writes one card reading.
using System;
using System.Collections.Generic;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Text;
using System.Threading;
using System.Xml;

namespace OnLineSKTerminal
{
    public class Terminal
    {
        private readonly string requestFolder, resultFolder, registerFile;
        private readonly XmlDocument register = new XmlDocument();
        // Requests that were given a reception number, for the request that fetches their result.
        private readonly Dictionary<string, XmlDocument> receptions = new Dictionary<string, XmlDocument>();
        private int count = 0;
        private Thread thread;
        private volatile bool running;

        public Terminal(string requestFolder, string resultFolder, string registerFile)
        {
            this.requestFolder = requestFolder;
            this.resultFolder = resultFolder;
            this.registerFile = registerFile;
            register.Load(registerFile);
        }

        /// <summary>Answers the requests as they come, on a thread of its own, until Stop.</summary>
        public void Start()
        {
            running = true;
            thread = new Thread(() =>
            {
                while (running)
                {
                    AnswerPending();
                    Thread.Sleep(200);
                }
            });
            thread.IsBackground = true;
            thread.Start();
        }

        public void Stop()
        {
            running = false;
            if (thread != null)
            {
                thread.Join();
            }
        }

        /// <summary>Answers every whole request file in the request folder, oldest first.</summary>
        private void AnswerPending()
        {
            foreach (FileInfo fi in new DirectoryInfo(requestFolder).GetFiles("*.xml").OrderBy(f => f.LastWriteTime))
            {
                // A request is taken once it has rested a moment, as the terminal sends it on.
                if (DateTime.Now - fi.LastWriteTime < TimeSpan.FromMilliseconds(100))
                {
                    continue;
                }
                XmlDocument request = new XmlDocument();
                try
                {
                    request.Load(fi.FullName);
                }
                catch (Exception)
                {
                    continue;   // still being written
                }
                lock (register)
                {
                    Answer(fi.Name, request);
                }
                fi.Delete();
            }
        }

        /// <summary>
        /// The reading of the card of the registered person with that insured number, written into
        /// folder as the reply of a card inquiry; gives its file name.
        /// </summary>
        public string ReadCard(string folder, string insuredNumber)
        {
            XmlNode person = register.SelectNodes("/Register/Person").Cast<XmlNode>()
                .FirstOrDefault(p => Number(p) == insuredNumber);
            XmlNode header, body;
            XmlDocument doc = NewReply(null, out header, out body);
            Add(header, "ReferenceClassification", "1");   // マイナンバーカード
            Add(body, "ProcessingResultStatus", "1");
            AddQualification(body, person, DateTime.Today, folder);
            string name = "OQSsiquc01res_" + DateTime.Now.ToString("yyyyMMddHHmmssfff") + (++count).ToString("D4") + ".xml";
            Publish(folder, name, Bytes(doc));
            return name;
        }

        private void Answer(string name, XmlDocument request)
        {
            string kind = name.Contains("_") ? name.Substring(0, name.IndexOf('_')) : name;
            // The reply is named as the library expects: the request's name with "req" made "res".
            string resName = name.Replace("req", "res");
            switch (kind)
            {
                case "OQSsiquc01req":
                case "OQSsionq01req":
                    Publish(resultFolder, resName, Bytes(InquiryReply(request)));
                    break;
                case "OQSsihvq01req":
                    PublishZip(resName, InquiryReply(request));
                    break;
                case "OQSmuquc01req":
                case "OQSmuimm01req":
                case "OQSmutic01req":
                case "OQSmuhvq01req":
                case "OQSmuonq01req":
                    Publish(resultFolder, resName, Bytes(ReceptionReply(request)));
                    break;
                case "OQSmuquc02req":
                    Publish(resultFolder, resName, Bytes(BulkInquiryReply(request)));
                    break;
                case "OQSmuimm02req":
                    Publish(resultFolder, resName, Bytes(BulkRegistrationReply(request)));
                    break;
                case "OQSmutic02req":
                case "OQSmuhvq02req":
                case "OQSmuonq02req":
                    PublishZip(resName, DownloadReply(kind, request));
                    break;
                case "OQSsiimm01req":
                    Publish(resultFolder, resName, Bytes(RegistrationReply(request)));
                    break;
                case "YZKsiquc01req":
                case "TKKsiquc01req":
                    ViewingReply(kind, resName, request);
                    break;
                case "OQSsicnq01req":
                    Publish(resultFolder, resName, Bytes(CancelReply(request)));
                    break;
                default:
                    XmlNode header, body;
                    XmlDocument doc = NewReply(request, out header, out body);
                    Add(header, "ErrorCode", "TRM9999");
                    Add(header, "ErrorMessage", "この要求には応答できません: " + kind);
                    Publish(resultFolder, resName, Bytes(doc));
                    break;
            }
        }

        #region replies

        /// <summary>資格確認 (one patient): the search info repeated, the eligibility and the record.</summary>
        private XmlDocument InquiryReply(XmlDocument request)
        {
            XmlNode search = request.SelectSingleNode("/XmlMsg/MessageBody/QualificationConfirmSearchInfo");
            XmlNode header, body;
            XmlDocument doc = NewReply(request, out header, out body);
            Add(header, "ReferenceClassification", "2");   // 被保険者番号等
            Add(body, "ProcessingResultStatus", "1");
            body.AppendChild(doc.ImportNode(search, true));
            AddQualification(body, FindPerson(search), ConfirmationDate(request), resultFolder);
            return doc;
        }

        /// <summary>A bulk request taken: its reception number, kept for the request of its result.</summary>
        private XmlDocument ReceptionReply(XmlDocument request)
        {
            string number = DateTime.Now.ToString("yyyyMMddHHmmss") + (++count).ToString("D4");
            receptions[number] = request;
            XmlNode header, body;
            XmlDocument doc = NewReply(request, out header, out body);
            Add(body, "ProcessingResultStatus", "1");
            Add(body, "ReceptionNumber", number);
            Add(body, "ReceptionDateTime", DateTime.Now.ToString("yyyyMMddHHmmss"));
            return doc;
        }

        /// <summary>The result of a bulk inquiry: one unit per patient of the original request.</summary>
        private XmlDocument BulkInquiryReply(XmlDocument request)
        {
            XmlDocument original;
            XmlNode header, body;
            XmlDocument doc = ResultReply(request, out original, out header, out body);
            if (original == null)
            {
                return doc;
            }
            DateTime day = ConfirmationDate(original);
            foreach (XmlNode search in original.SelectNodes("/XmlMsg/MessageBody/QualificationConfirmSearchInfo"))
            {
                XmlNode unit = Add(body, "BulkConfirmUnit", null);
                Add(unit, "ArbitraryIdentifier", Value(search, "ArbitraryIdentifier"));
                AddQualification(unit, FindPerson(search), day, null);
            }
            return doc;
        }

        /// <summary>照会番号登録 (one patient): registers the number on the insured person.</summary>
        private XmlDocument RegistrationReply(XmlDocument request)
        {
            XmlNode info = request.SelectSingleNode("/XmlMsg/MessageBody/ReferenceNumberRegistrationInfo");
            XmlNode header, body;
            XmlDocument doc = NewReply(request, out header, out body);
            Register(body, info);
            return doc;
        }

        /// <summary>The result of a bulk registration: one unit per registration of the original request.</summary>
        private XmlDocument BulkRegistrationReply(XmlDocument request)
        {
            XmlDocument original;
            XmlNode header, body;
            XmlDocument doc = ResultReply(request, out original, out header, out body);
            if (original == null)
            {
                return doc;
            }
            foreach (XmlNode info in original.SelectNodes("/XmlMsg/MessageBody/ReferenceNumberRegistrationInfo"))
            {
                Register(Add(body, "BulkRegistrationUnit", null), info);
            }
            return doc;
        }

        /// <summary>
        /// The result of a bulk acquisition (its download), every registered person: the 委託先 result
        /// (mutic) lists the records directly, the consented ones (muhvq, muonq) in a ResultList with
        /// the eligibility.
        /// </summary>
        private XmlDocument DownloadReply(string kind, XmlDocument request)
        {
            XmlDocument original;
            XmlNode header, body;
            XmlDocument doc = ResultReply(request, out original, out header, out body);
            if (original == null)
            {
                return doc;
            }
            Add(header, "ReceptionNumber", Value(request, "/XmlMsg/MessageBody/ReceptionNumber"));
            XmlNode search = original.SelectSingleNode("/XmlMsg/MessageBody/QualificationConfirmSearchInfo");
            body.AppendChild(doc.ImportNode(search, true));
            foreach (XmlNode person in register.SelectNodes("/Register/Person"))
            {
                XmlNode unit = Add(body, "BulkConfirmUnit", null);
                Add(unit, "ReferenceNumber", Value(person, "ReferenceNumber"));
                if (kind == "OQSmutic02req")
                {
                    unit.AppendChild(Record(doc, person));
                }
                else
                {
                    AddQualification(unit, person, DateTime.Today, null);
                }
            }
            return doc;
        }

        /// <summary>薬剤情報・特定健診情報: the PDF, the XML or both, as the file category asks.</summary>
        private void ViewingReply(string kind, string resName, XmlDocument request)
        {
            XmlNode requestHeader = request.SelectSingleNode("/XmlMsg/MessageHeader");
            XmlNode person = FindPerson(requestHeader);
            string category = Value(request, "/XmlMsg/MessageBody/FileCategory");
            XmlNode header, body;
            XmlDocument doc = NewReply(request, out header, out body);
            if (person == null)
            {
                NotFound(body);
                Publish(resultFolder, resName, Bytes(doc));
                return;
            }
            bool yakuzai = kind == "YZKsiquc01req";
            string detail = yakuzai ? "PrescriptionInfo" : "SpecificHealthCheckupInfo";
            List<string> lines = new List<string>();
            lines.Add((yakuzai ? "Drug information" : "Specific health checkup information")
                      + " of insured " + Number(person) + ", insurer " + Insurer(person));
            foreach (XmlNode n in person.SelectNodes(detail))
            {
                lines.Add(string.Join(" ", n.ChildNodes.Cast<XmlNode>().Select(c => c.InnerText)));
            }
            // Both files are written first and then put in place together, the XML first: the library
            // looks for the XML before the PDF, so it finds both in one scan.
            List<KeyValuePair<string, byte[]>> files = new List<KeyValuePair<string, byte[]>>();
            if (category == "2" || category == "3")
            {
                Add(body, "ProcessingResultStatus", "1");
                foreach (string element in new[] { "FileCategory", "StartDate", "EndDate", "MedicalTreatmentFlag" })
                {
                    string value = Value(request, "/XmlMsg/MessageBody/" + element);
                    if (value != null)
                    {
                        Add(body, element, value);
                    }
                }
                foreach (XmlNode n in person.SelectNodes(detail))
                {
                    body.AppendChild(doc.ImportNode(n, true));
                }
                files.Add(new KeyValuePair<string, byte[]>(resName, Bytes(doc)));
            }
            // a PDF for category 1, and for the drug information 3 as well
            if (category == "1" || (yakuzai && category == "3"))
            {
                files.Add(new KeyValuePair<string, byte[]>(resName.Replace(".xml", ".pdf"), Pdf(lines)));
            }
            Publish(resultFolder, files);
        }

        /// <summary>閲覧取消: done when the patient is known.</summary>
        private XmlDocument CancelReply(XmlDocument request)
        {
            XmlNode header, body;
            XmlDocument doc = NewReply(request, out header, out body);
            if (FindPerson(request.SelectSingleNode("/XmlMsg/MessageBody")) == null)
            {
                NotFound(body);
            }
            else
            {
                Add(body, "ProcessingResultStatus", "1");
            }
            return doc;
        }

        #endregion

        #region the register

        /// <summary>
        /// The registered person whose insurer, number (and symbol, branch and birth date where both
        /// have them) match; either form of the element names, and the padded insurer number of the
        /// viewing requests.
        /// </summary>
        private XmlNode FindPerson(XmlNode search)
        {
            string insurer = (Value(search, "InsurerNumber") ?? "").Trim();
            string number = Value(search, "InsuredIdentificationNumber") ?? Value(search, "InsuredPersonIdentificationNumber");
            string symbol = Value(search, "InsuredCardSymbol") ?? Value(search, "InsuranceCardSymbol");
            string branch = Value(search, "InsuredBranchNumber") ?? Value(search, "BranchNumber");
            string birth = Value(search, "Birthdate");
            foreach (XmlNode person in register.SelectNodes("/Register/Person"))
            {
                if (Insurer(person) == insurer && Number(person) == number
                    && Same(symbol, Value(person, "InsuredCardSymbol")) && Same(branch, Value(person, "InsuredBranchNumber"))
                    && Same(birth, Value(person, "Birthdate")))
                {
                    return person;
                }
            }
            return null;
        }

        /// <summary>The insurer of a record; a welfare record names its public expense payer.</summary>
        private static string Insurer(XmlNode person)
        {
            return Value(person, "InsurerNumber") ?? Value(person, "PublicExpenseNumber");
        }

        private static string Number(XmlNode person)
        {
            return Value(person, "InsuredIdentificationNumber") ?? Value(person, "BeneficiaryNumber");
        }

        private static bool Same(string asked, string registered)
        {
            return string.IsNullOrEmpty(asked) || string.IsNullOrEmpty(registered) || asked == registered;
        }

        /// <summary>資格有効性: 1 valid, 2 lost by the day, 4 no such record.</summary>
        private static string Validity(XmlNode person, DateTime day)
        {
            if (person == null)
            {
                return "4";
            }
            string lost = Value(person, "DisqualificationDate");
            return (lost != null && string.CompareOrdinal(lost, day.ToString("yyyyMMdd")) <= 0) ? "2" : "1";
        }

        /// <summary>The person's record: the register entry without what the terminal keeps apart.</summary>
        private static XmlNode Record(XmlDocument doc, XmlNode person)
        {
            XmlNode record = doc.CreateElement("ResultOfQualificationConfirmation");
            foreach (XmlNode child in person.ChildNodes)
            {
                if (child.Name != "MedicalSubsidies" && child.Name != "PrescriptionInfo" && child.Name != "SpecificHealthCheckupInfo")
                {
                    record.AppendChild(doc.ImportNode(child, true));
                }
            }
            return record;
        }

        /// <summary>
        /// The eligibility and the record; the person's medical subsidies go in a file of their own
        /// in pmhFolder, which the reply names (PmhInfo).
        /// </summary>
        private void AddQualification(XmlNode parent, XmlNode person, DateTime day, string pmhFolder)
        {
            XmlDocument doc = parent.OwnerDocument;
            Add(parent, "QualificationValidity", Validity(person, day));
            if (person == null)
            {
                return;
            }
            Add(parent, "ResultList", null).AppendChild(Record(doc, person));
            XmlNodeList subsidies = person.SelectNodes("MedicalSubsidies");
            if (pmhFolder != null && subsidies.Count > 0)
            {
                XmlNode header, body;
                XmlDocument pmh = NewReply(null, out header, out body);
                foreach (XmlNode subsidy in subsidies)
                {
                    body.AppendChild(pmh.ImportNode(subsidy, true));
                }
                string name = "OQSsipmh01res_" + DateTime.Now.ToString("yyyyMMddHHmmssfff") + (++count).ToString("D4") + ".xml";
                Publish(pmhFolder, name, Bytes(pmh));
                Add(Add(parent, "PmhInfo", null), "RequestPmhFileName", name.Replace("res_", "req_"));
            }
        }

        /// <summary>Registers the reference number of info on its insured person.</summary>
        private void Register(XmlNode parent, XmlNode info)
        {
            XmlNode person = FindPerson(info);
            parent.AppendChild(parent.OwnerDocument.ImportNode(info, true));
            if (person == null)
            {
                NotFound(parent);
                return;
            }
            XmlNode reference = person.SelectSingleNode("ReferenceNumber") ?? Add(person, "ReferenceNumber", null);
            reference.InnerText = Value(info, "ReferenceNumber");
            register.Save(registerFile);
            Add(parent, "ProcessingResultStatus", "1");
        }

        #endregion

        #region XML and files

        private XmlDocument NewReply(XmlDocument request, out XmlNode header, out XmlNode body)
        {
            XmlDocument doc = new XmlDocument();
            doc.AppendChild(doc.CreateXmlDeclaration("1.0", "UTF-8", "no"));
            XmlNode root = Add(doc, "XmlMsg", null);
            header = Add(root, "MessageHeader", null);
            body = Add(root, "MessageBody", null);
            Add(header, "ProcessExecutionTime", DateTime.Now.ToString("yyyyMMddHHmmss"));
            foreach (string element in new[] { "QualificationConfirmationDate", "MedicalInstitutionCode", "ArbitraryFileIdentifier" })
            {
                string value = Value(request, "/XmlMsg/MessageHeader/" + element);
                if (value != null)
                {
                    Add(header, element, value);
                }
            }
            Add(header, "SegmentOfResult", "1");
            return doc;
        }

        /// <summary>
        /// The reply to a request for the result of a bulk request (named by its reception number),
        /// carrying the original request's file identifier; an error reply when the number is unknown.
        /// </summary>
        private XmlDocument ResultReply(XmlDocument request, out XmlDocument original, out XmlNode header, out XmlNode body)
        {
            receptions.TryGetValue(Value(request, "/XmlMsg/MessageBody/ReceptionNumber") ?? "", out original);
            XmlDocument doc = NewReply(original, out header, out body);
            if (original == null)
            {
                Add(header, "ErrorCode", "TRM0002");
                Add(header, "ErrorMessage", "受付番号が見つかりません");
            }
            return doc;
        }

        private static void NotFound(XmlNode parent)
        {
            Add(parent, "ProcessingResultCode", "TRM0001");
            Add(parent, "ProcessingResultMessage", "該当する資格がありません");
        }

        private static DateTime ConfirmationDate(XmlDocument request)
        {
            DateTime day;
            string value = Value(request, "/XmlMsg/MessageHeader/QualificationConfirmationDate");
            return DateTime.TryParseExact(value, "yyyyMMdd", null, System.Globalization.DateTimeStyles.None, out day) ? day : DateTime.Today;
        }

        private static string Value(XmlNode node, string xpath)
        {
            XmlNode n = (node == null) ? null : node.SelectSingleNode(xpath);
            return (n == null) ? null : n.InnerText;
        }

        private static XmlNode Add(XmlNode parent, string name, string text)
        {
            XmlDocument doc = parent as XmlDocument ?? parent.OwnerDocument;
            XmlElement element = doc.CreateElement(name);
            if (text != null)
            {
                element.InnerText = text;
            }
            parent.AppendChild(element);
            return element;
        }

        private static byte[] Bytes(XmlDocument doc)
        {
            using (MemoryStream ms = new MemoryStream())
            {
                XmlWriterSettings settings = new XmlWriterSettings { Encoding = new UTF8Encoding(false), Indent = true };
                using (XmlWriter writer = XmlWriter.Create(ms, settings))
                {
                    doc.Save(writer);
                }
                return ms.ToArray();
            }
        }

        private static void Publish(string folder, string name, byte[] content)
        {
            Publish(folder, new List<KeyValuePair<string, byte[]>> { new KeyValuePair<string, byte[]>(name, content) });
        }

        /// <summary>
        /// Writes the files in a folder of the terminal's own inside folder (which a watcher of folder
        /// does not see) and then moves them into place one right after the other.
        /// </summary>
        private static void Publish(string folder, List<KeyValuePair<string, byte[]>> files)
        {
            string staging = Path.Combine(folder, ".terminal");
            Directory.CreateDirectory(staging);
            foreach (KeyValuePair<string, byte[]> file in files)
            {
                File.WriteAllBytes(Path.Combine(staging, file.Key), file.Value);
            }
            foreach (KeyValuePair<string, byte[]> file in files)
            {
                string path = Path.Combine(folder, file.Key);
                if (File.Exists(path))
                {
                    File.Delete(path);
                }
                File.Move(Path.Combine(staging, file.Key), path);
            }
        }

        /// <summary>A reply that comes as a ZIP (name .zip) holding the reply XML (name .xml).</summary>
        private void PublishZip(string resName, XmlDocument doc)
        {
            using (MemoryStream ms = new MemoryStream())
            {
                using (ZipArchive zip = new ZipArchive(ms, ZipArchiveMode.Create, true))
                {
                    using (Stream entry = zip.CreateEntry(resName).Open())
                    {
                        byte[] content = Bytes(doc);
                        entry.Write(content, 0, content.Length);
                    }
                }
                Publish(resultFolder, resName.Replace(".xml", ".zip"), ms.ToArray());
            }
        }

        /// <summary>A one-page PDF showing the lines (ASCII).</summary>
        private static byte[] Pdf(List<string> lines)
        {
            StringBuilder text = new StringBuilder("BT /F1 11 Tf 50 800 Td 14 TL\n");
            foreach (string line in lines)
            {
                string ascii = new string(line.Select(c => c < 128 ? c : '?').ToArray());
                text.Append("(" + ascii.Replace("\\", "\\\\").Replace("(", "\\(").Replace(")", "\\)") + ") Tj T*\n");
            }
            text.Append("ET");
            string[] objects = {
                "<< /Type /Catalog /Pages 2 0 R >>",
                "<< /Type /Pages /Kids [3 0 R] /Count 1 >>",
                "<< /Type /Page /Parent 2 0 R /MediaBox [0 0 595 842] /Contents 4 0 R /Resources << /Font << /F1 5 0 R >> >> >>",
                "<< /Length " + text.Length + " >>\nstream\n" + text + "\nendstream",
                "<< /Type /Font /Subtype /Type1 /BaseFont /Helvetica >>" };
            StringBuilder pdf = new StringBuilder("%PDF-1.4\n");
            List<int> offsets = new List<int>();
            for (int i = 0; i < objects.Length; i++)
            {
                offsets.Add(pdf.Length);
                pdf.Append((i + 1) + " 0 obj\n" + objects[i] + "\nendobj\n");
            }
            int xref = pdf.Length;
            pdf.Append("xref\n0 " + (objects.Length + 1) + "\n0000000000 65535 f \n");
            foreach (int offset in offsets)
            {
                pdf.Append(offset.ToString("D10") + " 00000 n \n");
            }
            pdf.Append("trailer\n<< /Size " + (objects.Length + 1) + " /Root 1 0 R >>\nstartxref\n" + xref + "\n%%EOF\n");
            return Encoding.ASCII.GetBytes(pdf.ToString());
        }

        #endregion
    }
}
