using System;
using System.Xml;

namespace OnLineSK
{
    /// <summary>
    /// Reads the reply to the request built by OSKXmlWriter005 and carries its patient list and
    /// file identifier forward to the follow-up request.
    /// </summary>
    internal class OSKXmlReader006 : OSKXmlReader
    {
        private OnLineInfoArray oliArr = null;
        private OSKXmlWriter005 writer005 = null;
        private string receptionNumber = null;

        public OnLineInfoArray Info
        {
            get { return this.oliArr; }
        }

        public OSKXmlReader006(OSKXmlWriter005 writer005)
        {
            this.writer005 = writer005;
            this.oliArr = writer005.Info;
            this.fileIdentifer = writer005.FileIdentifer;
        }
        public string ReceptionNumber
        {
            get { return this.receptionNumber; }
        }

        public override void Update()
        {
            // Only the reception number is taken from the reply; the patient list stays the one
            // handed over by the writer.
            this.receptionNumber = Util.NodeValueStr(this.doc, "/XmlMsg/MessageBody/ReceptionNumber");
        }

        public override OSKXmlWriter GetNextWriter()
        {
            // The follow-up request needs both the original writer and this reader, so it is built
            // only after Update has run.
            return new OSKXmlWriter007(writer005, this);
        }
    }

    /// <summary>
    /// Reads an eligibility-check reply into the patient under inquiry and appends extra insurance
    /// rows and public-subsidy rows to the shared list.
    /// </summary>
    internal class OSKXmlReader002 : OSKXmlReader
    {
        /// <summary>照会中の患者情報</summary>
        protected OnLineInfo oli = null;
        protected OnLineInfoArray oliArr = new OnLineInfoArray();
        private string resFolder = "";
        private string faceFolder = "";
        private bool doubled = false;

        public OSKXmlReader002() { }

        public OSKXmlReader002(OSKXmlWriter001 writer001)
        {
            fileIdentifer = writer001.FileIdentifer;
            oli = writer001.Info;
            // The list is shared with the writer, so rows appended here are visible through the
            // writer as well.
            oliArr = writer001.InfoArr;
        }

        public OSKXmlReader002(OSKXmlReader reader, OnLineInfo oli, OnLineInfoArray oliArr)
        {
            // Reuses the parsed document and path of another reader instead of loading the file
            // again.
            this.doc = reader.GetXML();
            this.oli = oli;
            xmlPath = reader.XmlPath;
            this.oliArr = oliArr;
        }

        public OnLineInfo[] GetOliArr()
        {
            return oliArr.ToArray();
        }

        public void SetResultFolder(string resFolder)
        {
            this.resFolder = resFolder;
        }

        public void SetFaceFolder(string faceFolder)
        {
            this.faceFolder = faceFolder;
        }

        public override void Update()
        {
            XmlNode headerNode = doc.SelectSingleNode("/XmlMsg/MessageHeader");
            XmlNode bodyNode = doc.SelectSingleNode("/XmlMsg/MessageBody");
            UpdateBasicInfo(oli, headerNode, bodyNode);
            // Each ResultOfQualificationConfirmation is one insurance record; the first fills the
            // patient under inquiry and the rest become cloned rows.
            XmlNodeList resNodes = doc.SelectNodes("/XmlMsg/MessageBody/ResultList/ResultOfQualificationConfirmation");
            if (resNodes != null && resNodes.Count >= 1)
            {
                oli.SetNode(resNodes[0]);
                UpdateHobuf(oli, resNodes[0]);
                UpdatePerb(oli, resNodes[0]);
                oli.MakeChangeInfo();
                // The patient is added only when the list is empty, so a list already filled by
                // the caller does not get it twice.
                if (oliArr.Count == 0)
                {
                    oliArr.Add(oli);
                }
                // The doubled flag keeps a second Update on the same reader from appending the
                // extra rows again; with three results the list gains two clones only once.
                if (!doubled && resNodes.Count > 1)
                {
                    for (int i = 1; i < resNodes.Count; i++)
                    {
                        OnLineInfo oliNew = null;
                        oli.Clone(ref oliNew);
                        // Clone does not carry the result over here, so it is copied explicitly
                        // before the row's own nodes are applied.
                        oliNew.Result = oli.Result;
                        oliNew.SetIndex(i);
                        UpdateHobuf(oliNew, resNodes[i]);
                        UpdatePerb(oliNew, resNodes[i]);
                        // A record whose reply has no reference number inherits the first
                        // record's, so every row can still be matched later.
                        if (String.IsNullOrEmpty(oliNew.ReferenceUpdate))
                        {
                            oliNew.ReferenceUpdate = oli.ReferenceUpdate;
                        }
                        oliNew.MakeChangeInfo();

                        oliArr.Add(oliNew);
                    }
                    doubled = true;
                }
            }
            // Each PmhInfo names a separate subsidy file; every entry adds at least one subsidy
            // row, even when the file is missing or unreadable.
            XmlNodeList pmhNodes = doc.SelectNodes("/XmlMsg/MessageBody/PmhInfo");
            if (pmhNodes != null && pmhNodes.Count >= 1)
            {
                foreach (XmlNode pmhNode in pmhNodes)
                {
                    string name = Util.NodeValueStr(pmhNode, "RequestPmhFileName");
                    if (name == null)
                    {
                        continue;
                    }
                    // The reply file shares the request file's name with "req_" swapped for
                    // "res_".
                    string resName = name.Replace("req_", "res_");
                    string face = faceFolder + "\\" + resName;
                    string res1 = resFolder + "\\" + resName;

                    System.IO.FileInfo fi = null;
                    System.IO.FileInfo fi1 = new System.IO.FileInfo(face);
                    System.IO.FileInfo fi2 = new System.IO.FileInfo(res1);
                    // A file already in the face folder wins; otherwise it is moved there from the
                    // result folder, and a failed move is treated as a missing file.
                    if (fi1.Exists)
                    {
                        fi = fi1;
                    }
                    else if (fi2.Exists)
                    {
                        try
                        {
                            fi2.MoveTo(fi1.FullName);
                            fi = fi1;
                        }
                        catch
                        {
                            fi = null;
                        }
                    }
                    if(fi != null)
                    {
                        XmlDocument docpmh = new XmlDocument();
                        try
                        {
                            docpmh.Load(fi.FullName);
                        }
                        catch
                        {
                            OnLineInfo oliS = new OnLineInfo(oli.SKBase);
                            UpdateHobufKouhi(oliS, null, oli);
                            oliS.IsKouhi = true;
                            this.oliArr.Add(oliS);
                            continue;
                        }

                        XmlNodeList mediNodes = docpmh.SelectNodes("/XmlMsg/MessageBody/MedicalSubsidies");
                        if (mediNodes != null && mediNodes.Count >= 1)
                        {
                            // Every MedicalSubsidies node becomes its own subsidy row cloned from
                            // the patient under inquiry.
                            foreach (XmlNode mediNode in mediNodes)
                            {
                                OnLineInfo oliNewS = null;
                                oli.Clone(ref oliNewS);
                                oliNewS.SetNode(mediNode);
                                UpdateHobufKouhi(oliNewS, mediNode, oli);
                                oliNewS.MakeChangeInfoKouhi();

                                this.oliArr.Add(oliNewS);
                            }
                        }
                        else
                        {
                            OnLineInfo oliS = new OnLineInfo(oli.SKBase);
                            UpdateHobufKouhi(oliS, null, oli);
                            oliS.IsKouhi = true;
                            this.oliArr.Add(oliS);
                        }
                    }
                    else  //ファイルが存在しなかった場合
                    {
                        OnLineInfo oliS = new OnLineInfo(oli.SKBase);
                        UpdateHobufKouhi(oliS, null, oli);  //持たせる情報は同じ被保険者情報で、補-1の病歴・受給者情報を取得
                        oliS.IsKouhi = true;
                        this.oliArr.Add(oliS);
                    }
                }
            }
            // Recorded last so the patient points at this reader and its file after all rows are
            // built.
            this.oli.ResultXmlFile = this.xmlPath;
            this.oli.Reader = this;
        }
    }

    /// <summary>
    /// Same reading as OSKXmlReader002, but seeded from the OSKXmlWriter027 request.
    /// </summary>
    internal class OSKXmlReader028 : OSKXmlReader002
    {
        public OSKXmlReader028(OSKXmlWriter027 writer027)
        {
            fileIdentifer = writer027.FileIdentifer;
            oli = writer027.Info;
            oliArr = writer027.InfoArr;
        }
    }

}
