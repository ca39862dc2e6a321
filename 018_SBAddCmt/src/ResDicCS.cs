/*
 * Saves and loads a user's stored selection for one id3/ncode/kid/user key through the SBResDicCom
 * component. ReadResDic loads the stored XML, keeps its disp value and turns each res element into
 * a ResDicElem. WriteResDic writes the elements under an sbc root and saves them, creating the
 * record first if none exists. A record keyed with zeros for id3, ncode and kid holds the per-user
 * flag for not showing the selection window. SetId3NcKid or SetId3NcKidUid sets the key and user
 * number that every read and write uses.
 */
using System;
using DrslgonLib;
using SBResDicLib;
using System.Xml;

namespace SBAddCmt
{
	public class ResDicCS
	{
		//変数定義(プライベート) 
		private SBResDicCom sbrd;
		private DrsLogon drslogin;
		private Int32 _oId3;
		private Int32 _oNcode;
		private Int32 _kid;
		private Int16 _uid;
		private ResDicElem[] _rdm;
		private int disp; //CmtBase.Disp

		//プロパティ定義 
		public int oId3 {
			get{ return _oId3;}
			set{_oId3=value;}
		}
		public int oNcode {
			get{ return _oNcode;}
			set{_oNcode=value;}
		}
		public	int Kid {
			get{ return _kid;}
			set{_kid=value;}
		}
		public int Disp {
			get{ return disp;}
			set{disp=value;}
		}

		public ResDicElem[] Rdm {
			get{ return _rdm;}
			set{_rdm=value;}
		}

		/// <summary>
		/// The getter copies _rdm into an object array, so _rdm must already be set. The setter
		/// casts each item, so any item that is not a ResDicElem throws InvalidCastException.
		/// </summary>
		public object[] rgRdElem {
			//配列を返す（上位を参照）
			get{ 
				object[] rd = new object[_rdm.Length]; 
				for (int i=0;i<_rdm.Length;i++){
					rd[i] = _rdm[i];
				}
				return rd;
			}
			//配列をセット（下位から設定する）
			set {
				_rdm = new ResDicElem[value.Length] ;
				for (int i=0; i<value.Length; i++) {
					_rdm[i]=(ResDicElem)value[i];
				}
			}
		}

		//#######################################
		//コンストラクタ
		//#######################################
		public ResDicCS()
		{
			sbrd = new SBResDicComClass();
			drslogin = new DrsLogonClass();
		}

		//#######################################
		//メソッド (パブリック)
		//#######################################
		//Set
		public void SetId3NcKid(Int32 oId3_In, Int32 oNcode_In, Int32 kid_In) {
			_oId3=oId3_In;
			_oNcode=oNcode_In;
			_kid=kid_In;
			// The user number comes from the current DrsLogon login rather than from the caller.
			_uid = drslogin.userNo; 
		}
		public void SetId3NcKidUid(Int32 oId3_In, Int32 oNcode_In, Int32 kid_In, Int16 uid_In) {
			_oId3=oId3_In;
			_oNcode=oNcode_In;
			_kid=kid_In;
			_uid=uid_In;
		}


		public bool ReadResDic() {
			// oId3 is narrowed to Int16 for the lookup key.
			SBResDicItem it=sbrd.LoadGetResDic((Int16)oId3, oNcode, _kid, (Int32)(_uid));
			if (it!=null) {
				string smallout;
				smallout=it.CombinedSel;
				disp = it.Disp;

				XmlDocument doc = new XmlDocument();
				// With no resolver, no external resources are fetched while the stored XML is
				// loaded.
				doc.XmlResolver = null;
				doc.LoadXml(smallout);

				XmlElement el = doc.DocumentElement;
				XmlNodeList nl=el.SelectNodes("res");
				// _rdm is replaced only on success. When no record exists it keeps its earlier
				// contents and false is returned.
				_rdm=new ResDicElem[nl.Count];
				int i=0;
				foreach (XmlNode res in nl) {
					ResDicElem resDicElem = new ResDicElem(res);
					_rdm[i++] = resDicElem;
				}
				return true;
			}
			return false;
		}

		public void WriteResDic() {
			XmlDocument doc = new XmlDocument();
			XmlNode root = doc.CreateElement("sbc");
			doc.AppendChild(root);	

			foreach (ResDicElem rd in _rdm) {
				rd.OutXml(doc, root);
			}
			
			SBResDicItem it;
			
			it=sbrd.LoadGetResDic((Int16)oId3, oNcode, _kid, (Int32)(_uid));
			// When no record exists yet, one is created with the same key so that the save always
			// has a target.
			if (it==null) {
				it=sbrd.CreateGetResDic((Int16)oId3, oNcode, _kid, (Int32)(_uid));
			}
			it.CombinedSel=doc.InnerXml;
			it.Disp=(Int16)disp;
			it.SaveToDB(true);

			
		}


		/* 選択窓を表示しない場合の動作  */
		public bool ReadNoShowRec() {
			// Only the existence of the zero-key record is checked, not its contents.
			SBResDicItem it=sbrd.LoadGetResDic(0, 0, 0, (Int32)(_uid));
			if (it!=null) {
				return true;
			}
			return false;
		}

		public void WriteNoShowRec() {
			SBResDicItem it;
			it=sbrd.LoadGetResDic(0, 0, 0, (Int32)(_uid));
			if (it==null) {
				it=sbrd.CreateGetResDic(0, 0, 0, (Int32)(_uid));
			}
			it.CombinedSel="<sbc NoShowSentakuWindow=\"1\"/>";
			it.SaveToDB(true);
		}

		public void DeleteNoShowRec() {
			SBResDicItem it;
			it=sbrd.LoadGetResDic(0, 0, 0, (Int32)(_uid));
			if (it!=null) {
				// The delete is issued only when the record was found.
				sbrd.DeleteResDic(0, 0, 0, (Int32)(_uid));
			}
		}
			
	}
}
