/*
 * Turns reply elements into display lines for the confirmation text. The tag arrays give, per
 * section, which elements are shown and in what order. GetKakuninResultElementText reads one
 * element, picks its label, and converts its value by the first rule that fits the tag: a code
 * table, or a date, time, month or ratio format. A value that no rule converts is shown trimmed as
 * it stands.
 */
using System;
using System.Collections.Generic;
using System.Xml;

namespace OnLineSK
{
    /// <summary>
    /// The element names shown for each section of the confirmation text (OnLineInfo.
    /// MakeKakuninResultText), their labels, and the code values turned into words. A line is
    /// "label\tvalue".
    /// </summary>
    public static class XMLCodeConvTable
    {
        /// <summary>患者 (ResultOfQualificationConfirmation)</summary>
        public static readonly string[] KanjaTags = {
            "Name", "NameKana", "Sex1", "Birthdate", "PostNumber", "Address" };

        /// <summary>被保険者証 (ResultOfQualificationConfirmation)</summary>
        public static readonly string[] InsuranceTags = {
            "InsuredCardClassification", "InsurerNumber", "InsurerName", "InsuredCardSymbol",
            "InsuredIdentificationNumber", "InsuredBranchNumber", "PersonalFamilyClassification",
            "InsuredName", "QualificationDate", "InsuredCardValidDate", "InsuredCardExpirationDate",
            "InsuredPartialContributionRatio", "DisqualificationDate", "ReasonOfLoss" };

        /// <summary>高齢受給者 (ElderlyRecipientCertificateInfo)</summary>
        public static readonly string[] ElderlyTags = {
            "ElderlyRecipientCertificateDate", "ElderlyRecipientValidStartDate",
            "ElderlyRecipientValidEndDate", "ElderlyRecipientContributionRatio" };

        /// <summary>限度額適用認定証関連 (ResultOfQualificationConfirmation)</summary>
        public static readonly string[] LimitTags1 = {
            "LimitApplicationCertificateRelatedConsFlg", "LimitApplicationCertificateRelatedConsTime" };

        /// <summary>限度額適用認定証関連 (LimitApplicationCertificateRelatedInfo)</summary>
        public static readonly string[] LimitTags2 = {
            "LimitApplicationCertificateClassificationFlag", "LimitApplicationCertificateDate",
            "LimitApplicationCertificateValidStartDate", "LimitApplicationCertificateValidEndDate",
            "LimitApplicationCertificateLongTermDate" };

        /// <summary>特定疾病療養受療証 (ResultOfQualificationConfirmation)</summary>
        public static readonly string[] SpecificTags1 = {
            "SpecificDiseasesCertificateRelatedConsFlg", "SpecificDiseasesCertificateRelatedConsTime" };

        /// <summary>特定疾病療養受療証 (SpecificDiseasesCertificateInfo)</summary>
        public static readonly string[] SpecificTags2 = {
            "SpecificDiseasesDiseaseCategory", "SpecificDiseasesCertificateDate",
            "SpecificDiseasesValidStartDate", "SpecificDiseasesValidEndDate", "SpecificDiseasesSelfPay" };

        /// <summary>医療券・調剤券 (the welfare record and each MedicalTicketInfo)</summary>
        public static readonly string[] SeihoTags = {
            "PublicExpenseNumber", "BeneficiaryNumber", "WelfareOfficeName",
            "TicketType", "IssueNumber", "MedicalTreatmentMonth", "ValidDateFrom", "ValidDateTo",
            "DesignatedMedicalInstitutionName", "InjuryName1", "InjuryName2", "InjuryName3",
            "SelfPayAmount", "Remarks1", "Remarks2", "Remarks3" };

        /// <summary>医療費助成 (MedicalSubsidies)</summary>
        public static readonly string[] SubsidesTags = {
            "MedicalSubsidyInsurerNumber", "MedicalSubsidyRecipientNumber", "ValidFrom", "ValidTo" };

        /// <summary>自己負担上限額 (MaxCopaymentAmount)</summary>
        public static readonly string[] MaxCopaymentTags = { "Classification", "Amount" };

        /// <summary>
        /// The dictionary maps each tag to its display label. Several tags share a label, such as
        /// 有効開始年月日, so a label alone does not tell the section. A tag missing here is shown under
        /// its own name.
        /// </summary>
        private static readonly Dictionary<string, string> labels = new Dictionary<string, string>
        {
            { "Name", "氏名" }, { "NameKana", "氏名（カナ）" }, { "Sex1", "性別" },
            { "Birthdate", "生年月日" }, { "PostNumber", "郵便番号" }, { "Address", "住所" },
            { "InsuredCardClassification", "被保険者証区分" }, { "InsurerNumber", "保険者番号" },
            { "InsurerName", "保険者名称" }, { "InsuredCardSymbol", "被保険者証記号" },
            { "InsuredIdentificationNumber", "被保険者証番号" }, { "InsuredBranchNumber", "被保険者証枝番" },
            { "PersonalFamilyClassification", "本人・家族の別" }, { "InsuredName", "被保険者氏名" },
            { "QualificationDate", "資格取得年月日" }, { "InsuredCardValidDate", "有効開始年月日" },
            { "InsuredCardExpirationDate", "有効終了年月日" }, { "InsuredPartialContributionRatio", "一部負担金割合" },
            { "DisqualificationDate", "資格喪失年月日" }, { "ReasonOfLoss", "資格喪失事由" },
            { "ElderlyRecipientCertificateDate", "交付年月日" }, { "ElderlyRecipientValidStartDate", "有効開始年月日" },
            { "ElderlyRecipientValidEndDate", "有効終了年月日" }, { "ElderlyRecipientContributionRatio", "一部負担金割合" },
            { "LimitApplicationCertificateRelatedConsFlg", "限度額適用認定証関連情報提供同意" },
            { "LimitApplicationCertificateRelatedConsTime", "同意日時" },
            { "LimitApplicationCertificateClassificationFlag", "適用区分" },
            { "LimitApplicationCertificateDate", "交付年月日" },
            { "LimitApplicationCertificateValidStartDate", "有効開始年月日" },
            { "LimitApplicationCertificateValidEndDate", "有効終了年月日" },
            { "LimitApplicationCertificateLongTermDate", "長期入院該当年月日" },
            { "SpecificDiseasesCertificateRelatedConsFlg", "特定疾病療養受療証情報提供同意" },
            { "SpecificDiseasesCertificateRelatedConsTime", "同意日時" },
            { "SpecificDiseasesDiseaseCategory", "認定疾病名" }, { "SpecificDiseasesCertificateDate", "交付年月日" },
            { "SpecificDiseasesValidStartDate", "有効開始年月日" }, { "SpecificDiseasesValidEndDate", "有効終了年月日" },
            { "SpecificDiseasesSelfPay", "自己負担限度額" },
            { "PublicExpenseNumber", "公費負担者番号" }, { "BeneficiaryNumber", "公費受給者番号" },
            { "WelfareOfficeName", "福祉事務所名" }, { "TicketType", "券種" }, { "IssueNumber", "交付番号" },
            { "MedicalTreatmentMonth", "診療年月" }, { "ValidDateFrom", "有効開始日" }, { "ValidDateTo", "有効終了日" },
            { "DesignatedMedicalInstitutionName", "指定医療機関名" }, { "InjuryName1", "傷病名1" },
            { "InjuryName2", "傷病名2" }, { "InjuryName3", "傷病名3" }, { "SelfPayAmount", "本人支払額" },
            { "Remarks1", "備考1" }, { "Remarks2", "備考2" }, { "Remarks3", "備考3" },
            { "MedicalSubsidyInsurerNumber", "医療費助成負担者番号" }, { "MedicalSubsidyRecipientNumber", "医療費助成受給者番号" },
            { "ValidFrom", "有効開始年月日" }, { "ValidTo", "有効終了年月日" },
            { "Classification", "区分" }, { "Amount", "上限額" },
        };

        /// <summary>Labels that differ for a national public subsidy (国公費).</summary>
        private static readonly Dictionary<string, string> kuniLabels = new Dictionary<string, string>
        {
            { "MedicalSubsidyInsurerNumber", "公費負担者番号" }, { "MedicalSubsidyRecipientNumber", "公費受給者番号" },
        };

        /// <summary>
        /// One table serves both consent flags; changing it changes both. Only "0" and "1" are
        /// converted.
        /// </summary>
        private static readonly Dictionary<string, string> consFlg = new Dictionary<string, string>
        {
            { "0", "同意なし" }, { "1", "同意あり" },
        };

        /// <summary>
        /// The outer key is the tag, and the inner key is the exact trimmed value. A value not
        /// listed passes through unchanged: InsuredCardClassification "04" stays "04".
        /// </summary>
        private static readonly Dictionary<string, Dictionary<string, string>> codes = new Dictionary<string, Dictionary<string, string>>
        {
            { "Sex1", new Dictionary<string, string> { { "1", "男" }, { "2", "女" } } },
            { "PersonalFamilyClassification", new Dictionary<string, string> { { "1", "本人" }, { "2", "家族" } } },
            { "InsuredCardClassification", new Dictionary<string, string> {
                { "01", "被保険者証（健康保険）" }, { "02", "一般被保険者証（国民健康保険）" },
                { "03", "被保険者証（後期高齢者医療）" }, { "05", "被保険者資格証明書" } } },
            { "LimitApplicationCertificateClassificationFlag", new Dictionary<string, string> {
                { "A01", "区分ア" }, { "A02", "区分イ" }, { "A03", "区分ウ" }, { "A04", "区分エ" },
                { "A05", "区分オ" }, { "A06", "区分オ（境界層該当）" },
                { "B01", "現役並みⅢ" }, { "B02", "現役並みⅡ" }, { "B03", "現役並みⅠ" }, { "B04", "一般" },
                { "B05", "低所得Ⅱ" }, { "B06", "低所得Ⅰ" }, { "B07", "低所得Ⅰ（老齢福祉年金受給者）" },
                { "B08", "低所得Ⅰ（境界層該当）" }, { "B10", "一般Ⅱ" } } },
            { "SpecificDiseasesDiseaseCategory", new Dictionary<string, string> {
                { "01", "人工腎臓を実施している慢性腎不全" },
                { "02", "血漿分画製剤を投与している先天性血液凝固第Ⅷ因子障害又は先天性血液凝固第Ⅸ因子障害" },
                { "03", "抗ウイルス剤を投与している後天性免疫不全症候群" } } },
            { "LimitApplicationCertificateRelatedConsFlg", consFlg },
            { "SpecificDiseasesCertificateRelatedConsFlg", consFlg },
            { "TicketType", new Dictionary<string, string> { { "1", "医療券" }, { "2", "調剤券" } } },
        };

        /// <summary>
        /// Passes false, so kuniLabels is never consulted and subsidy numbers keep their general
        /// labels.
        /// </summary>
        public static string GetKakuninResultElementText(XmlNode node, string tag)
        {
            return GetKakuninResultElementText(node, tag, false);
        }

        /// <summary>
        /// "label\tvalue" for the element tag under node, or "" when it is missing or empty. Codes
        /// become their words, dates (…Date, …From, …To) yyyy/MM/dd, times (…Time) yyyy/MM/dd
        /// HH:mm:ss, ratios (…Ratio, in percent) tenths ("030" gives 3割).
        /// </summary>
        public static string GetKakuninResultElementText(XmlNode node, string tag, bool isKuniKouhi)
        {
            // Util.NodeValueStr gives null both for a missing node and for a missing element.
            string value = Util.NodeValueStr(node, tag);
            // A null, empty or all-space value gives "" instead of a line with an empty value.
            // Otherwise the value is trimmed before any lookup, so " 1 " matches the code "1".
            if (string.IsNullOrEmpty(value) || value.Trim() == "")
            {
                return "";
            }
            value = value.Trim();

            string label;
            // With isKuniKouhi, kuniLabels is tried first and labels only when it lacks the tag.
            // MedicalSubsidyInsurerNumber gives 公費負担者番号, while ValidFrom still gets 有効開始年月日.
            // Without a match in either, the tag itself is the label.
            if (!(isKuniKouhi && kuniLabels.TryGetValue(tag, out label)) && !labels.TryGetValue(tag, out label))
            {
                label = tag;
            }

            Dictionary<string, string> table;
            DateTime dt;
            int ratio;
            // Code tables win over the format rules, so a tag in codes is never reformatted as a
            // date or ratio, even when its value is unknown.
            if (codes.TryGetValue(tag, out table))
            {
                string word;
                if (table.TryGetValue(value, out word))
                {
                    value = word;
                }
            }
            else if ((tag.EndsWith("Date", StringComparison.OrdinalIgnoreCase) || tag.EndsWith("From") || tag.EndsWith("To"))
                     && DateTime.TryParseExact(value, "yyyyMMdd", null, System.Globalization.DateTimeStyles.None, out dt))
            {
                // "Date" is matched ignoring case, while "From" and "To" use the default
                // comparison. A value that is not eight digits in yyyyMMdd shape fails the parse
                // and is left as it is, because the later rules need other suffixes.
                value = dt.ToString("yyyy/MM/dd");
            }
            else if (tag.EndsWith("Time") && DateTime.TryParseExact(value, "yyyyMMddHHmmss", null, System.Globalization.DateTimeStyles.None, out dt))
            {
                // Consent times such as …ConsTime must be fourteen digits, yyyyMMddHHmmss, to be
                // reformatted.
                value = dt.ToString("yyyy/MM/dd HH:mm:ss");
            }
            else if (tag.EndsWith("Month") && DateTime.TryParseExact(value, "yyyyMM", null, System.Globalization.DateTimeStyles.None, out dt))
            {
                // MedicalTreatmentMonth is the tag that reaches this rule; six digits yyyyMM
                // become yyyy/MM.
                value = dt.ToString("yyyy/MM");
            }
            else if (tag.EndsWith("Ratio") && int.TryParse(value, out ratio))
            {
                // Whole tenths become 割, and anything else stays in percent. "030" parses to 30
                // and gives 3割, "025" gives 25%, and "000" gives 0割.
                value = (ratio % 10 == 0) ? (ratio / 10) + "割" : ratio + "%";
            }
            // Label and value are joined by a single tab, as the confirmation text expects.
            return label + "\t" + value;
        }
    }
}
