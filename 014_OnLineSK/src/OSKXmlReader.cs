/*
 * Reads reply XML documents into OnLineInfo patient records. A reader gets its document from
 * LoadXML, from LoadXmlFromStr, or from SetXML, which picks the newest cached reply whose header
 * carries the reader's file identifier. Request-specific readers take that identifier and their
 * patient records from the writer that sent the request. Their Update applies header and body
 * through UpdateBasicInfo and the static UpdateHobuf, UpdatePerb and UpdateHobufKouhi. Those fill
 * the HOBUF and PERB update buffers and end in SetChanged when they write. OSKXmlReader002 also
 * turns extra result records and public-expense reply files into further records.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Xml;
using Microsoft.VisualBasic;

namespace OnLineSK
{
    /// <summary>
    /// A reply XML and what is read from it. Used as is for a file found in the result or face
    /// folder, and as the base of the reader of each request kind, whose Update applies the reply to
    /// the patients. The static Update… methods map one reply record onto a patient's PERB and
    /// HOBUF update buffers.
    /// </summary>
    public class OSKXmlReader
    {
        /// <summary>
        /// The parsed reply. It stays null until LoadXML, LoadXmlFromStr, SetXML or a subclass
        /// constructor sets it. Date and the Update overrides of OSKXmlReader038 and
        /// OSKXmlReader016 test it before use.
        /// </summary>
        protected XmlDocument doc = null;
        /// <summary>
        /// Full path of the reply file. LoadXmlFromStr leaves it unchanged, and SetXML copies it
        /// from the matched cache entry.
        /// </summary>
        protected string xmlPath = null;
        /// <summary>The ArbitraryFileIdentifier of the request; the reply carries it back.</summary>
        protected string fileIdentifer = null;

        public OSKXmlReader()
        {
        }

        /// <summary>
        /// Applies the reply to the patients; the plain reader applies nothing.
        /// </summary>
        public virtual void Update()
        {
        }

        /// <summary>
        /// The request that follows this reply (a bulk request's result request), or null.
        /// </summary>
        public virtual OSKXmlWriter GetNextWriter()
        {
            return null;
        }

        public string FileIdentifer
        {
            get { return this.fileIdentifer; }
        }

        public string XmlPath
        {
            get { return this.xmlPath; }
            set { this.xmlPath = value; }
        }

        public string XmlName
        {
            get { return Path.GetFileName(this.xmlPath); }
        }

        /// <summary>
        /// When the reply file was written; once loaded, as it was then (the file may since be gone).
        /// </summary>
        public DateTime Date
        {
            // Uses the time captured by LoadXML. When loadedDate was never set (the document came
            // only from LoadXmlFromStr or SetXML), the current write time of xmlPath is read
            // instead.
            get { return (this.doc != null && this.loadedDate.Year > 1) ? this.loadedDate : File.GetLastWriteTime(this.xmlPath); }
        }
        /// <summary>
        /// Stays at the default DateTime (year 1) until LoadXML runs, which is why Date tests Year
        /// &gt; 1 to tell a loaded file from one that was not.
        /// </summary>
        private DateTime loadedDate;

        /// <summary>
        /// 照会区分 of the reply header (2 for an inquiry by insurance card number), 0 when the reply
        /// has none.
        /// </summary>
        public int Classification
        {
            get { return Util.NodeValueInt(this.doc, "/XmlMsg/MessageHeader/ReferenceClassification", 0); }
        }

        /// <summary>
        /// The ArbitraryIdentifier of the inquiry that the reply repeats back.
        /// </summary>
        public string ArbitraryIdentifer
        {
            get { return Util.NodeValueStr(this.doc, "/XmlMsg/MessageBody/QualificationConfirmSearchInfo/ArbitraryIdentifier"); }
        }

        public XmlDocument GetXML()
        {
            return this.doc;
        }

        /// <summary>
        /// Parses into a new document and assigns it only after Load succeeds. A missing or
        /// malformed file therefore throws and leaves doc, xmlPath and loadedDate as they were.
        /// </summary>
        public void LoadXML(string path)
        {
            XmlDocument newDoc = new XmlDocument();
            newDoc.Load(path);
            this.doc = newDoc;
            this.xmlPath = path;
            this.loadedDate = File.GetLastWriteTime(path);
            // A reader built from a writer already holds the request's identifier, and that
            // identifier is kept. Only a reader without one takes it from the file's header.
            if (this.fileIdentifer == null)
            {
                this.fileIdentifer = Util.NodeValueStr(this.doc, "/XmlMsg/MessageHeader/ArbitraryFileIdentifier");
            }
        }

        /// <summary>
        /// Replaces only the document; xmlPath, loadedDate and fileIdentifer keep their values. A
        /// parse failure throws before the assignment and leaves the old document.
        /// </summary>
        public void LoadXmlFromStr(string xml)
        {
            XmlDocument newDoc = new XmlDocument();
            newDoc.LoadXml(xml);
            this.doc = newDoc;
        }

        /// <summary>
        /// Takes the reply to this reader's request from the files loaded in the cache: the one whose
        /// header carries the request's file identifier (the newest, if several do).
        /// </summary>
        public void SetXML(Dictionary<string, OSKXmlReader> cache)
        {
            // Without an identifier there is nothing to match, so doc stays as it was.
            if (string.IsNullOrEmpty(this.fileIdentifer))
            {
                return;
            }
            OSKXmlReader found = null;
            foreach (OSKXmlReader reader in cache.Values)
            {
                // Entries with no document or with another identifier are skipped.
                if (reader.doc == null
                    || Util.NodeValueStr(reader.doc, "/XmlMsg/MessageHeader/ArbitraryFileIdentifier") != this.fileIdentifer)
                {
                    continue;
                }
                // The strict comparison keeps the first of two entries with equal Date, so a tie
                // is settled by the dictionary's enumeration order.
                if (found == null || found.Date < reader.Date)
                {
                    found = reader;
                }
            }
            if (found != null)
            {
                // The reader now shares the cache entry's XmlDocument object rather than a copy.
                // loadedDate is not taken over, so this reader's Date reads the file's write time.
                this.doc = found.doc;
                this.xmlPath = found.xmlPath;
            }
        }

        /// <summary>
        /// What every reply tells about the patient: the reply itself, the header's execution time,
        /// inquiry classification and error, and from the body (or a bulk unit) the processing error,
        /// the eligibility and a registered reference number.
        /// </summary>
        protected void UpdateBasicInfo(OnLineInfo oli, XmlNode header, XmlNode body)
        {
            // Without a patient record nothing is written.
            if (oli == null)
            {
                return;
            }
            if (this.doc != null)
            {
                oli.SetXML(this.doc);
                oli.ResultXml = this.doc.OuterXml;
            }
            // The path is recorded only while the file still exists; a reply moved away leaves the
            // earlier ResultXmlFile.
            if (this.xmlPath != null && File.Exists(this.xmlPath))
            {
                oli.ResultXmlFile = this.xmlPath;
            }
            // Each header value falls back to the record's current value, so an element the header
            // lacks leaves that field untouched.
            oli.FileIdentifer = Util.NodeValueStr(header, "ArbitraryFileIdentifier", oli.FileIdentifer);
            oli.ExecutionTime = Util.NodeValueStr(header, "ProcessExecutionTime", oli.ExecutionTime);
            oli.ReferenceClassification = Util.NodeValueInt(header, "ReferenceClassification", oli.ReferenceClassification);

            string code = Util.NodeValueStr(header, "ErrorCode");
            string message = Util.NodeValueStr(header, "ErrorMessage");
            // A header error is this reply's error state (2, else 0); a processing result in the body
            // is reported NG through Logger as the reply is matched, and OKOrNG clears it there.
            oli.Error = string.IsNullOrEmpty(code) ? 0 : 2;
            // The body's processing result is read only when the header has no error code, so a
            // header error wins. For example, header code E1 with body code P1 gives Error 2 and
            // ErrorCode E1 with the header's message.
            if (string.IsNullOrEmpty(code))
            {
                code = Util.NodeValueStr(body, "ProcessingResultCode");
                message = Util.NodeValueStr(body, "ProcessingResultMessage");
            }
            // With no code from either place, ErrorCode and ErrorMessage keep what they held
            // before.
            if (!string.IsNullOrEmpty(code))
            {
                oli.ErrorCode = code;
                oli.ErrorMessage = message;
            }

            oli.Result = Util.NodeValueInt(body, "QualificationValidity", oli.Result);
            // 照会番号の登録結果: the number now registered
            string reference = Util.NodeValueStr(body, "ReferenceNumberRegistrationInfo/ReferenceNumber");
            // code holds whichever error was found, so the registered number is stored only when
            // neither the header nor the body gave an error code.
            if (reference != null && string.IsNullOrEmpty(code))
            {
                oli.ReferenceCurrent = reference;
            }
        }

        /// <summary>
        /// One reply record (ResultOfQualificationConfirmation, or a welfare record) onto the
        /// patient's HOBUF update buffer and the patient's eligibility details. What the record
        /// leaves out keeps its value, except the card's end date, which is open when not given.
        /// </summary>
        public static void UpdateHobuf(OnLineInfo oli, XmlNode node)
        {
            if (oli == null || node == null)
            {
                return;
            }
            HOBUF h = oli.HobufUpdate;

            // 保険者番号、記号・番号・枝番 (a welfare record names its public expense numbers)
            string no = Util.NodeValueStr(node, "InsurerNumber", Util.NodeValueStr(node, "PublicExpenseNumber"));
            if (no != null)
            {
                h.ho_no = Narrow(no);
            }
            string number = Util.NodeValueStr(node, "InsuredIdentificationNumber", Util.NodeValueStr(node, "BeneficiaryNumber"));
            if (number != null)
            {
                string branch = Narrow(Util.NodeValueStr(node, "InsuredBranchNumber", ""));
                // Stores symbol, number and branch narrowed and joined by single spaces. For
                // example, ＡＢ, １２３ and 01 give "AB 123 01"; no branch gives "AB 123"; no symbol
                // gives " 123" with a leading space. MakeXML_HokenInfo splits this form at the
                // spaces.
                h.ho_hihono = Narrow(Util.NodeValueStr(node, "InsuredCardSymbol", "")) + " " + Narrow(number)
                            + (branch == "" ? "" : " " + branch);
            }
            h.ho_hihoname = Util.NodeValueStr(node, "InsuredName", h.ho_hihoname);
            h.ho_hokenshaname = Util.NodeValueStr(node, "InsurerName", Util.NodeValueStr(node, "WelfareOfficeName", h.ho_hokenshaname));
            string family = Util.NodeValueStr(node, "PersonalFamilyClassification");
            // Only 1 and 2 are accepted: 2 sets kazoku to 1 and 1 sets it to 0. Any other value,
            // or a missing element, leaves it.
            if (family == "1" || family == "2")
            {
                h.ho_shurui.kazoku = (family == "2") ? 1 : 0;
            }

            // 有効期間、資格取得・喪失、交付
            h.ho_kaishi = Util.NodeValueDateTimeYYYYMMDD(node, "InsuredCardValidDate", h.ho_kaishi);
            // Unlike the other dates, a missing end date resets ho_shuuryou to the default
            // DateTime instead of keeping the old value.
            h.ho_shuuryou = Util.NodeValueDateTimeYYYYMMDD(node, "InsuredCardExpirationDate", new DateTime());
            h.shikakukaishi = Util.NodeValueDateTimeYYYYMMDD(node, "QualificationDate", h.shikakukaishi);
            h.shikakushuuryou = Util.NodeValueDateTimeYYYYMMDD(node, "DisqualificationDate", h.shikakushuuryou);
            h.hihoCertificate = Util.NodeValueDateTimeYYYYMMDD(node, "InsuredCertificateIssuanceDate", h.hihoCertificate);

            // 負担割合 (percent); a 被保険者資格証明書 (05) pays in full
            int ratio = Util.NodeValueInt(node, "InsuredPartialContributionRatio", -1);
            // The -1 fallback marks a missing ratio. Only 0 to 100 is written, so a missing or
            // out-of-range value keeps ho_jikoritu.
            if (ratio >= 0 && ratio <= 100)
            {
                h.ho_jikoritu = (byte)ratio;
            }
            oli.InsuredCardClassification = Util.NodeValueStr(node, "InsuredCardClassification", oli.InsuredCardClassification);
            // The stored card class is tested, so a class of "05" kept from an earlier reply also
            // forces 100. An elderly certificate ratio read below still replaces it.
            if (oli.InsuredCardClassification == "05")
            {
                h.ho_jikoritu = 100;
            }

            // 高齢受給者証
            XmlNode elderly = node.SelectSingleNode("ElderlyRecipientCertificateInfo");
            if (elderly != null)
            {
                // Inside an elderly certificate block, each missing date resets to the default.
                // Without the block, every elderly field and the ratio set above stay.
                h.koureiCertificate = Util.NodeValueDateTimeYYYYMMDD(elderly, "ElderlyRecipientCertificateDate", new DateTime());
                h.koureiKaishibi = Util.NodeValueDateTimeYYYYMMDD(elderly, "ElderlyRecipientValidStartDate", new DateTime());
                h.koureiShuryobi = Util.NodeValueDateTimeYYYYMMDD(elderly, "ElderlyRecipientValidEndDate", new DateTime());
                int elderlyRatio = Util.NodeValueInt(elderly, "ElderlyRecipientContributionRatio", -1);
                if (elderlyRatio >= 0 && elderlyRatio <= 100)
                {
                    h.ho_jikoritu = (byte)elderlyRatio;
                }
            }

            // 限度額適用認定証 (given only with the patient's consent)
            oli.GendogakutekiyoNinteishoTeikyo2 = Util.NodeValueInt(node, "LimitApplicationCertificateRelatedConsFlg", oli.GendogakutekiyoNinteishoTeikyo2);
            XmlNode limit = node.SelectSingleNode("LimitApplicationCertificateRelatedInfo");
            // The limit-certificate fields change only when the block is present. Missing values
            // inside it then reset KougakuTekiyouKubun to "" and the dates to the default.
            if (limit != null)
            {
                h.KougakuTekiyouKubun = Util.NodeValueStr(limit, "LimitApplicationCertificateClassificationFlag", "");
                h.gendoCertificate = Util.NodeValueDateTimeYYYYMMDD(limit, "LimitApplicationCertificateDate", new DateTime());
                h.gendoKaishibi = Util.NodeValueDateTimeYYYYMMDD(limit, "LimitApplicationCertificateValidStartDate", new DateTime());
                h.gendoShuryobi = Util.NodeValueDateTimeYYYYMMDD(limit, "LimitApplicationCertificateValidEndDate", new DateTime());
                // 長期入院該当 (0x2711)
                if (limit.SelectSingleNode("LimitApplicationCertificateLongTermDate") != null)
                {
                    // Only the long-term element's presence is tested, not its value; a block
                    // without that element removes the entry again.
                    h.AddHoLogic(0x2711);
                }
                else
                {
                    h.HoLogicDelete(0x2711, 0x2711);
                }
            }

            // 特定疾病療養受療証: the one in force on the confirmation day makes the patient 長期
            XmlNodeList specifics = node.SelectNodes("SpecificDiseasesCertificateList/SpecificDiseasesCertificateInfo");
            if (specifics.Count > 0)
            {
                // A non-empty list resets the provision flag and Marucho before the search. If no
                // certificate in the list is in force, Marucho stays false while the earlier
                // chouki dates remain.
                oli.TokuteishippeiRyoyoJuryoshoTeikyo = 0;
                // The confirmation day counts only when its year is after 1900; otherwise today is
                // the reference day.
                DateTime day = oli.SKBase.ShikakuKakuninbi.Year > 1900 ? oli.SKBase.ShikakuKakuninbi : DateTime.Today;
                h.Marucho = false;
                foreach (XmlNode specific in specifics)
                {
                    DateTime start = Util.NodeValueDateTimeYYYYMMDD(specific, "SpecificDiseasesValidStartDate", new DateTime());
                    DateTime end = Util.NodeValueDateTimeYYYYMMDD(specific, "SpecificDiseasesValidEndDate", new DateTime());
                    // A certificate is in force when it starts on or before the day and has no
                    // end, or ends on or after the day. One that started earlier with no end
                    // matches; one that ended the day before does not. The first match wins and
                    // the loop stops.
                    if (start.Year > 1900 && start <= day && (end.Year < 1900 || day <= end))
                    {
                        h.Marucho = true;
                        h.choukiCertificate = Util.NodeValueDateTimeYYYYMMDD(specific, "SpecificDiseasesCertificateDate", new DateTime());
                        h.choukiKaishibi = start;
                        h.choukiShuryobi = end;
                        break;
                    }
                }
            }

            // 医療券・調剤券 (a single reply lists them under PublicExpenseResultList)
            XmlNodeList tickets = node.SelectNodes("PublicExpenseResultList/MedicalTicketInfo");
            // Tickets placed directly under the record, as in the bulk units read by
            // OSKXmlReader016, are found by this second query.
            if (tickets.Count == 0)
            {
                tickets = node.SelectNodes("MedicalTicketInfo");
            }
            if (tickets.Count > 0)
            {
                // Any ticket replaces the whole list and resets seihoIdx to 0; a record without
                // tickets keeps the old list.
                h.seihoList = new List<HOBUFSeiho>();
                foreach (XmlNode ticket in tickets)
                {
                    h.seihoList.Add(ReadSeiho(ticket));
                }
                h.seihoIdx = 0;
            }

            // 照会番号 and the consents to view drug, checkup, diagnosis and operation information
            string reference = Util.NodeValueStr(node, "ReferenceNumber");
            // A number in the reply becomes both the number to register and the current one.
            if (reference != null)
            {
                oli.ReferenceUpdate = reference;
                oli.ReferenceCurrent = reference;
            }
            oli.YakuzaiConsFlag = Util.NodeValueInt(node, "PharmacistsInfoConsFlg", oli.YakuzaiConsFlag);
            oli.YakuzaiConsTime = Util.NodeValueStr(node, "PharmacistsInfoConsTime", oli.YakuzaiConsTime);
            oli.YakuzaiAvailTime = Util.NodeValueStr(node, "PharmacistsInfoAvailableTime", oli.YakuzaiAvailTime);
            oli.TokuteiKenshinConsFlag = Util.NodeValueInt(node, "SpecificHealthCheckupsInfoConsFlg", oli.TokuteiKenshinConsFlag);
            oli.TokuteiKenshinConsTime = Util.NodeValueStr(node, "SpecificHealthCheckupsInfoConsTime", oli.TokuteiKenshinConsTime);
            oli.TokuteiKenshinAvailTime = Util.NodeValueStr(node, "SpecificHealthCheckupsInfoAvailableTime", oli.TokuteiKenshinAvailTime);
            oli.DiagnosisInfoConsFlg = Util.NodeValueInt(node, "DiagnosisInfoConsFlg", oli.DiagnosisInfoConsFlg);
            oli.DiagnosisInfoConsTime = Util.NodeValueStr(node, "DiagnosisInfoConsTime", oli.DiagnosisInfoConsTime);
            oli.DiagnosisInfoAvailableTime = Util.NodeValueStr(node, "DiagnosisInfoAvailableTime", oli.DiagnosisInfoAvailableTime);
            oli.OperationInfoConsFlg = Util.NodeValueInt(node, "OperationInfoConsFlg", oli.OperationInfoConsFlg);
            oli.OperationInfoConsTime = Util.NodeValueStr(node, "OperationInfoConsTime", oli.OperationInfoConsTime);
            oli.OperationInfoAvailableTime = Util.NodeValueStr(node, "OperationInfoAvailableTime", oli.OperationInfoAvailableTime);
            oli.Reason = Util.NodeValueStr(node, "ReasonOfLoss", oli.Reason);

            // Compared once, after every field above is written.
            SetChanged(oli);
        }

        /// <summary>
        /// A medical subsidy (MedicalSubsidies) onto a subsidy row of baseOli's patient. Without a
        /// node the row keeps the patient's insurance as it stands.
        /// </summary>
        public static void UpdateHobufKouhi(OnLineInfo oli, XmlNode node, OnLineInfo baseOli)
        {
            if (oli == null)
            {
                return;
            }
            // Set before the null test, so even a row without subsidy data is marked as a subsidy
            // row of baseOli.
            oli.IsKouhi = true;
            oli.BaseOli = baseOli;
            if (node == null)
            {
                if (baseOli != null)
                {
                    // Without a node, the row takes baseOli's data through ClonePH and returns
                    // before SetChanged, so Changed is not recomputed.
                    baseOli.ClonePH(ref oli);
                }
                return;
            }
            HOBUF h = oli.HobufUpdate;
            // The current value is the fallback and is narrowed again. Narrow turns null into "",
            // so ho_no is a string for the Length test below.
            h.ho_no = Narrow(Util.NodeValueStr(node, "MedicalSubsidyInsurerNumber", h.ho_no));
            h.ho_hihono = Narrow(Util.NodeValueStr(node, "MedicalSubsidyRecipientNumber", h.ho_hihono));
            // Both validity dates reset to the default when the subsidy gives none.
            h.ho_kaishi = Util.NodeValueDateTimeYYYYMMDD(node, "ValidFrom", new DateTime());
            h.ho_shuuryou = Util.NodeValueDateTimeYYYYMMDD(node, "ValidTo", new DateTime());
            // 法別番号: the first two digits of the subsidy's insurer number
            uint hobetu;
            // The first two characters must parse as a number, and the value is shifted left one
            // bit before setHobetu. For example, ho_no "12345678" gives 12 and passes 24; a
            // one-character number skips the step.
            if (h.ho_no.Length >= 2 && uint.TryParse(h.ho_no.Substring(0, 2), out hobetu))
            {
                h.ho_shurui.setHobetu(hobetu << 1);
            }
            SetChanged(oli);
        }

        /// <summary>
        /// One reply record onto the patient's PERB update buffer: name, kana, sex, birth date,
        /// postal code and address.
        /// </summary>
        public static void UpdatePerb(OnLineInfo oli, XmlNode node)
        {
            if (oli == null || node == null)
            {
                return;
            }
            PERB p = oli.PebufUpdate;
            p.pname = Util.NodeValueStr(node, "Name", p.pname);
            p.pkana = Util.NodeValueStr(node, "NameKana", p.pkana);
            string sex = Util.NodeValueStr(node, "Sex1");
            // Only "1" and "2" are accepted; any other value leaves psex.
            if (sex == "1" || sex == "2")
            {
                p.psex = byte.Parse(sex);
            }
            // pbirth may hold a time as well, which stays while the day is the same
            DateTime birth = Util.NodeValueDateTimeYYYYMMDD(node, "Birthdate", new DateTime());
            // The year test skips a missing date (default year 1). Comparing against pbirth.Date
            // means a stored birth at 09:00 on the same day keeps its time, while a different day
            // replaces it at midnight.
            if (birth.Year > 1900 && birth != p.pbirth.Date)
            {
                p.pbirth = birth;
            }
            p.anum = Util.NodeValueStr(node, "PostNumber", p.anum);
            p.jusho_moji = Util.NodeValueStr(node, "Address", p.jusho_moji);
            SetChanged(oli);
        }

        /// <summary>
        /// Builds a new entry from one ticket element. Text fields get whatever NodeValueStr gives
        /// for absent nodes, SelfPayAmount falls back to 0 and both dates fall back to the default
        /// DateTime.
        /// </summary>
        private static HOBUFSeiho ReadSeiho(XmlNode ticket)
        {
            HOBUFSeiho s = new HOBUFSeiho();
            s.sTicketType = Util.NodeValueStr(ticket, "TicketType");
            s.sIssueNumber = Util.NodeValueStr(ticket, "IssueNumber");
            s.sMedicalTreatmentMonth = Util.NodeValueStr(ticket, "MedicalTreatmentMonth");
            s.sDesignatedMedicalInstitutionCode = Util.NodeValueStr(ticket, "DesignatedMedicalInstitutionCode");
            s.sDesignatedMedicalInstitutionFlag = Util.NodeValueStr(ticket, "DesignatedMedicalInstitutionFlag");
            s.sDesignatedMedicalInstitutionName = Util.NodeValueStr(ticket, "DesignatedMedicalInstitutionName");
            s.sPrescriptionIssuerMedicalInstitutionCode = Util.NodeValueStr(ticket, "PrescriptionIssuerMedicalInstitutionCode");
            s.sPrescriptionIssuerMedicalInstitutionName = Util.NodeValueStr(ticket, "PrescriptionIssuerMedicalInstitutionName");
            s.sInjuryName1 = Util.NodeValueStr(ticket, "InjuryName1");
            s.sInjuryName2 = Util.NodeValueStr(ticket, "InjuryName2");
            s.sInjuryName3 = Util.NodeValueStr(ticket, "InjuryName3");
            s.sMedicalTreatmentType = Util.NodeValueStr(ticket, "MedicalTreatmentType");
            s.sSelfPayAmount = Util.NodeValueInt(ticket, "SelfPayAmount", 0);
            s.sDistrictContactName = Util.NodeValueStr(ticket, "DistrictContactName");
            s.sHandlingContactName = Util.NodeValueStr(ticket, "HandlingContactName");
            s.sSingleOrCombinedUse = Util.NodeValueStr(ticket, "SingleOrCombinedUse");
            s.sStatusOfSocialInsurance = Util.NodeValueStr(ticket, "StatusOfSocialInsurance");
            s.sConsistencyFlag = Util.NodeValueStr(ticket, "ConsistencyFlag");
            s.sStatusOfInfecton = Util.NodeValueStr(ticket, "StatusOfInfection");
            s.sStatusOfElderlyMedicalCare = Util.NodeValueStr(ticket, "StatusOfElderlyMedicalCare");
            s.sStatusOfPrefecturalExpenses = Util.NodeValueStr(ticket, "StatusOfPrefecturalExpenses");
            s.sRemarks1 = Util.NodeValueStr(ticket, "Remarks1");
            s.sRemarks2 = Util.NodeValueStr(ticket, "Remarks2");
            s.sRemarks3 = Util.NodeValueStr(ticket, "Remarks3");
            s.seihoKaishi = Util.NodeValueDateTimeYYYYMMDD(ticket, "ValidDateFrom", new DateTime());
            s.seihoShuryo = Util.NodeValueDateTimeYYYYMMDD(ticket, "ValidDateTo", new DateTime());
            return s;
        }

        /// <summary>
        /// 変更有無: whether the update buffers now differ from what the receipt program gave.
        /// </summary>
        private static void SetChanged(OnLineInfo oli)
        {
            // Compares the exported strings of both buffer pairs, so Changed becomes 1 when either
            // HOBUF or PERB differs, whichever update method called it.
            bool changed = oli.HobufCurrent.ExportSeStr() != oli.HobufUpdate.ExportSeStr()
                        || oli.PebufCurrent.ExportSeStr() != oli.PebufUpdate.ExportSeStr();
            oli.Changed = changed ? 1 : 0;
        }

        /// <summary>
        /// Card numbers come in full width; the receipt program keeps them in half width.
        /// </summary>
        private static string Narrow(string str)
        {
            // Null input becomes "", and surrounding spaces are trimmed after the width
            // conversion.
            return Strings.StrConv(str ?? "", VbStrConv.Narrow, 0).Trim();
        }
    }

    /// <summary>
    /// Reads the reply to an OSKXmlWriter005 request and shares that writer's patient array and
    /// identifier. Update takes only the reception number from the body, and GetNextWriter always
    /// builds an OSKXmlWriter007 from the writer and this reader.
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
            // Taken from the writer so that SetXML can find the reply by its header identifier.
            this.fileIdentifer = writer005.FileIdentifer;
        }
        public string ReceptionNumber
        {
            get { return this.receptionNumber; }
        }

        public override void Update()
        {
            // Read anew on every Update; no patient record is changed here.
            this.receptionNumber = Util.NodeValueStr(this.doc, "/XmlMsg/MessageBody/ReceptionNumber");
        }

        public override OSKXmlWriter GetNextWriter()
        {
            return new OSKXmlWriter007(writer005, this);
        }
    }

    /// <summary>
    /// Reads a qualification-confirmation reply for one patient. The first
    /// ResultOfQualificationConfirmation updates oli itself, and each further record adds a clone
    /// of oli to oliArr. Each PmhInfo entry adds subsidy rows built from a separate public-expense
    /// reply file.
    /// </summary>
    internal class OSKXmlReader002 : OSKXmlReader
    {
        /// <summary>照会中の患者情報</summary>
        protected OnLineInfo oli = null;
        /// <summary>
        /// Starts empty for the parameterless constructor. The other constructors replace it with
        /// the caller's array, which Update then appends to.
        /// </summary>
        protected OnLineInfoArray oliArr = new OnLineInfoArray();
        private string resFolder = "";
        private string faceFolder = "";
        /// <summary>
        /// Set once the extra result records have been cloned, so a repeated Update does not add
        /// them again. The subsidy rows below are appended on every call.
        /// </summary>
        private bool doubled = false;

        /// <summary>
        /// Used by OSKXmlReader028, whose constructor fills the fields itself.
        /// </summary>
        public OSKXmlReader002() { }

        public OSKXmlReader002(OSKXmlWriter001 writer001)
        {
            fileIdentifer = writer001.FileIdentifer;
            oli = writer001.Info;
            oliArr = writer001.InfoArr;
        }

        /// <summary>
        /// Reuses an already loaded reader's document and path. fileIdentifer is not copied, so
        /// SetXML on this reader returns without matching.
        /// </summary>
        public OSKXmlReader002(OSKXmlReader reader, OnLineInfo oli, OnLineInfoArray oliArr)
        {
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
            // Basic information is written only to oli; the clones below take it from oli through
            // Clone.
            UpdateBasicInfo(oli, headerNode, bodyNode);
            XmlNodeList resNodes = doc.SelectNodes("/XmlMsg/MessageBody/ResultList/ResultOfQualificationConfirmation");
            if (resNodes != null && resNodes.Count >= 1)
            {
                // The first record fills oli itself. UpdateHobuf and UpdatePerb each call
                // SetChanged, and the later call compares both buffers.
                oli.SetNode(resNodes[0]);
                UpdateHobuf(oli, resNodes[0]);
                UpdatePerb(oli, resNodes[0]);
                oli.MakeChangeInfo();
                // oli is added only to an empty array; if the writer's array already has entries,
                // it is not added here.
                if (oliArr.Count == 0)
                {
                    oliArr.Add(oli);
                }
                if (!doubled && resNodes.Count > 1)
                {
                    for (int i = 1; i < resNodes.Count; i++)
                    {
                        OnLineInfo oliNew = null;
                        // Clone fills oliNew from oli, and Result is copied explicitly. SetIndex
                        // then records the record's position, so the third record gets index 2.
                        oli.Clone(ref oliNew);
                        oliNew.Result = oli.Result;
                        oliNew.SetIndex(i);
                        UpdateHobuf(oliNew, resNodes[i]);
                        UpdatePerb(oliNew, resNodes[i]);
                        // A record without its own reference number inherits the first record's.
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
                    // The reply name is the request name with req_ replaced by res_, so req_A.xml
                    // becomes res_A.xml. The face folder is tried first; a file found only in the
                    // result folder is moved into the face folder.
                    string resName = name.Replace("req_", "res_");
                    string face = faceFolder + "\\" + resName;
                    string res1 = resFolder + "\\" + resName;

                    System.IO.FileInfo fi = null;
                    System.IO.FileInfo fi1 = new System.IO.FileInfo(face);
                    System.IO.FileInfo fi2 = new System.IO.FileInfo(res1);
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
                            // A failed move is handled the same as a missing file.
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
                            // An unreadable file still adds one subsidy row carrying oli's data
                            // through ClonePH, with no subsidy details.
                            OnLineInfo oliS = new OnLineInfo(oli.SKBase);
                            UpdateHobufKouhi(oliS, null, oli);
                            oliS.IsKouhi = true;
                            this.oliArr.Add(oliS);
                            continue;
                        }

                        XmlNodeList mediNodes = docpmh.SelectNodes("/XmlMsg/MessageBody/MedicalSubsidies");
                        if (mediNodes != null && mediNodes.Count >= 1)
                        {
                            // Each MedicalSubsidies element becomes its own clone of oli, with
                            // that subsidy's numbers and dates.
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
                            // A file without MedicalSubsidies gets the same single placeholder row
                            // as a missing or unreadable one.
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
            // Set unconditionally, even when UpdateBasicInfo skipped the path because the file was
            // gone.
            this.oli.ResultXmlFile = this.xmlPath;
            this.oli.Reader = this;
        }
    }

    /// <summary>
    /// Handles the reply to an OSKXmlWriter027 request with the same Update as OSKXmlReader002.
    /// Only the identifier and the records come from that writer.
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
