/*
 * Static helpers that turn comment-definition XML nodes into logic objects. Each wrapper overload
 * creates a new object and passes its fields by ref to a worker overload, which reads attributes
 * and inner text into them. ParseELogic maps the d attribute to a table and splits comma-separated
 * inner text into codes or integers. ParseRG reads a date unit and two bounds, ParseR reads a
 * result value or a numeric range, ParseRV reads one comment type per rv node, and ParseK reads a
 * drug search condition. ParseELogic, ParseRG and ParseK return false when their key attribute is
 * missing, while ParseR and ParseRV always return true.
 */
using System;
using System.Text;
using System.Xml;

namespace SBAddCmt {
	/**解析として必要なメソッドなどを持ったクラス
	 *
	 */
	public class Parser {


		#region 簡易化のための記号
		/** csv:"v" */
		public const string ATTR_v = "v";

		/** csv:"v1" */
		public const string ATTR_v1 = "v1";

		/** csv:"v2" */
		public const string ATTR_v2 = "v2";

		/** 終点付きのときにtrue */
		public const string ATTR_e1 = "e1";

		/** 始点付きならばtrue */
		public const string ATTR_e2 = "e2";

		/** csv:"t" Result Type */
		public const string ATTR_t = "t";
		#endregion


		/**branchAttr - case "ky":
		 * <必須>
		 * 機能：1.指定したデータベースの場所を認識して、配列に収納する
		 * 　　　2.上記にあたり、配列の仕組みも作る
		 */
		public static bool ParseELogic(XmlNode node, out CmtLogicKy logicKy) {

			logicKy = new CmtLogicKy();
			bool ret = ParseELogic(node, 
			                   ref logicKy.m_targetable,
			                   ref logicKy.m_id3NcodeArray, ref logicKy.m_LogicArray);
			// For the yakuzai table the worker leaves the code arrays untouched, and the k child
			// is parsed into yts instead.
			if (logicKy.m_targetable == eTable.yakuzai) {
				XmlNode kNode = node.SelectSingleNode("k");
				if (kNode != null) {
					ParseK(kNode, out logicKy.yts);
				}
			}
			return ret;
		}
		public static bool ParseELogic(XmlNode node,
		                               ref eTable table,
		                               ref StringBuilder[] id3NcodeArray,
		                               ref int[] m_LogicArray) {
			XmlAttribute attr = node.Attributes["d"];
			if(attr == null) {
				return false;
			}
			// Both ASCII and full-width letters are accepted. Any other value gives undefined,
			// which leaves both arrays as passed in.
			switch(attr.Value) {
			case "k":
			case "ｋ":
				table = eTable.keika;
				break;
			case "d":
			case "ｄ":
				table = eTable.deal;
				break;
			case "m":
			case "ｍ":
				table = eTable.mkensa;
				break;
			case "y":
			case "ｙ":
				table = eTable.yakuzai;
				break;
			case "l":
			case "ｌ":
				table = eTable.logic;
				break;
			default:
				table = eTable.undefined;
				break;
			}

			if (table != eTable.undefined && table != eTable.yakuzai) {
				// For the logic table each comma-separated piece goes through int.Parse, so
				// "1,2,3" gives [1,2,3]. An empty or non-numeric piece throws FormatException.
				if (table == eTable.logic) {
					string Value= node.InnerText;
					string[] splitedValArray =Value.Split(new Char[] { ','});
					m_LogicArray = new Int32[splitedValArray.Length];
					for (int j=0; j<splitedValArray.Length; j++) {
						m_LogicArray[j] = int.Parse(splitedValArray[j]);
					}
				} else {
					// Other tables keep each piece as text, and CmtValue.MatchNcode parses it as
					// hexadecimal later.
					string Value= node.InnerText;
					string[] splitedValArray =Value.Split(new Char[] { ','});
					id3NcodeArray = new StringBuilder[splitedValArray.Length];

					for (int j=0; j<splitedValArray.Length; j++) {
						id3NcodeArray[j] = new StringBuilder(splitedValArray[j]);
					}



				}
			}



			return true;
		}
		

		/**branchAttr - case "rg":
		 * <必須>
		 * 実施日の扱い（属性ｕ：単位）
		 * No u 属性 ＝＞　範囲指定はしない、基準のみ
		 * have u 属性 ＝＞　範囲指定あり
		 */
		public static bool ParseRG(XmlNode node,
		                           out CmtLogicRg logicRg) {

			logicRg = new CmtLogicRg();
			return ParseRG(node,
			               ref logicRg.m_rUnit,
			               ref logicRg.m_e1, ref logicRg.m_r1,
			               ref logicRg.m_e2, ref logicRg.m_r2);
		}

		public static bool ParseRG(XmlNode rg,
		                           ref eTimeUnit unit,
		                           ref bool e1, ref Int32 v1,
		                           ref bool e2, ref Int32 v2) {
			// When u is missing the method returns before reading e1, v1, e2 and v2, so they keep
			// the values the caller passed in. An unknown u value leaves unit unchanged but still
			// reads the bounds.
			XmlAttribute attr = rg.Attributes["u"];
			if(attr == null) {
				return false;
			}
			switch(attr.Value) {
			case "y":
				unit = eTimeUnit.Year;
				break;
			case "r":
				unit = eTimeUnit.RMonth;
				break;
			case "m":
				unit = eTimeUnit.Month;
				break;
			case "d":
				unit = eTimeUnit.Day;
				break;
			case "c":
				unit = eTimeUnit.Cvt;
				break;
			}

			e1 = false;
			XmlAttribute attr_e1;
			attr_e1 = rg.Attributes[ATTR_e1];
			// Only the exact value "1" sets the flag, and any other value leaves it false.
			if(attr_e1!=null && attr_e1.Value=="1") {
				e1 = true;
			}
			XmlAttribute attr_v1;
			attr_v1 = rg.Attributes[ATTR_v1];
			if(attr_v1!=null) {
				// TryParse writes 0 when it fails, so a non-numeric v1 becomes 0 rather than
				// keeping its earlier value.
				Int32.TryParse(attr_v1.Value, out v1);
			}

			e2 = false;
			XmlAttribute attr_e2;
			attr_e2 = rg.Attributes[ATTR_e2];
			if(attr_e2!=null && attr_e2.Value=="1") {
				e2 = true;
			}
			XmlAttribute attr_v2;
			attr_v2 = rg.Attributes[ATTR_v2];
			if(attr_v2!=null) {
				Int32.TryParse(attr_v2.Value, out v2);
			}

			return true;
		}


		/**branchAttr - case "r":
		 *<必須>
		 *	検査結果の範囲及び記号の解析
		 */
		public static bool ParseR(XmlNode node, out CmtLogicRVal logicR) {
			logicR = new CmtLogicRVal();
			return ParseR(node, 
			              ref logicR.m_rVal, 
			              ref logicR.m_rValMin, ref logicR.m_rValMinEx,
			              ref logicR.m_rValMax, ref logicR.m_rValMaxEX);
		}
		public static bool ParseR(XmlNode r,
		                          ref StringBuilder v,
		                          ref Double v1, ref Double v1ex,
		                          ref Double v2, ref Double v2ex) {
			// A v attribute takes priority: when it is present, the range attributes are not read
			// at all.
			XmlAttribute attr = r.Attributes[ATTR_v];
			if(attr!=null) {
				v = new StringBuilder(attr.Value);
				return true;
			}
			XmlAttribute attr_v1 = r.Attributes[ATTR_v1];
			if(attr_v1!=null) {
				XmlAttribute attr_e1 = r.Attributes[ATTR_e1];
				// e1="0" stores the bound in v1ex instead of v1. A missing e1 or any other value
				// stores it in v1.
				if(attr_e1!=null && attr_e1.Value=="0") {
					Double.TryParse(attr_v1.Value, out v1ex);
				}
				else {
					Double.TryParse(attr_v1.Value, out v1);
				}
			}

			XmlAttribute attr_v2 = r.Attributes[ATTR_v2];
			if(attr_v2!=null) {
				XmlAttribute attr_e2 = r.Attributes[ATTR_e2];
				if(attr_e2!=null && attr_e2.Value=="0") {
					Double.TryParse(attr_v2.Value, out v2ex);
				}
				else {
					Double.TryParse(attr_v2.Value, out v2);
				}
			}


			return true;
		}

		/**getnode[t]
		 */
		#region parse RV node
		public static bool ParseRV(XmlNodeList rv, ref CommentType[] commentTypeArr) {

			// The array has one slot per rv node. A node without t, or with an unknown t, keeps
			// the enum's default value in its slot.
			commentTypeArr = new CommentType[rv.Count];
			for(int i = 0; i < rv.Count; i++) {
				XmlNode r = rv[i];
				XmlAttribute attr_t = r.Attributes[ATTR_t];
				if(attr_t != null) {
					switch(attr_t.Value) {
					case "d":
						commentTypeArr[i] = CommentType.Jissibi;
						break;
					case "v":
						commentTypeArr[i] = CommentType.KensaKekka;
						break;
					case "n":
						commentTypeArr[i] = CommentType.userSelect;
						break;
					}
				}
			}
			return true;
		}
		#endregion


		/**getnode[k]
		 */
		public static bool ParseK(XmlNode k, out YakuzaiToSearch y) {

			y = new YakuzaiToSearch();

			XmlAttribute attr_t = k.Attributes[ATTR_t];
			if(attr_t != null) {
				// A value starting with "YJ" stores the rest as the code, so "YJ1234" gives
				// "1234". Any other value leaves shurui unset, but the inner text is still parsed.
				if(attr_t.Value == "1") {
					y.shurui = kYakuzaiShurui.Kouutsu;
				}
				else if(attr_t.Value == "2") {
					y.shurui = kYakuzaiShurui.Kouseishin;
				}
				else if(attr_t.Value.StartsWith("YJ")) {
					y.shurui = kYakuzaiShurui.YJCode;
					y.YJCode = attr_t.Value.Substring(2);
				}

				// A leading ">" or "<" sets greater, and the rest of the text is read as the
				// count. Text with no prefix is read whole. Non-numeric text gives 0.
				if(k.InnerText.StartsWith(">")) {
					y.greater = kGreater.Greater;
					Int32.TryParse(k.InnerText.Substring(1), out y.shuruiSuu);
				}
				else if(k.InnerText.StartsWith("<")) {
					y.greater = kGreater.Shorter;
					Int32.TryParse(k.InnerText.Substring(1), out y.shuruiSuu);
				}
				else {
					Int32.TryParse(k.InnerText, out y.shuruiSuu);
				}
			}
			else {
				return false;
			}
			return true;
		}



	}
}
