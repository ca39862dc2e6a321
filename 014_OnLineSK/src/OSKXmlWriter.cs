/*
 * Builds request XML documents, writes them to the request folder, and creates the readers that
 * take the replies. MakeXML calls a subclass's MakeXMLCore, which fills fileIdentifer and the file
 * name; the writers here also store the request text on the patient record. Only then are both
 * folders checked and the file written. GetReader hands the writer to the matching reader, which
 * uses the identifier to find the reply. MakeXML_HokenInfo splits the space-joined insured number
 * that the reader side builds. OSKXmlReader038 and OSKXmlReader016 read cancellation and bulk
 * replies; the bulk one splits a reply into per-patient records.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Xml;
using System.IO;
using System.Windows.Forms;

namespace OnLineSK
{
    public abstract class OSKXmlWriter : IWaitingXML
    {
        /// <summary>ファイル名の先頭13桁</summary>
        protected string fileIdentifer;
        /// <summary>
        /// The name that MakeXMLCore returns through its out parameter. It is null until MakeXML
        /// runs, and ResXmlName reads it.
        /// </summary>
        private string fileName;

        // 照会用xmlをつくる
        public abstract XmlDocument MakeXMLCore(out string fileName);

        public abstract OSKXmlReader GetReader();

        /// <summary>referenceファイル名の先頭13桁</summary>
        public virtual string FileIdentifer
        {
            get { return this.fileIdentifer; }
        }

        public virtual DateTime StartTime
        {
            // Read anew on each access, so writers that do not override it report the current
            // time.
            get { return DateTime.Now; }
        }

        /// <summary>
        /// Bulk requests take the start time of the bulk storage folder after writing; the other
        /// writers keep theirs.
        /// </summary>
        public virtual void SetStartTime(DateTime startTime)
        {
        }

        public void MakeXML(string requestXmlFolder, string resultXmlFolder)
        {
            // MakeXMLCore runs before the folder checks. The identifier and request text are
            // therefore set even when a folder is missing and no file is written.
            XmlDocument doc = this.MakeXMLCore(out this.fileName);
            if (!Directory.Exists(requestXmlFolder))
            {
                Logger.ErrOut("onlinesk.iniの[OnLineSK]RequestFoler=に設定したフォルダ " + requestXmlFolder + " が見つかりません。設定を確認してください。");
                return;
            }
            if (!Directory.Exists(resultXmlFolder))
            {
                Logger.ErrOut("onlinesk.iniの[OnLineSK]ResulrFoler=に設定したフォルダ " + resultXmlFolder + " が見つかりません。設定を確認してください。");
                return;
            }
            string file1 = requestXmlFolder + "\\" + fileName;
            try
            {
                // Writes the document's InnerXml, declaration included, as UTF-8 without a byte
                // order mark and replaces any file of the same name. A write failure is shown and
                // logged but not rethrown.
                using (StreamWriter sw = new StreamWriter(file1, false, new UTF8Encoding(false)))
                {
                    sw.Write(doc.InnerXml);
                    Logger.LogOut("MakeXML " + file1);
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show("XMLファイルの書き込みに失敗しました。\n" + file1);
                Logger.ErrOut("XMLファイルの書き込みに失敗しました。" + ex.Message);
            }
        }
        protected string MakeFileIdentifer(string head)
        {
            // Appends the local time to the millisecond as 17 digits (yyyyMMddHHmmssfff). Two
            // calls within one millisecond give the same identifier.
            return head + DateTime.Now.ToString("yyyyMMddHHmmssfff");
        }
        protected string MakeFileIdentifer_PID(string head, long pidnum)
        {
            // Gives the patient number, an underscore and the same 17-digit time, so pidnum 123
            // gives "123_" followed by the digits.
            return pidnum.ToString() + "_" + DateTime.Now.ToString("yyyyMMddHHmmssfff");
        }

        /// <summary>
        /// Writes insurer number, symbol, insured number and branch from either the current or the
        /// update HOBUF. yakuzaiTokutei picks the viewing-request element names and pads a
        /// 6-character insurer number with two leading spaces, so "123456" becomes "  123456".
        /// </summary>
        protected void MakeXML_HokenInfo(OnLineInfo oli, XmlDocument doc, XmlElement destNode, bool yakuzaiTokutei, bool useHobufUpdate)
        {
            XmlElement elementA = doc.CreateElement("InsurerNumber");
            destNode.AppendChild(elementA);
            string hono = oli.HobufCurrent.ho_no;
            if (useHobufUpdate)
            {
                hono = oli.HobufUpdate.ho_no;
            }
            elementA.InnerText = hono;
            if (yakuzaiTokutei && elementA.InnerText.Length == 6) { elementA.InnerText = "  " + elementA.InnerText; }
            string[] hihoubans = new string[] { };
            string hihono = oli.HobufCurrent.ho_hihono;
            if (useHobufUpdate)
            {
                hihono = oli.HobufUpdate.ho_hihono;
            }
            // With a null insured number the array stays empty and the number element below is left
            // blank.
            if (hihono != null)
            {
                // The insured number is split in the space-joined form the reader builds. "AB 123
                // 01" gives symbol AB, number 123 and branch 01; "AB 123" leaves the branch empty.
                hihoubans = hihono.Split(' ');
            }
            XmlElement elementB = null;
            if (yakuzaiTokutei)
            {
                elementB = doc.CreateElement("InsuranceCardSymbol");
            }
            else
            {
                elementB = doc.CreateElement("InsuredCardSymbol");
            }
            destNode.AppendChild(elementB);
            if (hihoubans.Length >= 2)
            {
                elementB.InnerText = hihoubans[0];
            }
            else if (!useHobufUpdate)  //半角スペース分
            {
                // A one-part number such as "123" goes out with an empty symbol, and the current
                // buffer is rewritten to " 123". That splits into two parts next time, so the
                // space is added only once.
                oli.HobufCurrent.ho_hihono = " " + oli.HobufCurrent.ho_hihono;
            }
            XmlElement elementC = null;
            if (yakuzaiTokutei)
            {
                elementC = doc.CreateElement("InsuredPersonIdentificationNumber");
            }
            else
            {
                elementC = doc.CreateElement("InsuredIdentificationNumber");
            }
            destNode.AppendChild(elementC);
            if (hihoubans.Length >= 2)
            {
                elementC.InnerText = hihoubans[1];
            }
            else if (hihoubans.Length >= 1)
            {
                elementC.InnerText = hihoubans[0];
            }
            XmlElement elementD = null;
            if (yakuzaiTokutei)
            {
                elementD = doc.CreateElement("BranchNumber");
            }
            else
            {
                elementD = doc.CreateElement("InsuredBranchNumber");
            }
            destNode.AppendChild(elementD);
            if (hihoubans.Length >= 3)
            {
                elementD.InnerText = hihoubans[2];
            }
        }

        protected XmlNode MakeXML_QualificationConfirmSearchInfo(OnLineInfo oli, XmlDocument doc)
        {
            // The element is created but not attached; the caller appends it where it belongs.
            XmlElement bulkConfirmUnitNode = doc.CreateElement("QualificationConfirmSearchInfo");//bulkの場合BulkConfirmUnit

            this.MakeXML_HokenInfo(oli, doc, bulkConfirmUnitNode, false, false);

            XmlElement elementE = doc.CreateElement("Birthdate");
            bulkConfirmUnitNode.AppendChild(elementE);
            // The birth date comes from the current PERB in yyyyMMdd form.
            elementE.InnerText = oli.PebufCurrent.pbirth.ToString("yyyyMMdd");

            XmlElement elementF = doc.CreateElement("ArbitraryIdentifier");//bulkの場合ReferenceNumber
            bulkConfirmUnitNode.AppendChild(elementF);
            string arb = this.MakeArbitraryIdentifer(oli);
            elementF.InnerText = arb;
            oli.ArbitraryFileIdentifier = arb;

            XmlElement elementH = doc.CreateElement("LimitApplicationCertificateRelatedConsFlg");
            // UpdateHobuf reads the reply's flag into GendogakutekiyoNinteishoTeikyo2, so the
            // value sent here is not overwritten by the reply.
            elementH.InnerText = oli.GendogakutekiyoNinteishoTeikyo.ToString();
            bulkConfirmUnitNode.AppendChild(elementH);
            return bulkConfirmUnitNode;
        }

        protected string MakeArbitraryIdentifer(OnLineInfo oli)
        {
            // Joins pidnum, ho_seq and the card's start date with underscores, with the day padded
            // to three digits. pidnum 42, ho_seq 3 and an unset start date give "42_3_000101001".
            return oli.PebufCurrent.pidnum + "_" + 
                oli.HobufCurrent.ho_seq + "_" +
                String.Format("{0:D4}{1:D2}{2:D3}", 
                            oli.HobufCurrent.ho_kaishi.Year,
                            oli.HobufCurrent.ho_kaishi.Month,
                            oli.HobufCurrent.ho_kaishi.Day);
        }
        public virtual string ReceptionNumber
        {
            get
            {
                return "";
            }
        }
        public virtual bool IsPDF
        {
            get
            {
                return false;
            }
        }
        public virtual bool IsZIP
        {
            get
            {
                return false;
            }
        }
        public virtual string PDFName
        {
            get
            {
                return "";
            }
        }
        public virtual string ZIPName
        {
            get
            {
                return "";
            }
        }
        public string ResXmlName
        {
            get
            {
                // Every "req" in the name becomes "res", matching the reply file names. MakeXML
                // must have run first, since fileName is null before that.
                return this.fileName.Replace("req", "res");
            }
        }
        public virtual bool IsIkkatsu
        {
            get
            {
                return false;
            }
        }

        /// <summary>
        /// Copied from OnLineSKBase.IkkatsuRetryTime when the writer is constructed, so later
        /// changes to that value do not reach existing writers.
        /// </summary>
        public int WaitingTime = OnLineSKBase.IkkatsuRetryTime;
    }

    #region 薬情閲覧情報

    /// <summary>
    /// Builds the drug-information viewing request for one patient. The header holds the
    /// institution code, the insurance numbers under the viewing element names and a patient-based
    /// identifier. The body holds the optional period and last-dispensing dates, the file category
    /// and the treatment flag when it is non-zero. GetReader returns a YZKXmlReader002.
    /// </summary>
    internal class YZKXmlWriter001 : OSKXmlWriter
    {
        protected OnLineInfo oli = null;
        private string resultXmlFolder;
        private int MedicalTreatmentFlag;

        public OnLineInfo Info
        {
            get
            {
                return oli;
            }
        }
        public override DateTime StartTime
        {
            get
            {
                return this.oli.StartTime;
            }
        }

        /// <summary>
        /// The request file name from the last MakeXMLCore call; PDFName derives the reply PDF name
        /// from it, so MakeXMLCore must run first.
        /// </summary>
        private string fileName_this;

        /// <summary>
        /// 薬剤情報閲覧要求電文
        /// </summary>
        public YZKXmlWriter001(OnLineInfo oli, string resultXmlFolder, int MedicalTreatmentFlag)
        {
            this.oli = oli;
            this.resultXmlFolder = resultXmlFolder;
            this.MedicalTreatmentFlag = MedicalTreatmentFlag;
        }

        /// <summary>
        /// 薬剤情報閲覧要求電文
        /// </summary>
        public override XmlDocument MakeXMLCore(out string fileName)
        {
            XmlDocument doc = new XmlDocument();

            XmlDeclaration declarationL = doc.CreateXmlDeclaration("1.0", "UTF-8", "no");
            doc.AppendChild(declarationL);

            // ルートディレクトリ
            XmlElement root = doc.CreateElement("XmlMsg");
            // The root carries this fixed text as a comment before its header and body children are added.
            root.AppendChild(doc.CreateComment("薬剤情報閲覧要求 YZKsiquc01req TKK-IF-001"));
            doc.AppendChild(root);

            // ヘッダー
            XmlElement headerNode = doc.CreateElement("MessageHeader");
            root.AppendChild(headerNode);
            XmlElement elementA = doc.CreateElement("MedicalInstitutionCode");
            headerNode.AppendChild(elementA);
            elementA.InnerText = OnLineSKBase.IryoukikanBango;
            MakeXML_HokenInfo(oli, doc, headerNode, true, false);
            XmlElement elementB = doc.CreateElement("ArbitraryFileIdentifier");
            headerNode.AppendChild(elementB);

            // The header identifier, which the reader matches, is patient-based, while the file
            // name below uses the request head. The two take separate clock readings and may
            // differ in their last digits.
            elementB.InnerText = MakeFileIdentifer_PID("YZKsiquc01req_", (int)oli.PebufCurrent.pidnum);
            fileIdentifer = elementB.InnerText;

            //MessageBody
            XmlElement messageBodyNode = doc.CreateElement("MessageBody");
            root.AppendChild(messageBodyNode);

            //薬剤受領者の開始年月
            if (this.oli.YJStart.Year > 1900)
            {
                XmlElement elementStartDate = doc.CreateElement("StartDate");
                elementStartDate.InnerText = this.oli.YJStart.ToString("yyyyMM");
                messageBodyNode.AppendChild(elementStartDate);
            }

            //薬剤受領者の終了年月
            if (this.oli.YJEnd.Year > 1900)
            {
                XmlElement elementEndDate = doc.CreateElement("EndDate");
                elementEndDate.InnerText = this.oli.YJEnd.ToString("yyyyMM");
                messageBodyNode.AppendChild(elementEndDate);
            }

            //最終調剤年月日
            if (this.oli.YJLast.Year > 1900)
            {
                XmlElement elementLastDate = doc.CreateElement("LastDate");
                elementLastDate.InnerText = this.oli.YJLast.ToString("yyyyMMdd");
                messageBodyNode.AppendChild(elementLastDate);
            }

            //ファイル区分
            XmlElement elementFileCategory = doc.CreateElement("FileCategory");
            elementFileCategory.InnerText = this.oli.FileCategory.ToString();
            messageBodyNode.AppendChild(elementFileCategory);

            // A zero flag leaves the element out.
            if (MedicalTreatmentFlag != 0)
            {
                XmlElement elementMedicalTreatmentFlag = doc.CreateElement("MedicalTreatmentFlag");
                elementMedicalTreatmentFlag.InnerText = MedicalTreatmentFlag.ToString();
                messageBodyNode.AppendChild(elementMedicalTreatmentFlag);
            }

            fileName = this.MakeFileIdentifer("YZKsiquc01req_") + ".xml";
            fileName_this = fileName;
            // The full request text, declaration included, is kept on the patient record.
            this.oli.RequestXml = doc.InnerXml;

            return doc;
        }

        /// <summary>
        /// 閲覧データを受けるクラスのインスタンスを取得する
        /// </summary>
        public override OSKXmlReader GetReader()
        {
            return new YZKXmlReader002(this);
        }

        public override bool IsPDF
        {
            get
            {
                // File categories 1 and 3 are treated as coming back with a PDF.
                if (this.oli.FileCategory == 1 || this.oli.FileCategory == 3)
                {
                    return true;
                }
                return false;
            }
        }

        public override string PDFName
        {
            get
            {
                // Turns the request name into the reply name with a .pdf extension inside the
                // result folder, so YZKsiquc01req_<time>.xml becomes YZKsiquc01res_<time>.pdf.
                string tempStr = fileName_this.Replace("req", "res").Replace(".xml", ".pdf");
                return System.IO.Path.Combine(resultXmlFolder, tempStr);
            }
        }
    }

    /// <summary>
    /// Builds the specific-health-checkup viewing request in the same form as YZKXmlWriter001 but
    /// without the date elements. Only file category 1 is treated as returning a PDF, and GetReader
    /// returns a TKKXmlReader002.
    /// </summary>
    internal class TKKXmlWriter001 : OSKXmlWriter
    {
        protected OnLineInfo oli = null;
        private string resultXmlFolder;
        private int MedicalTreatmentFlag;

        public OnLineInfo Info
        {
            get
            {
                return oli;
            }
        }
        public override DateTime StartTime
        {
            get
            {
                return this.oli.StartTime;
            }
        }

        private string fileName_this;

        /// <summary>
        /// 特定健診情報閲覧要求電文
        /// </summary>
        public TKKXmlWriter001(OnLineInfo oli, string resultXmlFolder, int MedicalTreatmentFlag)
        {
            this.oli = oli;
            this.resultXmlFolder = resultXmlFolder;
            this.MedicalTreatmentFlag = MedicalTreatmentFlag;
        }

        /// <summary>
        /// 特定健診情報閲覧要求電文
        /// </summary>
        public override XmlDocument MakeXMLCore(out string fileName)
        {
            XmlDocument doc = new XmlDocument();

            XmlDeclaration declarationL = doc.CreateXmlDeclaration("1.0", "UTF-8", "no");
            doc.AppendChild(declarationL);

            // ルートディレクトリ
            XmlElement root = doc.CreateElement("XmlMsg");
            root.AppendChild(doc.CreateComment("特定健診情報閲覧要求 TKKsiquc01req TKK-IF-001"));
            doc.AppendChild(root);

            // ヘッダー
            XmlElement headerNode = doc.CreateElement("MessageHeader");
            root.AppendChild(headerNode);
            XmlElement elementA = doc.CreateElement("MedicalInstitutionCode");
            headerNode.AppendChild(elementA);
            elementA.InnerText = OnLineSKBase.IryoukikanBango;
            MakeXML_HokenInfo(oli, doc, headerNode, true, false);
            XmlElement elementB = doc.CreateElement("ArbitraryFileIdentifier");
            headerNode.AppendChild(elementB);

            // As in the drug request, the header identifier is patient-based and separate from the
            // file name built below.
            elementB.InnerText = MakeFileIdentifer_PID("TKKsiquc01req_", (int)oli.PebufCurrent.pidnum);
            fileIdentifer = elementB.InnerText;

            //MessageBody
            XmlElement messageBodyNode = doc.CreateElement("MessageBody");
            root.AppendChild(messageBodyNode);

            //ファイル区分
            XmlElement elementFileCategory = doc.CreateElement("FileCategory");
            elementFileCategory.InnerText = this.oli.FileCategory.ToString();
            messageBodyNode.AppendChild(elementFileCategory);

            if (MedicalTreatmentFlag != 0)
            {
                XmlElement elementMedicalTreatmentFlag = doc.CreateElement("MedicalTreatmentFlag");
                elementMedicalTreatmentFlag.InnerText = MedicalTreatmentFlag.ToString();
                messageBodyNode.AppendChild(elementMedicalTreatmentFlag);
            }

            fileName = this.MakeFileIdentifer("TKKsiquc01req_") + ".xml";
            fileName_this = fileName;
            this.oli.RequestXml = doc.InnerXml;

            return doc;
        }

        /// <summary>
        /// 閲覧データを受けるクラスのインスタンスを取得する
        /// </summary>
        public override OSKXmlReader GetReader()
        {
            return new TKKXmlReader002(this);
        }

        public override bool IsPDF
        {
            get
            {
                if (this.oli.FileCategory == 1)
                {
                    return true;
                }
                return false;
            }
        }

        public override string PDFName
        {
            get
            {
                string tempStr = fileName_this.Replace("req", "res").Replace(".xml", ".pdf");
                return System.IO.Path.Combine(resultXmlFolder, tempStr);
            }
        }
    }

    #endregion


    #region 限度額適用認定証交付に係る確認一括要求

    /// <summary>
    /// Builds one bulk limit-certificate confirmation request covering every record in the array,
    /// with one ReferenceNumberRegistrationInfo unit per patient. The header identifier doubles as
    /// the file name, and GetReader returns an OSKXmlReader010.
    /// </summary>
    internal class OSKXmlWriter009 : OSKXmlWriter
    {
        protected OnLineInfoArray oliArr = null;
        public OnLineInfoArray Info
        {
            get
            {
                return oliArr;
            }
        }

        public OSKXmlWriter009(OnLineInfoArray oliArr)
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

        /// <summary>
        /// 限度額適用認定証交付に係る確認一括要求
        /// </summary>
        public override XmlDocument MakeXMLCore(out string fileName)
        {
            XmlDocument doc = new XmlDocument();

            XmlDeclaration declarationL = doc.CreateXmlDeclaration("1.0", "UTF-8", "no");
            doc.AppendChild(declarationL);

            // ルートディレクトリ
            XmlElement root = doc.CreateElement("XmlMsg");
            doc.AppendChild(root);

            // ヘッダー
            XmlElement headerNode = doc.CreateElement("MessageHeader");
            root.AppendChild(headerNode);
            XmlElement elementA = doc.CreateElement("MedicalInstitutionCode");
            headerNode.AppendChild(elementA);
            elementA.InnerText = OnLineSKBase.IryoukikanBango;
            XmlElement elementB = doc.CreateElement("ArbitraryFileIdentifier");
            headerNode.AppendChild(elementB);

            // The identifier and the file name below come from one clock reading, so the file name
            // is the identifier plus ".xml".
            this.fileIdentifer = this.MakeFileIdentifer("OQSmuimm01req_");
            elementB.InnerText = this.fileIdentifer;

            //MessageBody
            XmlElement messageBodyNode = doc.CreateElement("MessageBody");
            root.AppendChild(messageBodyNode);

            foreach (OnLineInfo oli in oliArr)
            {
                XmlElement bulkConfirmUnitNode = doc.CreateElement("ReferenceNumberRegistrationInfo");
                messageBodyNode.AppendChild(bulkConfirmUnitNode);

                XmlElement referenceNumberElement = doc.CreateElement("ReferenceNumber");
                bulkConfirmUnitNode.AppendChild(referenceNumberElement);
                // A record with no number to register gets its patient number instead, and that
                // number is also written back into ReferenceUpdate.
                if (!String.IsNullOrEmpty(oli.ReferenceUpdate))
                {
                    referenceNumberElement.InnerText = oli.ReferenceUpdate;
                }
                else  //fail safe
                {
                    oli.ReferenceUpdate = oli.PebufCurrent.pidnum.ToString();
                    referenceNumberElement.InnerText = oli.ReferenceUpdate;
                }
                // Inside each unit the reference number comes first, then the current insurance
                // numbers.
                this.MakeXML_HokenInfo(oli, doc, bulkConfirmUnitNode, false, false);

                // Each record stores the document as built so far. The first record's text
                // therefore holds only its own unit, and the last record's holds all units.
                oli.RequestXml = doc.InnerXml;
            }
            fileName = this.fileIdentifer + ".xml";
            return doc;
        }

        /// <summary>
        /// 閲覧データを受けるクラスのインスタンスを取得する
        /// </summary>
        public override OSKXmlReader GetReader()
        {
            return new OSKXmlReader010(this);
        }
    }
    #endregion


    #region 限度額適用認定申請・標準負担額減額認定申請書情報取消要求

    /// <summary>
    /// Reads the reply to an OSKXmlWriter037 cancellation request into that writer's record. It
    /// then copies the body's processing result over ErrorCode and ErrorMessage whenever the body
    /// has one. Its IError properties read them back from the record.
    /// </summary>
    internal class OSKXmlReader038 : OSKXmlReader, IError
    {
        protected OnLineInfo oli = null;

        public OSKXmlReader038(OSKXmlWriter037 writer037)
        {
            this.oli = writer037.Info;
            this.fileIdentifer = writer037.FileIdentifer;
        }

        public override void Update()
        {
            if (this.doc == null) { return; }
            XmlNode headerNode = this.doc.SelectSingleNode("/XmlMsg/MessageHeader");
            XmlNode bodyNode = this.doc.SelectSingleNode("/XmlMsg/MessageBody");
            this.UpdateBasicInfo(oli, headerNode, bodyNode);
            // Unlike in UpdateBasicInfo, the body's code replaces the stored one even after a
            // header error. Header E1 with body P1 leaves ErrorCode P1, while Error stays 2.
            string errCode = Util.NodeValueStr(bodyNode, "ProcessingResultCode");
            if (errCode != null)
            {
                oli.ErrorCode = errCode;
            }
            string errMsg = Util.NodeValueStr(bodyNode, "ProcessingResultMessage");
            if (errMsg != null)
            {
                oli.ErrorMessage = errMsg;
            }
            this.oli.Reader = this;
        }
        public string ErrorCode
        {
            get { return this.oli.ErrorCode; }
        }

        public string ErrorMessage
        {
            get { return this.oli.ErrorMessage; }
        }
    }

    #endregion


    #region 特定疾病療養受療証 限度額適用認定証交付に係る確認一括要求・受領（服薬情報等履歴確認）

    /// <summary>
    /// Reads a bulk reply. Update takes header fields and counts the BulkConfirmUnit elements, and
    /// MakeOnlineInfoArray turns each unit into its own record with a rebuilt single-patient reply.
    /// MoveToHozonFolder and CopyToHozonFolder place files in a given folder. SetError hands
    /// OnLineSKBase either null or this reader as the error.
    /// </summary>
    internal class OSKXmlReader016 : OSKXmlReader, IIkkatsuReader, IError
    {
        private OSKXmlWriter015 writer015;
        private int arrCt;
        private string errorCode = null;
        private string errorMessage = null;
        protected string receptionNumber = null;
        private string segmentOfResult = null;
        private string processExecutionTime = null;

        private string medicalTreatmentMonth = null;

        /// <summary>
        /// These start as empty strings rather than null.
        /// </summary>
        protected string consentDateFrom = "";
        protected string consentDateTo = "";
        protected string examinationDateFrom = "";
        protected string examinationDateTo = "";

        public OSKXmlReader016(OSKXmlWriter015 writer015)
        {
            this.writer015 = writer015;
            // The writer's reception number is the starting value; Update replaces it with the
            // header's.
            this.receptionNumber = writer015.ReceptionNumber;
        }

        /// <summary>
        /// コンストラクタ
        /// </summary>
        /// <param name="fileName"></param>
        public OSKXmlReader016(string fileName)
        {
            // Loads the file at once, so a missing or malformed file throws from the constructor.
            // fileIdentifer stays null, and SetXML then returns without matching.
            Logger.LogOut("OSKXmlReader016 Constructor In fileName=" + fileName);
            this.xmlPath = fileName;
            this.doc = new XmlDocument();
            Logger.LogOut("OSKXmlReader016 Constructor Before doc.Load");
            this.doc.Load(fileName);
            Logger.LogOut("OSKXmlReader016 Constructor After doc.Load");
        }

        public OSKXmlReader016() { }

        public string ReceptionNumber
        {
            get
            {
                return this.receptionNumber;
            }
        }

        public string ErrorCode
        {
            get
            {
                return errorCode;
            }
        }
        public string ErrorMessage
        {
            get
            {
                return errorMessage;
            }
        }
        public string SegmentOfResult
        {
            get
            {
                return segmentOfResult;
            }
        }
        public string ProcessExecutionTime
        {
            get
            {
                return processExecutionTime;
            }
        }

        public string MedicalTreatmentMonth
        {
            get { return medicalTreatmentMonth; }
        }

        public string ConsentDateFrom
        {
            get
            {
                return consentDateFrom;
            }
        }
        public string ConsentDateTo
        {
            get
            {
                return consentDateTo;
            }
        }

        public string ExaminationDateFrom
        {
            get
            {
                return examinationDateFrom;
            }
        }
        public string ExaminationDateTo
        {
            get
            {
                return examinationDateTo;
            }
        }

        public override void Update()
        {
            Logger.LogOut("OSKXmlReader016 Update In");
            if (this.doc == null) { return; }
            Logger.LogOut("OSKXmlReader016 Update 1");
            // Update takes the error from the header, while ReadError takes it from the body and
            // overwrites these two fields. Whichever runs last decides.
            errorCode = Util.NodeValueStr(this.doc, "/XmlMsg/MessageHeader/ErrorCode");
            Logger.LogOut("OSKXmlReader016 Update 2");
            errorMessage = Util.NodeValueStr(this.doc, "/XmlMsg/MessageHeader/ErrorMessage");
            Logger.LogOut("OSKXmlReader016 Update 3");
            segmentOfResult = Util.NodeValueStr(this.doc, "/XmlMsg/MessageHeader/SegmentOfResult");
            Logger.LogOut("OSKXmlReader016 Update 4");
            receptionNumber = Util.NodeValueStr(this.doc, "/XmlMsg/MessageHeader/ReceptionNumber");
            Logger.LogOut("OSKXmlReader016 Update 5");
            processExecutionTime = Util.NodeValueStr(this.doc, "/XmlMsg/MessageHeader/ProcessExecutionTime");
            Logger.LogOut("OSKXmlReader016 Update 6");
            medicalTreatmentMonth = Util.NodeValueStr(this.doc, "/XmlMsg/MessageBody/QualificationConfirmSearchInfo/MedicalTreatmentMonth");
            Logger.LogOut("OSKXmlReader016 Update 7");

            XmlNodeList xnl = this.doc.SelectNodes("/XmlMsg/MessageBody/BulkConfirmUnit");
            Logger.LogOut("OSKXmlReader016 Update 8");
            // Reset before counting, so a reply without units reports 0.
            arrCt = 0;
            if (xnl != null)
            {
                Logger.LogOut("OSKXmlReader016 Update 9");
                arrCt = xnl.Count;
            }
            Logger.LogOut("OSKXmlReader016 Update 10");
        }

        public void ReadError()
        {
            if (this.doc == null) { return; }
            errorCode = Util.NodeValueStr(this.doc, "/XmlMsg/MessageBody/ProcessingResultCode");
            errorMessage = Util.NodeValueStr(this.doc, "/XmlMsg/MessageBody/ProcessingResultMessage");
        }

        public int OnLineInfoCount
        {
            get
            {
                return arrCt;
            }
        }


        public void ChildNodeNameConv(XmlDocument doc, XmlNode node)
        {
            // Renames each welfare element to its insurance counterpart by creating a new element
            // that carries over only the text. The new element goes to the end of node's children,
            // and only the first element of each name is renamed.
            Dictionary<string, string> convDic = new Dictionary<string, string>();

            convDic.Add("PublicExpenseNumber", "InsurerNumber");
            convDic.Add("BeneficiaryNumber", "InsuredIdentificationNumber");
            convDic.Add("WelfareOfficeName", "InsurerName");

            foreach (string orgPath in convDic.Keys)
            {
                XmlNode orgEle = node.SelectSingleNode(orgPath);
                if (orgEle != null)
                {
                    string values = orgEle.InnerText;

                    XmlElement convedEle = doc.CreateElement(convDic[orgPath]);
                    convedEle.InnerText = values;

                    node.RemoveChild(orgEle);
                    node.AppendChild(convedEle);
                }
            }

            return;
        }
        /// <summary>
        /// OnLineInfoのリストを作成する
        /// </summary>
        public virtual OnLineInfoArray MakeOnlineInfoArray(OnLineSKBase skbase, OnLineInfo baseOli)
        {
            // Needs doc loaded. Each unit starts from a new record that takes baseOli's data
            // through ClonePH before the unit's own result is applied.
            OnLineInfoArray bulkInfo = new OnLineInfoArray();
            XmlNodeList xnl = this.doc.SelectNodes("/XmlMsg/MessageBody/BulkConfirmUnit");
            foreach (XmlNode xn in xnl)
            {
                OnLineInfo oliL = new OnLineInfo(skbase);
                baseOli.ClonePH(ref oliL);
                oliL.IryoufujoIkkatsuMode = true;
                XmlNode xnResult = xn.SelectSingleNode("ResultOfQualificationConfirmation");
                //ここで加入者資格情報をセット
                UpdatePerb(oliL, xnResult);
                UpdateHobuf(oliL, xnResult);

                oliL.SetNode(xnResult);
                oliL.SetXML(doc);
                oliL.MakeChangeInfo();

                #region 結果XMLの組み立て

                // The rebuilt reply has no declaration. Its header copies the bulk header's
                // markup, and its body holds the one result under ResultList, like a single reply.
                XmlDocument newXmlDoc = new XmlDocument();
                XmlElement newXmlMsgNode = newXmlDoc.CreateElement("XmlMsg");
                newXmlDoc.AppendChild(newXmlMsgNode);
                string headerStr = doc.SelectSingleNode("/XmlMsg/MessageHeader").InnerXml;
                XmlElement newHeaderNode = newXmlDoc.CreateElement("MessageHeader");
                newHeaderNode.InnerXml = headerStr;
                newXmlMsgNode.AppendChild(newHeaderNode);

                XmlElement newBodyNode = newXmlDoc.CreateElement("MessageBody");
                newXmlMsgNode.AppendChild(newBodyNode);

                XmlElement newResultListNode = newXmlDoc.CreateElement("ResultList");
                newBodyNode.AppendChild(newResultListNode);

                XmlElement newResultOfQualificationConfirmationNode = newXmlDoc.CreateElement("ResultOfQualificationConfirmation");
                newResultOfQualificationConfirmationNode.InnerXml = xnResult.InnerXml;
                newResultListNode.AppendChild(newResultOfQualificationConfirmationNode);

                XmlNodeList medicalTicketlist = newResultOfQualificationConfirmationNode.SelectNodes("MedicalTicketInfo");
                XmlElement newPublicExpenseResultListNode = newXmlDoc.CreateElement("PublicExpenseResultList");

                // Tickets are gathered into a list first so that moving them does not disturb the
                // node list being read. The list element is appended on each pass, which only
                // moves it to the end, and it is never added when there are no tickets.
                List<XmlNode> ticketnodes = new List<XmlNode>();
                foreach (XmlNode listednode in medicalTicketlist)
                {
                    ticketnodes.Add(listednode);
                }
                foreach (XmlNode ticketnode in ticketnodes)
                {
                    newResultOfQualificationConfirmationNode.RemoveChild(ticketnode);
                    newPublicExpenseResultListNode.AppendChild(ticketnode);
                    newResultOfQualificationConfirmationNode.AppendChild(newPublicExpenseResultListNode);
                }

                // Renaming runs after the move, so only direct children of the result are renamed,
                // not elements inside the tickets.
                ChildNodeNameConv(newXmlDoc, newResultOfQualificationConfirmationNode);

                oliL.ResultXml = newXmlDoc.InnerXml;

                #endregion

                // The reference number sits beside the result in the unit, not inside it.
                oliL.ReferenceUpdate = Util.NodeValueStr(xn, "ReferenceNumber");

                // Every unit gets Result 1; the unit's QualificationValidity is not read here.
                oliL.Result = 1;
                oliL.Reason = Util.NodeValueStr(xnResult, "ReasonOfLoss", "");
                bulkInfo.Add(oliL);
            }
            return bulkInfo;
        }

        /// <summary>
        /// XMLファイルを退避ディレクトリに移動またはコピーする
        /// </summary>
        /// <param name="orgFile">退避フォルダに移動させるファイルのフルパス</param>
        /// <param name="multiFolder">移動先フォルダ</param>
        /// <param name="bMove">trueなら移動、falseならコピー</param>
        private void MovoToHozonFolderCore(string orgFile, string multiFolder, bool bMove)
        {
            // A missing target is moved or copied outside the try, so its errors reach the caller.
            // An existing target is deleted first, and errors on that path are only logged.
            string filePath = multiFolder + "\\" + System.IO.Path.GetFileName(orgFile);
            if (System.IO.File.Exists(filePath) == false)
            {
                if (bMove)
                {
                    System.IO.File.Move(orgFile, filePath);
                }
                else
                {
                    System.IO.File.Copy(orgFile, filePath);
                }
            }
            else
            {
                try
                {
                    System.IO.File.Delete(filePath);
                    if (bMove)
                    {
                        System.IO.File.Move(orgFile, filePath);
                    }
                    else
                    {
                        System.IO.File.Copy(orgFile, filePath);
                    }
                }
                catch (Exception ex)
                {
                    Logger.ErrOut("MoveToHozonFolder 016 Falied FileName = " + filePath + " Err=" + ex.Message);
                }
            }
        }

        /// <summary>
        /// XMLファイルを退避ディレクトリに移動する
        /// </summary>
        /// <param name="orgFile">退避フォルダに移動させるファイルのフルパス</param>
        /// <param name="multiFolder">移動先フォルダ</param>
        public void MoveToHozonFolder(string orgFile, string multiFolder)
        {
            MovoToHozonFolderCore(orgFile, multiFolder, true);
        }

        /// <summary>
        /// XMLファイルを退避ディレクトリにコピーする
        /// </summary>
        /// <param name="orgFile">退避フォルダにコピーするファイルのフルパス</param>
        /// <param name="multiFolder">コピー先フォルダ</param>
        public void CopyToHozonFolder(string orgFile, string multiFolder)
        {
            MovoToHozonFolderCore(orgFile, multiFolder, false);
        }

        public void SetError(int loc, OnLineSKBase skbase)
        {
            // An empty code reports null; otherwise this reader itself is passed as the IError.
            if (String.IsNullOrEmpty(this.errorCode))
            {
                skbase.SetError(loc, null);
            }
            else
            {
                skbase.SetError(loc, this);
            }
        }

        public int Kind
        {
            get { return 10; }
        }
    }
    #endregion

}
