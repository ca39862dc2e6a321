/*
 * Builds one comment value from an XML node and fills it with rows read from a table. The "ky"
 * child gives the table and the id3/ncode codes to look for, "rg" gives the date range, each "rv"
 * gives one result column, and the "t" attribute gives the insert type. Read clears earlier rows
 * and calls ReadMkensaDeal only for the mkensa and deal tables. That method opens the table, reads
 * records by a key built from the range, keeps records whose id3/ncode pair is listed and stores
 * one row for each. Each row has one column per rv type followed by the full name, which GetResult
 * and GetName read back by index.
 */
using System;
using System.Collections.Generic;
using System.Text;

namespace SBAddCmt {
	public class CmtValue {

		/**因子の値(KLdmという記号の)
		 *
		 * csv："ky"
		 */
		CmtLogicKy m_LogicKy = new CmtLogicKy();

		/**範囲・基準(RGという記号の)
		 * 
		 * csv："rg"
		 */
		CmtLogicRg m_LogicRg;

		/**結果表示の方法の一覧
		 * null ならば、すべて実施日挿入
		 * csv："td"
		 */
		CommentType[] m_commentTypeArray;

		/**探しに行って挿入する実際の値
		 *
		 */
		StringBuilder m_commentValue;

		/**この変数の値に応じて挿入の動作が違う
		 * csv："t":"u"=>userSelect,"t":"a"=>autoInsert
		 */
		eRetType m_type;



		int[] m_LogicArray {
			get{ return m_LogicKy.m_LogicArray; }
		}


		bool m_e1 {
			get{ return m_LogicRg.m_e1;}
		}

		bool m_e2 {
			get{ return m_LogicRg.m_e2;}
		}

		eTimeUnit m_rUnit {
			get{ return m_LogicRg.m_rUnit;}
		}

		int   m_r1 {
			get{ return m_LogicRg.m_r1;}
		}

		int   m_r2 {
			get{ return m_LogicRg.m_r2;}
		}

		public eRetType RetType {
			get{ return m_type;}
		}


		string xml;




		/** <本EXEを使用している端末個別の情報>
		 */
		eTable m_targetable {
			get{ return m_LogicKy.m_targetable;}
		}
		StringBuilder[] m_id3NcodeArray {
			get{ return m_LogicKy.m_id3NcodeArray;}
		}

		/**探し出した値なりなんなり
		 *
		 */
		List<string[]> m_Result = new List<string[]>();


		public CmtValue(System.Xml.XmlNode node) {
			System.Xml.XmlNode chNode; //子供

			chNode = node.SelectSingleNode("ky"); //はじめに
			if(chNode != null)	{
				Parser.ParseELogic(chNode, out m_LogicKy); 
			}

			chNode = node.SelectSingleNode("rg"); //範囲・基準
			if(chNode != null)	{
				Parser.ParseRG(chNode, out m_LogicRg); 
			}

			System.Xml.XmlNodeList rvNodeList = node.SelectNodes("rv");//結果表示
			if (rvNodeList != null) {
				Parser.ParseRV(rvNodeList, ref m_commentTypeArray);
			}

			// --------------- attribute -------------------------
			System.Xml.XmlAttribute chAttr;
			// When the t attribute is missing or has any other value, m_type keeps the enum's
			// default value.
			chAttr = node.Attributes[Parser.ATTR_t];
			if(chAttr != null) {
				switch(chAttr.Value) {
				case "u":
					m_type=eRetType.UserSelect;
					break;
				case "a":
					m_type = eRetType.AutoInsert;
					break;
				case "f":
					m_type = eRetType.ForceUserSelect;
					break;
				default:
					break;
				}
			}
			
			xml = node.InnerXml;
		}






		#region search comment

		/// <summary>
		/// This is false for the logic and yakuzai tables, because ParseELogic only fills the code
		/// array for the other tables. It is also false when no ky node was given.
		/// </summary>
		public bool IsAvailable() {
			return m_id3NcodeArray != null && m_id3NcodeArray.Length > 0;
		}

		/**探し出した値なりなんなりをセットするメソッド
		 *
		 *存在しない場合はnullか長さ0の文字列？
		 */
		public void Read(Int32 pidnum, Int32 cvisit) {

			// The earlier rows are dropped first, so a call for a table that reads nothing leaves
			// ResultCount at 0.
			m_Result.Clear();

			switch(m_targetable) {
			case eTable.mkensa: //既往歴

				ReadMkensaDeal(pidnum, cvisit);

				break;

			case eTable.deal: //治療&処方/治療法

				ReadMkensaDeal(pidnum, cvisit);

				break;

			case eTable.yakuzai: //薬剤
				break;

			default:
				return;

			case eTable.keika: //経過部
				break;


			}

			return ;

		}
		#endregion


		#region OpenDBF,Readから作りたいところ
		/**存在しない場合はnullか長さ0の文字列？
		 * <MKENSA、DEAL用>
		 */
		public void ReadMkensaDeal(Int32 pidnum, Int32 cvisit) {
			string KEY;

			bool IsKeyKepe=false;

			// With no rg element there is no range to build a key from, so nothing is read and
			// m_Result stays empty.
			if (m_LogicRg == null) {
				return;
			}


			/// database operate
			DealObject Deal = null;
			if (m_targetable == eTable.mkensa) {
				Deal = Funcs.DealMkensa;
			} else if (m_targetable == eTable.deal) {
				Deal = Funcs.DealDeal;
			}
			Deal.OpenDbf();

			KEY = Funcs.MakeDealKey(pidnum, cvisit, m_rUnit, m_r1, m_e1, m_r2, m_e2, out IsKeyKepe);

			// Year ranges are read one year at a time. For example, r1=3 and r2=0 gives three
			// passes over the ranges 3→2, 2→1 and 1→0. Other units read once, with the key built
			// above.
			int KEYMAX = 1;
			if (m_rUnit == eTimeUnit.Year) {
				KEYMAX = m_r1 - m_r2;
			}

			for (int i=0; i< KEYMAX; i++) {

				if (m_rUnit == eTimeUnit.Year) {
					KEY = Funcs.MakeDealKey(pidnum, cvisit, m_rUnit, (m_r1-i), m_e1, (m_r1-i-1), m_e2, out IsKeyKepe);
					// When MakeDealKey sets IsKeyKepe for a one-year range, that year is skipped
					// without reading.
					if (IsKeyKepe) {
						continue;
					}
				}

				Deal.ReadFromDB(KEY);
				Deal.MoveTop();

				// do-while handles the current record before MoveNext is called, and it goes on
				// while MoveNext returns 1.
				do {
					System.Int32 ID3 = Deal.GetID();
					System.Int32 NCODE = Deal.Getncode();
					System.Int32 DVISIT = Deal.Getdvisit(); 
					System.Int16  CHANGE = Deal.GetChangeFlag(); //表示で使う　jissisizumiflagは見ない
			
					// Every mkensa record is checked. Deal records are checked only when their
					// change flag is 0 or 2.
					if (	m_targetable == eTable.mkensa ||	//検査ならフラグは見ない
						(CHANGE == 0) || (CHANGE == 2) ) {	//治療はchangeFlagを見て参照(疑いの場合は参照)

						if(MatchNcode(ID3, NCODE)) {

							//***値を探しにいく***					
							string KENSAKEKKA = Deal.Getkdata();

							//配列を作る・・・おせじにも良い実装とはいえないがほかに方法が思いつかず……
							String[] hairetsu = new String[m_commentTypeArray.Length+1];
							//配列化にあたっては最終引数にフルネームを入れるようにする
							for(int j=0; j<m_commentTypeArray.Length;j++) {
								switch(m_commentTypeArray[j]) {
								case CommentType.Jissibi:
									hairetsu[j] = DVISIT.ToString();
									break;
								case CommentType.KensaKekka:
									hairetsu[j] = KENSAKEKKA;
									break;
								case CommentType.userSelect:
									hairetsu[j] = KENSAKEKKA;
									break;
								default:
									break;
								}
							}
							hairetsu[m_commentTypeArray.Length] = SentakuCommentTbl.GetFullNameFromNcode(ID3, NCODE);
							m_Result.Add(hairetsu);	

						}
					}
				} while (Deal.MoveNext()==1);
			}


			///プロシージャ終了
			Deal.CloseDbf();
		}
		#endregion



		#region match Ncode
		/**Search Id3 ncode型 in id3ncodeArray 
		 *
		 * @param id3
		 * @param ncode
		 * @return 
		 */
		bool MatchNcode(int id3, int ncode) {
			// Each entry is read as hexadecimal: its first 2 characters give id3 and the next 4
			// give ncode. For example, "0a001f" gives id3 10 and ncode 31. Entries shorter than 6
			// characters are skipped.
			for (int i = 0; i < m_id3NcodeArray.Length; i++) {
				StringBuilder sb = m_id3NcodeArray[i];
				if(sb.ToString().Length>=6) {
					Int32 sbId3 = Convert.ToInt32(sb.ToString().Substring(0, 2), 16);
					Int32 sbNcode = Convert.ToInt32(sb.ToString().Substring(2, 4), 16);
					if(sbId3 == id3 && sbNcode == ncode) {
						return true;
					}
				}}
				return false;
		}
		#endregion


		#region getters
		public int ResultCount {
			get {
				return m_Result.Count;
			}
		}

		/// <summary>
		/// Returns the column of the first rv position whose type equals the requested type. The i
		/// &lt; length check keeps the trailing name column from ever matching. An out-of-range
		/// loc, or a type that no rv gave, returns "".
		/// </summary>
		public string GetResult(CommentType type, int loc) {
			if(loc < 0 || loc >= m_Result.Count)
				return "";

			for(int i = 0; i < m_Result[loc].Length; i++) {
				if( i < m_commentTypeArray.Length && type == m_commentTypeArray[i]) {
					return m_Result[loc][i];
				}}
				return "";
		}

		public string GetName(int loc) {
			if(loc < 0 || loc >= m_Result.Count)
				return "";
			// The last element of each row is always the full name set in ReadMkensaDeal.
			return m_Result[loc][m_Result[loc].Length-1];
		}

		#endregion
	}
}
