/*
 * Holds one saved selection: an id3/ncode pair, its comment strings and a flag. It is built from,
 * or written back to, a res XML element. In that element the v attribute of ky carries id3 as two
 * hex digits and ncode as four, each cm element carries one comment, and dl="1" carries the flag.
 */
using System;
using System.Xml;

namespace SBAddCmt
{
	/// <summary>
	/// ID3、NCODE一つずつのセレクトとコメントを格納するクラス
	/// </summary>
	public class ResDicElem {
		public int _id3;
		public int _ncode;
		private string[] _commentStr;
		public bool _ReadChokkin;

		public int id3 {
			get { return _id3; }
			set { _id3 = value; }
		}
		public int ncode {
			get { return _ncode; }
			set { _ncode = value; }
		}
		public string[] commentStr {
			get { return _commentStr; }
			set { _commentStr = value; }
		}
		public bool ReadChokkin {
			get { return _ReadChokkin; }
			set { _ReadChokkin = value; }
		}

		//コンストラクタ
		public ResDicElem() {
		}
		public ResDicElem(int id3, int ncode, string[] commentStr) {
			this.id3 = id3;
			this.ncode = ncode;
			this.commentStr = commentStr; //string型配列が入る。もしコメント付きならコメントも入る。付きの場合、要素は２つ
		}

		public ResDicElem(XmlNode node) {
			XmlAttribute dlAttr = node.Attributes["dl"];
			if (dlAttr != null && dlAttr.Value == "1") {
				ReadChokkin = true;
			}
			XmlNode chNode = node.SelectSingleNode("ky");
			XmlAttribute chAttr;
			if (chNode != null) {
				chAttr=chNode.Attributes["v"];
				if (chAttr!=null) {
					// A v value of "0a001f" gives id3 10 and ncode 31. A value shorter than 6
					// characters makes Substring throw.
					id3 = Convert.ToInt32( chAttr.Value.Substring(0,2), 16);
					ncode = Convert.ToInt32(chAttr.Value.Substring(2,4), 16);
				}
			}
			
			XmlNodeList cmNodeList = node.SelectNodes("cm");
			commentStr = new string[cmNodeList.Count];
			for (int i=0; i<cmNodeList.Count; i++) {
				XmlNode cmNode = cmNodeList[i];
				XmlAttribute cmAttr = cmNode.Attributes["v"];
				commentStr[i] = cmAttr.Value;
			}
		}


		public string RetCommentStr {
			get {
				// Each comment is inserted into the full name by its index through
				// Funcs.InsertTag. commentStr must be set, and the parameterless constructor
				// leaves it null.
				string txt = SentakuCommentTbl.GetFullNameFromNcode(id3, ncode);
				for (int i=0; i<commentStr.Length; i++) {
					txt = Funcs.InsertTag(txt, i, commentStr[i]);
				}
				return txt;
			}
		}
		



		public void OutXml(XmlDocument doc, XmlNode root) {
			XmlNode res = doc.CreateElement("res");
			// With the flag set, only dl is written, without ky or cm. Reading that element back
			// gives id3 and ncode 0 and an empty comment array.
			if (ReadChokkin) {
				XmlAttribute attr;
				attr = doc.CreateAttribute("dl");
				attr.Value="1";
				res.Attributes.Append(attr);
			}
			else {
				XmlNode ky;
				XmlNode cm;

				ky = doc.CreateElement("ky");
				string val;
				// Lowercase hex padded to 2 and 4 digits matches the parse in the XML constructor,
				// so 10 and 31 give "0a001f".
				val = String.Format("{0:x2}{1:x4}", id3, ncode);
				XmlAttribute attr;
				attr = doc.CreateAttribute("v");
				attr.Value=val;
				ky.Attributes.Append(attr);
				res.AppendChild(ky);

				foreach (string str in commentStr) {
					cm = doc.CreateElement("cm");

					attr = doc.CreateAttribute("v");
					attr.Value=str;
					cm.Attributes.Append(attr);
					res.AppendChild(cm);
				}
			}
			root.AppendChild(res);
		}
	}
}
