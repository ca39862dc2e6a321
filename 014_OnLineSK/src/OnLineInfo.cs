/*
 * Holds one patient's online qualification-confirmation result. It keeps "current" person and
 * insurance buffers (PERB/HOBUF) supplied by the caller and "update" buffers that hold the
 * confirmed values. It also keeps the result XML document, the selected result node, and status
 * fields. MakeChangeInfo and MakeChangeInfoKouhi compare the current and update buffers field by
 * field and fill aChangeInfo with HokenChangeInfo entries. GetHokenStr exports the update buffers
 * plus the dated kind-2 entries as tag strings, and MakeKakuninResultText renders the node as
 * sectioned text. SetXML and then SetNode or SetIndex must run before any method that reads node,
 * because those methods dereference it without checking.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;

namespace OnLineSK
{
	public class OnLineInfo : IError
	{

		/// <summary>
		/// Copied from skbase once, in the constructor. When it is 1, both change-info methods
		/// record an end date that was cleared or moved earlier as kind 2 instead of kind 1.
		/// </summary>
		private int differenceMode;
		/// <summary>
		/// Bit flags copied from skbase. Bit 0x0001 skips an end-date change where the current date
		/// is set and the update date is unset. Bit 0x0002 lets a Hobetu 39 limit-certificate end
		/// date stand in for the update end date. Bit 0x0004 does the same with the elderly end
		/// date for ages 70 to 74.
		/// </summary>
		private int compareMode;

		/// <summary>
		/// Result document. SetIndex selects nodes from it, and MakeKakuninResultText returns null
		/// while it is null.
		/// </summary>
		private XmlDocument doc = null;
		/// <summary>
		/// Result element read by MakeChangeInfo, GetOldestTokuteiShippei and
		/// MakeKakuninResultText. Some branches of these methods dereference it without a null
		/// check.
		/// </summary>
		private XmlNode node = null;
		private OnLineSKBase skbase = null;
		/// <summary>
		/// When this and doc are both set, SetHokenStr delegates to Reader.Update instead of
		/// building kouhi change info itself.
		/// </summary>
		public OSKXmlReader Reader = null;
		private bool bIryoufujoIkkatsuMode = false;

		/// <summary>
		/// Current buffers hold the caller's values before confirmation, and the update buffers
		/// hold the values after it. Change info is the difference between the two pairs.
		/// </summary>
		protected PERB m_PebufCurrent;
		protected HOBUF m_HobufCurrent;
		protected PERB m_PebufUpdate;
		protected HOBUF m_HobufUpdate;

		/// <summary>
		/// All four buffers start as fresh instances, so the getters never return null before
		/// SetHoken runs. The compare and difference modes are read once here, so later changes on
		/// skbase are not seen.
		/// </summary>
		public OnLineInfo(OnLineSKBase skbase)
		{
			m_PebufCurrent = new PERB();
			m_HobufCurrent = new HOBUF();
			m_PebufUpdate = new PERB();
			m_HobufUpdate = new HOBUF();
			this.skbase = skbase;
			differenceMode = skbase.DifferenceMode;
			compareMode = skbase.CompareMode;
			IsKouhi = false;
			BaseOli = null;
			NotHitFlag = false;
		}

		/// <summary>
		/// MemberwiseClone is shallow, so the clone shares doc, node, skbase, Reader and
		/// CertificationDetails with this object. SetHoken then reseeds the clone's current and
		/// update buffers from this object's current buffers. The change list is replaced so the
		/// two objects do not append into one list, and NotHitFlag, Result and Error are reset.
		/// </summary>
		public void Clone(ref OnLineInfo to)
		{
			to = (OnLineInfo)MemberwiseClone();
			to.SetHoken(m_PebufCurrent, m_HobufCurrent);
			//v5.8 3代目判定を複数回している場合があるので、、、
			to.aChangeInfo = new List<HokenChangeInfo>();
			to.NotHitFlag = false;
			to.Result = 0;
			to.Error = 0;
		}

		/// <summary>
		/// Only overwrites the target's current and update buffers with this object's current
		/// values; `to` must already exist.
		/// </summary>
		public void ClonePH(ref OnLineInfo to)
		{
			to.SetHoken(m_PebufCurrent, m_HobufCurrent);
		}

		public void SetXML(XmlDocument doc)
		{
			this.doc = doc;
		}

		/// <summary>
		/// Parses the XML string and runs the second-stage reader with this object and a new
		/// OnLineInfoArray. The folders are set before Update. When the reader yields more than one
		/// info, every entry after the first is returned through addInfo. Otherwise addInfo is left
		/// as the caller passed it.
		/// </summary>
		public void SetXMLFromStr(string xml, string faceFolder, string resFolder, ref OnLineInfo[] addInfo)
		{
			OSKXmlReader rd01 = new OSKXmlReader();
			rd01.LoadXmlFromStr(xml);
			OSKXmlReader002 rd = new OSKXmlReader002(rd01, this, new OnLineInfoArray());
			rd.SetFaceFolder(faceFolder);
			rd.SetResultFolder(resFolder);
			rd.Update();
			if (rd.GetOliArr().Length > 1)
			{
				List<OnLineInfo> olis = new List<OnLineInfo>();
				olis.AddRange(rd.GetOliArr());
				olis.RemoveAt(0);
				addInfo = olis.ToArray();
			}
		}

		public OnLineSKBase SKBase
		{
			get { return skbase; }
		}

		public bool IryoufujoIkkatsuMode
		{
			get { return bIryoufujoIkkatsuMode; }
			set { bIryoufujoIkkatsuMode = value; }
		}

		public void SetNode(XmlNode node)
		{
			this.node = node;
		}

		public XmlNode GetNode()
		{
			return node;
		}

		/// <summary>
		/// Picks the idx-th ResultOfQualificationConfirmation element. An out-of-range index leaves
		/// node unchanged, and doc must already be set.
		/// </summary>
		public void SetIndex(int idx)
		{
			XmlNodeList nl1 = doc.SelectNodes("/XmlMsg/MessageBody/ResultList/ResultOfQualificationConfirmation");
			if (nl1 != null && nl1.Count > idx)
			{
				node = nl1[idx];
			}
		}

		/// <summary>
		/// 情報のセット
		/// </summary>
		public void SetHokenStr(string strPeBuf, string strHoBuf)
		{
			// Parses both serialized strings into the current buffers.
			m_PebufCurrent = new PERB(strPeBuf);
			m_HobufCurrent = new HOBUF(strHoBuf);
			// For non-kouhi results that are not INVALID, the update buffers are reset to the same
			// strings, so no difference remains at this point.
			if (!IsKouhi && Result != (int)OnLineConstants.QualificationValidity.INVALID)
			{
				//差分有の場合はここでセットしない Reader側でセット
				m_PebufUpdate = new PERB(strPeBuf);
				m_HobufUpdate = new HOBUF(strHoBuf);
			}
			// With a document and a Reader, the reader recomputes everything. For kouhi info
			// without a reader, only the kouhi change list is rebuilt. Without a document, nothing
			// is recomputed.
			if (doc != null && Reader != null)
			{
				Reader.Update();
			}
			else if (doc != null && IsKouhi)
			{
				MakeChangeInfoKouhi();
			}
			NotHitFlag = false;
		}

		/// <summary>
		/// 情報のセット
		/// </summary>
		public void SetHoken(PERB person, HOBUF hobuf)
		{
			// Both pairs of buffers receive the same source values, so current and update show no
			// difference until something changes the update buffers.
			person.Clone(ref m_PebufCurrent);
			hobuf.Clone(ref m_HobufCurrent);
			person.Clone(ref m_PebufUpdate);
			hobuf.Clone(ref m_HobufUpdate);
			NotHitFlag = false;
		}

		public PERB PebufCurrent
		{
			get { return m_PebufCurrent; }
		}
		public HOBUF HobufCurrent
		{
			get { return m_HobufCurrent; }
		}
		public PERB PebufUpdate
		{
			get { return m_PebufUpdate; }
		}
		public HOBUF HobufUpdate
		{
			get { return m_HobufUpdate; }
		}

		/// <summary>
		/// 結果の取得
		/// </summary>
		public void GetHokenStr(ref string strPeBuf, ref string strHoBuf)
		{
			// The exported strings always come from the update buffers, not the current ones.
			strPeBuf = m_PebufUpdate.ExportSeStr();
			strHoBuf = m_HobufUpdate.ExportSeStr();
			//v4.7 featureChgKouikiに対応
			if (aChangeInfo.Count > 0)
			{
				string strAdd = "";
				int iChg = 0;
				for (int i = 0; i < aChangeInfo.Count; i++)
				{
					// Only kind-2 entries with a real date (year after 1900) are exported,
					// numbered from 0 in list order. Example: entries kind 2 dated, kind 1, kind 2
					// dated give ",TG_H_CHCOUNT=2" followed by GetSETagStr(0) and GetSETagStr(1).
					if (aChangeInfo[i].dateChange.Year > 1900 && aChangeInfo[i].nKind == 2)
					{
						strAdd += aChangeInfo[i].GetSETagStr(iChg);
						iChg++;
					}
				}
				if (iChg > 0)
				{
					// Nothing is appended when no entry qualifies, so the insurance string stays
					// exactly as exported.
					strHoBuf += ",TG_H_CHCOUNT=" + iChg + strAdd;
				}
			}
		}

		/// <summary>
		/// 結果の取得
		/// </summary>
		public void GetHoken(ref PERB perb, ref HOBUF hobuf)
		{
			// Copies the update buffers into the caller's references through their Clone methods.
			m_PebufUpdate.Clone(ref perb);
			m_HobufUpdate.Clone(ref hobuf);
		}

		/// <summary>
		/// 請求XML
		/// </summary>
		public string RequestXml
		{
			get { return m_strRequestXml; }
			set { m_strRequestXml = value; }
		}
		protected string m_strRequestXml;

		/// <summary>
		/// 請求XMLファイル名
		/// </summary>
		public string RequestXmlFile
		{
			get { return m_strRequestXmlFile; }
			set { m_strRequestXmlFile = value; }
		}
		protected string m_strRequestXmlFile;

		/// <summary>
		/// 応答XML
		/// </summary>
		public string ResultXml
		{
			get { return m_strResultXml; }
			set { m_strResultXml = value; }
		}
		protected string m_strResultXml;

		/// <summary>
		/// 応答XMLファイル名
		/// </summary>
		public string ResultXmlFile
		{
			get { return m_strResultXmlFile; }
			set { m_strResultXmlFile = value; }
		}
		protected string m_strResultXmlFile;

		/// <summary>
		/// 処理結果
		/// </summary>
		public int Result
		{
			get { return m_nResult; }
			set { m_nResult = value; }
		}
		protected int m_nResult;

		/// <summary>
		/// エラー詳細番号
		/// </summary>
		public int Error { get; set; } = 0;

		/// <summary>
		/// 理由
		/// </summary>
		public string Reason
		{
			get { return m_strReason; }
			set { m_strReason = value; }
		}
		protected string m_strReason;

		/// <summary>
		/// 変更有無
		/// </summary>
		public int Changed
		{
			get { return m_nChanged; }
			set { m_nChanged = value; }
		}
		protected int m_nChanged;

		/// <summary>
		/// 保険情報)今回
		/// </summary>
		public string ReferenceCurrent
		{
			get { return m_nReferenceCurrent; }
			set { m_nReferenceCurrent = value; }
		}
		protected string m_nReferenceCurrent;

		/// <summary>
		/// 保険情報)前回
		/// </summary>
		public string ReferenceUpdate
		{
			get { return m_nReferenceUpdate; }
			set { m_nReferenceUpdate = value; }
		}
		protected string m_nReferenceUpdate;

		protected int m_nRegisterReference;

		public string FileIdentifer { get; set; }

		public string ErrorCode { get; set; }

		public string ErrorMessage { get; set; }

		public string ArbitraryFileIdentifier { get; set; }

		public DateTime StartTime { get; set; } = default(DateTime);

		public string ExecutionTime { get; set; }

		/// <summary>
		/// 11  個人照会状況結果なしフラグ
		/// </summary>
		public bool NotHitFlag { get; set; } = false;

		public DateTime YJStart { get; set; }
		public DateTime YJEnd { get; set; }
		public DateTime YJLast { get; set; }

		public int FileCategory { get; set; }

		public int TokuteiKenshinConsFlag { get; set; }
		public string TokuteiKenshinConsTime { get; set; }
		public string TokuteiKenshinAvailTime { get; set; }
		public int YakuzaiConsFlag { get; set; }
		public string YakuzaiConsTime { get; set; }
		public string YakuzaiAvailTime { get; set; }
		public int DiagnosisInfoConsFlg { get; set; }
		public string DiagnosisInfoConsTime { get; set; }
		public string DiagnosisInfoAvailableTime { get; set; }
		public int OperationInfoConsFlg { get; set; }
		public string OperationInfoConsTime { get; set; }
		public string OperationInfoAvailableTime { get; set; }

		/// <summary>
		/// Backing fields for the provision flags, with defaults 1, 0 and 1.
		/// </summary>
		private int m_GendogakutekiyoNinteishoTekiyo = 1;
		private int m_GendogakutekiyoNinteishoTekiyo2 = 0;
		private int m_TokuteishippeiRyoyoJuryoshoTeikyo = 1;

		public int OrgLoc { get; set; } = 0;

		public int ReferenceClassification { get; set; }
		/// <summary>
		///  保険12 被保険者証区分
		/// </summary>
		public string InsuredCardClassification { get; set; }

		/// <summary>
		///  保険14 限度額適用認定証情報提供可否
		/// </summary>
		public int GendogakutekiyoNinteishoTeikyo
		{
			get { return m_GendogakutekiyoNinteishoTekiyo; }
			set
			{
				m_GendogakutekiyoNinteishoTekiyo = value;
				// Setting this flag also resets both update buffers from the current ones, which
				// discards any differences already applied there. It therefore has to be set
				// before the update values are filled in.
				m_PebufCurrent.Clone(ref m_PebufUpdate);
				m_HobufCurrent.Clone(ref m_HobufUpdate);
			}
		}

		public int GendogakutekiyoNinteishoTeikyo2
		{
			get { return m_GendogakutekiyoNinteishoTekiyo2; }
			set { m_GendogakutekiyoNinteishoTekiyo2 = value; }
		}

		/// <summary>
		///  保険15  特定疾病療養受療証情報提供可否
		/// </summary>
		public int TokuteishippeiRyoyoJuryoshoTeikyo
		{
			get { return m_TokuteishippeiRyoyoJuryoshoTeikyo; }
			set { m_TokuteishippeiRyoyoJuryoshoTeikyo = value; }
		}

		public string CertificationName { get; set; }

		/// <summary>
		/// 公費情報か
		/// </summary>
		public bool IsKouhi { get; set; }

		/// <summary>
		/// 公費情報で有効な公費１の判定
		/// </summary>
		public bool IsMukouKouhi { get; set; } = false;

		/// <summary>
		/// 公費情報で基になる保険情報
		/// </summary>
		public OnLineInfo BaseOli { get; set; } = null;

		public List<CertificationDetail> CertificationDetails = new List<CertificationDetail>();

		/// <summary>
		/// 変更情報
		/// </summary>
		protected List<HokenChangeInfo> aChangeInfo = new List<HokenChangeInfo>();
		public List<HokenChangeInfo> ChangeInfos { get { return aChangeInfo; } }

		/// <summary>
		/// 変更情報の作成
		/// </summary>
		public void MakeChangeInfo()
		{
			// Starts from an empty list and appends entries in a fixed order. Kind 1 marks a field
			// whose current value was empty or unset, plus some end-date cases. Kind 2 marks other
			// differences, and only kind-2 entries are exported by GetHokenStr.
			aChangeInfo.Clear();
			// Reports a move from any other ratio to exactly 100 in ho_jikoritu, using the
			// update's ratio text.
			if (m_HobufCurrent.ho_jikoritu != 100 && m_HobufUpdate.ho_jikoritu == 100)
			{
				aChangeInfo.Add(new HokenChangeInfo(2, "被保険者証資格証明書", "負担率" + m_HobufUpdate.GetJikoritsu() + "％", new DateTime(), "InsuredCardClassification"));
			}
			if (m_HobufCurrent.ho_no != m_HobufUpdate.ho_no)
			{
                // Hobetu 12 only changes the title used for the number entry.
                if (m_HobufUpdate.ho_shurui.Hobetu == 12)
                {
                    aChangeInfo.Add(new HokenChangeInfo(2, "公費負担者番号", m_HobufUpdate.ho_no, new DateTime(), "InsurerNumber"));
                }
                else
                {
                    aChangeInfo.Add(new HokenChangeInfo(2, "保険者番号", m_HobufUpdate.ho_no, new DateTime(), "InsurerNumber"));
                }
			}
			// The card number is compared only when the current one is non-empty and the update is
			// neither getHobetu 39 nor Hobetu 12. The value is split on spaces into symbol, number
			// and branch parts.
			if (string.IsNullOrEmpty(m_HobufCurrent.ho_hihono) == false &&
				m_HobufCurrent.ho_hihono != m_HobufUpdate.ho_hihono &&
				m_HobufUpdate.ho_shurui.getHobetu() != 39 &&
                m_HobufUpdate.ho_shurui.Hobetu != 12)
            {
				//6803
				string[] sA1 = m_HobufCurrent.ho_hihono.Split(' ');
				string[] sA2 = m_HobufUpdate.ho_hihono.Split(' ');
				// A two-part current value with a three-part update value that has a non-empty
				// third part means the branch newly appeared (kind 1). Example: "AB 123" against
				// "AB 123 01" adds only this entry, because parts 0 and 1 match.
				if (sA1.Length == 2 && sA2.Length == 3 && string.IsNullOrEmpty(sA2[2]) == false)
				{
					aChangeInfo.Add(new HokenChangeInfo(1, "被保険者証枝番", sA2[2], new DateTime(), "InsuredBranchNumber"));
				}
				if (sA1.Length > 0 && sA2.Length > 0 && sA1[0] != sA2[0])
				{
					aChangeInfo.Add(new HokenChangeInfo(2, "被保険者証記号", sA2[0], new DateTime(), "InsuredCardSymbol"));
				}
				if (sA1.Length > 1 && sA2.Length > 1 && sA1[1] != sA2[1])
				{
					aChangeInfo.Add(new HokenChangeInfo(2, "被保険者証番号", sA2[1], new DateTime(), "InsuredIdentificationNumber"));
				}
				//v2.30 後期情報提供対応
				if (sA1.Length >= 3 && sA2.Length >= 3 &&
					string.IsNullOrEmpty(sA1[2]) == false &&
					string.IsNullOrEmpty(sA2[2]) == false &&
					sA1[2] != sA2[2])
				{
					// The branch is reported as changed only when both sides have a non-empty
					// third part and the two differ.
					aChangeInfo.Add(new HokenChangeInfo(2, "被保険者証枝番", sA2[2], new DateTime(), "InsuredBranchNumber"));
				}
                
            }
			//v2.30 後期情報提供対応
			else if (string.IsNullOrEmpty(m_HobufCurrent.ho_hihono) == false &&
  			        m_HobufCurrent.ho_hihono != m_HobufUpdate.ho_hihono &&
			        m_HobufUpdate.ho_shurui.Hobetu == 12)
			{
				// For Hobetu 12 the whole string is trimmed and compared, so differences in
				// leading or trailing spaces alone add nothing.
				string w1 = (m_HobufCurrent.ho_hihono ?? "").Trim();
				string w2 = (m_HobufUpdate.ho_hihono ?? "").Trim();
				if (w1 != w2)
				{
                    aChangeInfo.Add(new HokenChangeInfo(2, "受給者番号", w2, new DateTime(), "InsuredIdentificationNumber"));
				}
			}
			// An empty current name that becomes filled gives kind 1. Otherwise a filled update
			// name is compared through Util.IsSameWithoutSpaceHankaku, and an empty update name
			// never produces an entry.
			if (string.IsNullOrEmpty(m_HobufCurrent.ho_hihoname) && string.IsNullOrEmpty(m_HobufUpdate.ho_hihoname) == false)
			{
				aChangeInfo.Add(new HokenChangeInfo(1, "被保険者氏名", m_HobufUpdate.ho_hihoname, new DateTime(), "InsuredName"));
			}
			else if (string.IsNullOrEmpty(m_HobufUpdate.ho_hihoname) == false && Util.IsSameWithoutSpaceHankaku(m_HobufUpdate.ho_hihoname, m_HobufCurrent.ho_hihoname, false) == false)
			{
				aChangeInfo.Add(new HokenChangeInfo(2, "被保険者氏名", m_HobufUpdate.ho_hihoname, new DateTime(), "InsuredName"));
			}
			// Only a later start date is reported. A year before 1900 (for example the default
			// DateTime) counts as unset, which makes the entry kind 1.
			if (m_HobufCurrent.ho_kaishi < m_HobufUpdate.ho_kaishi)
			{
				if (m_HobufCurrent.ho_kaishi.Year < 1900)
				{
					aChangeInfo.Add(new HokenChangeInfo(1, "有効期間開始日", "", m_HobufUpdate.ho_kaishi, "InsuredCardValidDate"));
				}
				else
				{
					aChangeInfo.Add(new HokenChangeInfo(2, "有効期間開始日", "", m_HobufUpdate.ho_kaishi, "InsuredCardValidDate"));
				}
			}
			// Age on the confirmation date is the year difference, minus one if the birthday has
			// not yet come that year. Example: born 1950-06-15 and confirmed 2024-06-14 gives 74 -
			// 1 = 73.
			var kakuninbi = skbase.ShikakuKakuninbi;
			int age = kakuninbi.Year - m_PebufUpdate.pbirth.Year;
			if (kakuninbi.Month < m_PebufUpdate.pbirth.Month)
			{
				age -= 1;
			}
			else if (kakuninbi.Month == m_PebufUpdate.pbirth.Month && kakuninbi.Day < m_PebufUpdate.pbirth.Day)
			{
				age -= 1;
			}
			DateTime cur = m_HobufCurrent.ho_shuuryou;
			DateTime upd = m_HobufUpdate.ho_shuuryou;
			//有効期間終了日は以下の条件で有効期間終了日（後期高齢者の施設入所等の医療非該当通知を使用している場合）、
			//有効期間終了日（限度額適用認定証の有効期間終了日）を使用する。
			if ((compareMode & 0x0002) != 0 && m_HobufUpdate.ho_shurui.Hobetu == 39 &&
			    (m_HobufUpdate.gendoKaishibi.Year > 1900) &&
			    (upd.Year < 1900 || m_HobufUpdate.gendoShuryobi < upd))
			{
				upd = m_HobufUpdate.gendoShuryobi;
			}
			else if ((compareMode & 0x0004) != 0 && age >= 70 && age <= 74 && m_HobufUpdate.koureiKaishibi.Year > 1900)
			{
				if (upd.Year < 1900 || m_HobufUpdate.koureiShuryobi < upd)
				{
					upd = m_HobufUpdate.koureiShuryobi;
				}
			}
			// Example: current 2025/03/31 and update 2024/12/31 with differenceMode 1 give a
			// kind-2 entry dated 2024/12/31. With differenceMode 0 the same change is kind 1.
			if (cur != upd)
			{
				if ((compareMode & 0x0001) == 0 || cur.Year < 1900 || upd.Year >= 1900)
				{
					if (cur.Year < 1900)
					{
						aChangeInfo.Add(new HokenChangeInfo(1, "有効期間終了日", "", upd, "InsuredCardExpirationDate"));
					}
					else if (differenceMode == 1 && upd.Year < 1900)
					{
						aChangeInfo.Add(new HokenChangeInfo(2, "有効期間終了日", "", upd, "InsuredCardExpirationDate"));
					}
					else if (differenceMode == 1 && upd.Year >= 1900 && upd < cur)
					{
						aChangeInfo.Add(new HokenChangeInfo(2, "有効期間終了日", "", upd, "InsuredCardExpirationDate"));
					}
					else
					{
						aChangeInfo.Add(new HokenChangeInfo(1, "有効期間終了日", "", upd, "InsuredCardExpirationDate"));
					}
				}
			}
			// Same pattern as the insured name, except that IsSameWithoutSpaceHankaku is called
			// with true.
			if (string.IsNullOrEmpty(m_HobufCurrent.ho_hokenshaname) && string.IsNullOrEmpty(m_HobufUpdate.ho_hokenshaname) == false)
			{
				aChangeInfo.Add(new HokenChangeInfo(1, "保険者名", m_HobufUpdate.ho_hokenshaname, new DateTime(), "InsurerName"));
			}
			else if (string.IsNullOrEmpty(m_HobufUpdate.ho_hokenshaname) == false && Util.IsSameWithoutSpaceHankaku(m_HobufUpdate.ho_hokenshaname, m_HobufCurrent.ho_hokenshaname, true) == false)
			{
				aChangeInfo.Add(new HokenChangeInfo(2, "保険者名", m_HobufUpdate.ho_hokenshaname, new DateTime(), "InsurerName"));
			}
			//6804
			if (m_HobufCurrent.ho_shurui.kazoku != m_HobufUpdate.ho_shurui.kazoku)
			{
				aChangeInfo.Add(new HokenChangeInfo(2, "本人・家族の別", m_HobufUpdate.ho_shurui.kazoku == 0 ? "本人" : "家族", new DateTime(), "PersonalFamilyClassification"));
			}
			// For ages 70 to 74, a ratio change is reported only when an elderly start date
			// exists, and it is dated with that start. For 75 and over, it is dated with the
			// elderly end date only if that date is set and before the confirmation date;
			// otherwise it is undated.
			if (age >= 70 && age <= 74)
			{
				if (m_HobufUpdate.koureiKaishibi.Year > 1900 && m_HobufUpdate.GetJikoritsu() != m_HobufCurrent.GetJikoritsu())
				{
					aChangeInfo.Add(new HokenChangeInfo(2, "高齢者受給者証", "負担率" + m_HobufUpdate.GetJikoritsu() + "％", m_HobufUpdate.koureiKaishibi, "ElderlyRecipientContributionRatio"));
				}
			}
			else if (age >= 75)
			{
				if (m_HobufUpdate.GetJikoritsu() != m_HobufCurrent.GetJikoritsu())
				{
					if (m_HobufUpdate.koureiShuryobi.Year > 1900 && m_HobufUpdate.koureiShuryobi < skbase.ShikakuKakuninbi)
					{
						aChangeInfo.Add(new HokenChangeInfo(2, "後期高齢者", "負担率" + m_HobufUpdate.GetJikoritsu() + "％", m_HobufUpdate.koureiShuryobi, "ElderlyRecipientContributionRatio"));
					}
					else
					{
						aChangeInfo.Add(new HokenChangeInfo(2, "後期高齢者", "負担率" + m_HobufUpdate.GetJikoritsu() + "％", new DateTime(), "ElderlyRecipientContributionRatio"));
					}
				}
			}
			//6801
			if ((m_HobufUpdate.ho_jikoritu & 0x80) != 0 && (m_HobufCurrent.ho_jikoritu & 0x80) == 0)
			{
				aChangeInfo.Add(new HokenChangeInfo(2, "自己負担率", "標準負担率に戻す", new DateTime(), null));
			}

			// A difference is ignored when both values are among B04 and B10.
			if (m_HobufUpdate.KougakuTekiyouKubun != m_HobufCurrent.KougakuTekiyouKubun)
			{
				if ((m_HobufUpdate.KougakuTekiyouKubun != "B04" && m_HobufUpdate.KougakuTekiyouKubun != "B10") ||
					(m_HobufCurrent.KougakuTekiyouKubun != "B04" && m_HobufCurrent.KougakuTekiyouKubun != "B10"))
				{
					// If the certificate is in force on the confirmation date, the classification
					// text comes from node, using the part after a tab if there is one, and is
					// dated with the start. If it ended before that date, "なし" is dated with the
					// end date. If it has no start date, "なし" is undated.
					if (m_HobufUpdate.gendoKaishibi.Year > 1900 &&
					    (m_HobufUpdate.gendoShuryobi.Year < 1900 || skbase.ShikakuKakuninbi < m_HobufUpdate.gendoShuryobi))
					{
						string text = XMLCodeConvTable.GetKakuninResultElementText(
							node.SelectSingleNode("LimitApplicationCertificateRelatedInfo"),
							"LimitApplicationCertificateClassificationFlag");
						string[] textTrim = text.Split('\t');
						if (textTrim.Length > 1)
						{
							text = textTrim[1];
						}
						aChangeInfo.Add(new HokenChangeInfo(2, "限度額適用区分変更", text, m_HobufUpdate.gendoKaishibi,
							"LimitApplicationCertificateClassificationFlag",
							"LimitApplicationCertificateValidStartDate", "LimitApplicationCertificateValidEndDate"));
                    }
					else if (m_HobufUpdate.gendoShuryobi.Year > 1900 && m_HobufUpdate.gendoShuryobi < skbase.ShikakuKakuninbi)
					{
						aChangeInfo.Add(new HokenChangeInfo(2, "限度額適用区分変更", "なし", m_HobufUpdate.gendoShuryobi,
							"LimitApplicationCertificateClassificationFlag",
							"LimitApplicationCertificateValidStartDate", "LimitApplicationCertificateValidEndDate"));
                    }
					else if (m_HobufUpdate.gendoKaishibi.Year < 1900)
					{
						aChangeInfo.Add(new HokenChangeInfo(2, "限度額適用区分変更", "なし", new DateTime(),
							"LimitApplicationCertificateClassificationFlag",
							"LimitApplicationCertificateValidStartDate", "LimitApplicationCertificateValidEndDate"));
                    }
				}
			}
			// Both directions look for the oldest specific disease that is active on the
			// confirmation date. When Marucho turns on and none is found, nothing is added. When
			// it turns off and none is found, an empty undated entry is added.
			if (m_HobufUpdate.Marucho != m_HobufCurrent.Marucho)
			{
				if (m_HobufUpdate.Marucho == true)
				{
					string shikkanMei;
					DateTime bi;
					if (GetOldestTokuteiShippei(true, out shikkanMei, out bi))
					{
						aChangeInfo.Add(new HokenChangeInfo(2, "長期高額療養費適用", shikkanMei, bi,
							"SpecificDiseasesDiseaseCategory",
							"SpecificDiseasesValidStartDate", "SpecificDiseasesValidEndDate"));
					}
				}
				else
				{
					string shikkanMei;
					DateTime bi;
					if (GetOldestTokuteiShippei(true, out shikkanMei, out bi))
					{
						aChangeInfo.Add(new HokenChangeInfo(2, "長期高額療養費適用", shikkanMei, bi,
							"SpecificDiseasesDiseaseCategory",
							"SpecificDiseasesValidStartDate", "SpecificDiseasesValidEndDate"));
					}
					else
					{
						aChangeInfo.Add(new HokenChangeInfo(2, "長期高額療養費適用", "", new DateTime(),
					"SpecificDiseasesDiseaseCategory",
							"SpecificDiseasesValidStartDate", "SpecificDiseasesValidEndDate"));
					}
				}
			}
			if (m_HobufUpdate.ho_logic.Contains(0x2711) != m_HobufCurrent.ho_logic.Contains(0x2711))
			{
				if (m_HobufUpdate.ho_logic.Contains(0x2711))
				{
					// The long-term date is read from node and defaults to an unset date, so
					// turning the marker on without a date in the XML adds no entry.
					DateTime kaishi = Util.NodeValueDateTimeYYYYMMDD(node, "LimitApplicationCertificateRelatedInfo/LimitApplicationCertificateLongTermDate", new DateTime());
					if (kaishi.Year > 1900)
					{
						aChangeInfo.Add(new HokenChangeInfo(2, "限度額適用認定証長期入院該当（入院９１日以上）", "", kaishi,
							"LimitApplicationCertificateLongTermDate")); //（入院９１日以上）
						return;
					}
				}
				else
				{
					aChangeInfo.Add(new HokenChangeInfo(2, "限度額適用認定証長期入院該当（入院９１日以上）", "", new DateTime(),
						"LimitApplicationCertificateLongTermDate")); //（入院９１日以上）
				}
			}
		}

		/// <summary>
		/// 変更情報の作成
		/// </summary>
		public void MakeChangeInfoKouhi()
		{
			// Kouhi variant that compares only the burden number, recipient number, start date and
			// end date. It has no age-based end-date substitution.
			aChangeInfo.Clear();
			if (m_HobufCurrent.ho_no != m_HobufUpdate.ho_no)
			{
				aChangeInfo.Add(new HokenChangeInfo(2, "公費負担者番号", m_HobufUpdate.ho_no,
					new DateTime(), "MedicalSubsidyInsurerNumber"));
			}

			if (string.IsNullOrEmpty(m_HobufCurrent.ho_hihono) == false && m_HobufCurrent.ho_hihono != m_HobufUpdate.ho_hihono)
			{
				aChangeInfo.Add(new HokenChangeInfo(2, "公費受給者番号", m_HobufUpdate.ho_hihono,
					new DateTime(), "MedicalSubsidyRecipientNumber"));
			}
			if (m_HobufCurrent.ho_kaishi < m_HobufUpdate.ho_kaishi)
			{
				if (m_HobufCurrent.ho_kaishi.Year < 1900)
				{
					aChangeInfo.Add(new HokenChangeInfo(1, "医療費助成資格有効期間開始日", "",
						m_HobufUpdate.ho_kaishi, "ValidFrom"));
				}
				else
				{
					aChangeInfo.Add(new HokenChangeInfo(2, "医療費助成資格有効期間開始日", "",
						m_HobufUpdate.ho_kaishi, "ValidFrom"));
				}
			}
			DateTime cur = m_HobufCurrent.ho_shuuryou;
			DateTime upd = m_HobufUpdate.ho_shuuryou;
			if (cur != upd)
			{
				// With bit 0x0001, an end date that was set and is now unset is skipped without
				// adding an entry.
				if ((compareMode & 0x0001) != 0 && cur.Year >= 1900 && upd.Year < 1900)
				{
				}
				else if (cur.Year < 1900)
				{
					aChangeInfo.Add(new HokenChangeInfo(1, "医療費助成資格有効期間終了日", "",
						upd, "ValidTo"));
				}
				else if (differenceMode == 1 && upd.Year < 1900)
				{
					aChangeInfo.Add(new HokenChangeInfo(2, "医療費助成資格有効期間終了日", "",
						upd, "ValidTo"));
				}
				else if (differenceMode == 1 && upd.Year >= 1900 && upd < cur)
				{
					aChangeInfo.Add(new HokenChangeInfo(2, "医療費助成資格有効期間終了日", "",
						upd, "ValidTo"));
				}
				else
				{
					aChangeInfo.Add(new HokenChangeInfo(1, "医療費助成資格有効期間終了日", "",
						upd, "ValidTo"));
				}
			}
		}

		/// <summary>
		/// The best date starts at the confirmation date, so only strictly earlier dates replace
		/// it; an entry starting exactly on the confirmation date never wins. A missing end element
		/// leaves end at the default DateTime, which in end-date mode counts as the earliest end. A
		/// parse failure is caught and logged and returns false, even if an earlier entry had
		/// already matched.
		/// </summary>
		public bool GetOldestTokuteiShippei(bool isKaishibi, out string shikkanMei, out DateTime date)
		{
			XmlNodeList nl = node.SelectNodes("SpecificDiseasesCertificateList/SpecificDiseasesCertificateInfo");
			date = skbase.ShikakuKakuninbi;
			shikkanMei = "";
			try
			{
				if (nl != null)
				{
					for (int i = 0; i < nl.Count; i++)
					{
						XmlNode ni = nl[i];
						XmlNode iks = ni.SelectSingleNode("SpecificDiseasesValidStartDate");
						XmlNode ike = ni.SelectSingleNode("SpecificDiseasesValidEndDate");
						if (iks != null)
						{
							DateTime start = DateTime.ParseExact(iks.InnerText, "yyyyMMdd", null);
							DateTime end = new DateTime();
							if (ike != null)
							{
								end = DateTime.ParseExact(ike.InnerText, "yyyyMMdd", null);
							}
							if (isKaishibi == true)
							{
								if (start <= skbase.ShikakuKakuninbi)
								{
									if (end.Year < 1900 || skbase.ShikakuKakuninbi <= end)
									{
										if (date > start)
										{
											date = start;
											shikkanMei = XMLCodeConvTable.GetKakuninResultElementText(ni, "SpecificDiseasesDiseaseCategory");
											// The disease text is kept after the first tab when
											// one is present, otherwise whole.
											string[] textSA = shikkanMei.Split('\t');
											if (textSA.Length > 1)
											{
												shikkanMei = textSA[1];
											}
										}
									}
								}
							}
							else
							{
								if (end <= skbase.ShikakuKakuninbi)
								{
									if (date > end)
									{
										date = end;
										shikkanMei = XMLCodeConvTable.GetKakuninResultElementText(ni, "SpecificDiseasesDiseaseCategory");
										string[] textSA = shikkanMei.Split('\t');
										if (textSA.Length > 1)
										{
											shikkanMei = textSA[1];
										}
									}
								}
							}
						}

					}
					// Success is judged by a non-empty name, so a match whose category text is
					// empty still returns false.
					if (shikkanMei != "")
					{
						return true;
					}
				}
			}
			catch (Exception ex)
			{
				Logger.ErrOut("GetOldestTokuteiShippe error message=" + ex.Message, false);
			}
			return false;
		}


		/// <summary>
		/// Mode -1 returns only the change lines. Mode 0 renders every section, and modes 1 to 7
		/// render one section each. Mode -2 renders every section filtered to tags named by change
		/// entries, then appends the untagged change lines.
		/// </summary>
		public string MakeKakuninResultText(int mode)
		{
			if (doc == null)
			{
				return null;
			}
			if (mode == -1)
			{
				return MakeKakuninResultTextSabun();
			}
			string ret = "";
			if (mode == 0 || mode == 1 || mode == -2)
			{
				if (node != null)
				{
					// For kouhi info the patient section is taken from the base insurance node
					// when one exists.
					if (IsKouhi && BaseOli != null && BaseOli.GetNode() != null)
					{
						ret += MakeKakuninResultTextSub("患者", BaseOli.GetNode(), XMLCodeConvTable.KanjaTags, mode);
					}
					else
					{
						ret += MakeKakuninResultTextSub("患者", node, XMLCodeConvTable.KanjaTags, mode);
					}
				}
			}
			if (mode == 0 || mode == 2 || mode == -2)
			{
				if (node != null)
				{
					// A MedicalSubsidies node gets the subsidy tags plus one block for each
					// MaxCopaymentAmount child. Any other node gets the insurance-card tags.
					if (node.Name == "MedicalSubsidies")
					{
						bool isKuniKouhi = false;
						if (Util.IsKuniKouhiNode(node))
						{
							isKuniKouhi = true;
						}
						ret += MakeKakuninResultTextSub("医療費助成", node, XMLCodeConvTable.SubsidesTags, mode, isKuniKouhi);
						XmlNodeList nlx = node.SelectNodes("MaxCopaymentAmount");
						if (nlx != null && nlx.Count >= 1)
						{
							foreach (XmlNode nx in nlx)
							{
								ret += MakeKakuninResultTextSub("自己負担上限額", nx, XMLCodeConvTable.MaxCopaymentTags, mode);
							}
						}
					}
					else
					{
						ret += MakeKakuninResultTextSub("被保険者証", node, XMLCodeConvTable.InsuranceTags, mode);
					}
				}
			}
			if (mode == 0 || mode == 3 || mode == -2)
			{
				if (node != null)
				{
					XmlNode nx = node.SelectSingleNode("ElderlyRecipientCertificateInfo");
					if (nx != null)
					{
						ret += MakeKakuninResultTextSub("高齢受給者", nx, XMLCodeConvTable.ElderlyTags, mode);
					}
				}
			}
			if (mode == 0 || mode == 4 || mode == -2)
			{
				if (node != null)
				{
					ret += MakeKakuninResultTextSub("限度額適用認定証関連", node, XMLCodeConvTable.LimitTags1, mode);
					XmlNode nx = node.SelectSingleNode("LimitApplicationCertificateRelatedInfo");
					if (nx != null)
					{
						if (mode != -1)
						{
							// The blank separator line after the first limit block is trimmed so
							// that the untitled second block continues it. The title is repeated
							// only in mode -2.
							ret = ret.TrimEnd('\n');
							ret += "\n";
						}
						ret += MakeKakuninResultTextSub((mode == -2) ? "限度額適用認定証関連" : "", nx, XMLCodeConvTable.LimitTags2, mode);
					}
				}
			}
			if (mode == 0 || mode == 5 || mode == -2)
			{
				if (node != null)
				{
					ret += MakeKakuninResultTextSub("特定疾病療養受療証", node, XMLCodeConvTable.SpecificTags1, mode);
					XmlNodeList nl = node.SelectNodes("SpecificDiseasesCertificateList/SpecificDiseasesCertificateInfo");
					if (nl != null)
					{
						for (int i = 0; i < nl.Count; i++)
						{
							XmlNode ni = nl[i];
							ret += MakeKakuninResultTextSub("特定疾病療養受療証" + (i + 1), ni, XMLCodeConvTable.SpecificTags2, mode);
						}
					}
				}
			}
			if (mode == 0 || mode == 6 || mode == -2)
			{
				if (node != null)
				{
					ret += MakeKakuninResultTextSub("医療券・調剤券情報", node, XMLCodeConvTable.SeihoTags, mode);
					XmlNodeList nl = node.SelectNodes("PublicExpenseResultList/MedicalTicketInfo");
					// In the lump mode the ticket entries are read as direct children rather than
					// under PublicExpenseResultList.
					if (bIryoufujoIkkatsuMode)
					{
						nl = node.SelectNodes("MedicalTicketInfo");
					}
					if (nl != null)
					{
						// Mode 6 shows only the ticket at seihoIdx, numbered from 1. An
						// out-of-range index shows no ticket block.
						if (mode == 6)
						{
							//6803
							if (HobufUpdate.seihoIdx >= 0 && HobufUpdate.seihoIdx < nl.Count)
							{
								XmlNode ni = nl[HobufUpdate.seihoIdx];
								ret += MakeKakuninResultTextSub("医療券・調剤券情報" + (HobufUpdate.seihoIdx + 1), ni, XMLCodeConvTable.SeihoTags, mode);
							}
						}
						else
						{
							for (int i = 0; i < nl.Count; i++)
							{
								XmlNode ni = nl[i];
								ret += MakeKakuninResultTextSub("医療券・調剤券情報" + (i + 1), ni, XMLCodeConvTable.SeihoTags, mode);
							}
						}
					}
				}
			}
			if (mode == 0 || mode == 7 || mode == -2)
			{
				if (node != null)
				{
					// Each item is printed as its label, a full-width space and its value. Items
					// missing either element are skipped.
					XmlNodeList nl = node.SelectNodes("CertificationDetail/Item");
					if (nl != null && nl.Count > 0)
					{
						ret += "受給者証券面項目\n";
						for (int i = 0; i < nl.Count; i++)
						{
							XmlNode ni = nl[i];
							XmlNode nil = ni.SelectSingleNode("Label");
							XmlNode niv = ni.SelectSingleNode("Value");
							if (nil != null && niv != null)
							{
								ret += nil.InnerText + "　" + niv.InnerText + "\n";
							}
						}
					}
				}
			}
			// After the tagged sections, mode -2 appends the change entries that have no tag list,
			// since the section filter cannot show them.
			if (mode == -2)
			{
				ret = ret.TrimEnd('\n');
				ret += "\n";
				foreach (HokenChangeInfo info in aChangeInfo)
				{
					if (info.strTags == null)
					{
						ret += MakeKakuninResultTextSabunLine(info);
					}
				}
			}
			// Trailing newlines are always removed, so the result never ends with a blank
			// separator.
			ret = ret.TrimEnd('\n');
			return ret;
		}

		public string MakeKakuninResultTextSub(string title, XmlNode node, string[] tags, int mode)
		{
			return MakeKakuninResultTextSub(title, node, tags, mode, false);
		}

		/// <summary>
		/// In mode -2 a tag is kept only if some change entry's strTags contains it. Each non-empty
		/// element text becomes one line, and the block is the title line, those lines and a blank
		/// line. Example: tags A and B where only A has text give "title\nA-text\n\n"; no text at
		/// all gives "".
		/// </summary>
		public string MakeKakuninResultTextSub(string title, XmlNode node, string[] tags, int mode, bool isKuniKouhi)
		{
			string ret = "";
			foreach (string tag in tags)
			{
				if (mode == -2)
				{
					bool findFlag = false;
					foreach (HokenChangeInfo info in aChangeInfo)
					{
						if(info.strTags != null)
						{
							foreach (string sTag in info.strTags)
							{
								if (sTag == tag)
								{
									findFlag = true;
									break;
								}
							}
						}
						if (findFlag)
						{
							break;
						}
					}
					if (findFlag == false)
					{
						continue;
					}
				}
				string text = XMLCodeConvTable.GetKakuninResultElementText(node, tag, isKuniKouhi);
				if (string.IsNullOrEmpty(text) == false)
				{
					ret += text + "\n";
				}
			}
			if (ret != "")
			{
				if (string.IsNullOrEmpty(title) == true)
				{
					return ret + "\n";
				}
				else
				{
					return title + "\n" + ret + "\n";
				}
			}
			return "";
		}

		/// <summary>
		/// Unlike mode -2, this includes every change entry, tagged or not, one line each.
		/// </summary>
		public string MakeKakuninResultTextSabun()
		{
			string ret = "";
			foreach (HokenChangeInfo info in aChangeInfo)
			{
				ret += MakeKakuninResultTextSabunLine(info);
			}
			ret = ret.TrimEnd('\n');
			return ret;
		}

		/// <summary>
		/// A line is the title, then a tab and the explanation if present, then a tab and the date
		/// as yyyy/MM/dd if its year is after 1900. Example: an end-date entry dated 2025-03-31
		/// gives "有効期間終了日\t2025/03/31\n".
		/// </summary>
		public string MakeKakuninResultTextSabunLine(HokenChangeInfo info)
		{
			string ret = "";
			if (info.strTitle == "有効期間開始日" && m_HobufCurrent.hrecno != 0)
			{
				return ""; //過去照会では表記しない
			}
			ret += info.strTitle;
			if (string.IsNullOrEmpty(info.strExplanation) == false)
			{
				ret += "\t" + info.strExplanation;
			}
			if (info.dateChange.Year > 1900)
			{
				ret += "\t" + info.dateChange.ToString("yyyy/MM/dd");
			}
			ret += "\n";
			return ret;
		}

		/// <summary>
		/// Plain holder for one index, label and value triple, with no validation.
		/// </summary>
		public class CertificationDetail
		{
			public string Index;
			public string Label;
			public string Value;

			public CertificationDetail(string index, string label, string value)
			{
				Index = index;
				Label = label;
				Value = value;
			}
		}
	}

}
