/*
 * Builds comment text for selected items from cached master data. SentakuCommentTbl keeps static
 * caches keyed by id3 and ncode, filled on demand from late-bound master pools, so its Init must
 * run before any lookup. CmtExp holds an expression string and a list of CmpExpElem sorted by
 * ncode; each element takes its name and dencd from the table, holds its tag values and renders
 * them through Funcs.InsertTag. DRSID3NCODESEQ packs id3, ncode and seq into one integer.
 */
using System;
using DRSCS;
using System.Collections.Generic;
using System.Xml;
using System.Linq;
using System.Windows.Forms;
using System.Dynamic;
using System.Reflection;

namespace SBAddCmt
{
	// comment structure
	public class CmtExp
	{
		private string expStr;
		private List<CmpExpElem> arr = new List<CmpExpElem>();

		public CmtExp(XmlNode node, int id3, int ncode)
		{
			this.expStr = node.InnerText;
		}

		/// <summary>
		/// The dencd string is parsed as an int, so a pair the master lacks (which yields "")
		/// throws FormatException here. The list is re-sorted by ascending ncode after every add.
		/// </summary>
		public void AddId3Ncode(int id3, int ncode)
		{
			int dencd = int.Parse(SentakuCommentTbl.GetDencdFromNcode(id3, ncode));
			arr.Add(new CmpExpElem(id3, ncode, dencd, SentakuCommentTbl.GetFullNameFromNcode(id3, ncode)));
			// ncode でソートをかける
			arr.Sort(delegate (CmpExpElem l, CmpExpElem r)
			{
				return l.ncode - r.ncode;
			}
			);
		}
		public CmpExpElem[] Elements
		{
			get
			{
				// ToArray gives a new array, so callers can't change the list itself, but the
				// elements are the same objects.
				CmpExpElem[] ret = arr.ToArray();

				return ret;
			}
		}
		public void ClearElements()
		{
			arr.Clear();
		}

		public string ExpStr
		{
			get { return expStr; }
		}
	}

	public class CmpExpElem
	{
		public int id3;
		public int ncode;
		public int dencd;
		public string exp;

		public string[] valComment = null;
		public string commentDrsInpco = null;

		public CmpExpElem(int id3, int ncode, int dencd, string exp)
		{
			this.id3 = id3;
			this.ncode = ncode;
			this.dencd = dencd;
			this.exp = exp;
		}

		/// <summary>
		/// Each '&lt;' in exp is one tag slot that PutTag can fill.
		/// </summary>
		public int CountTags()
		{
			int ret = 0;
			int start_idx = exp.IndexOf("<");
			while (start_idx != -1)
			{
				ret++;
				start_idx = exp.IndexOf("<", start_idx+1);
			}

			return ret;
		}

		public void ClearVal()
		{
			this.valComment = new string[0];
		}

		/// <summary>
		/// When four values arrive for a single-tag expression only the fourth is kept, so it lands
		/// in the one slot.
		/// </summary>
		public void SetVal(CmpValItem val)
		{
			this.valComment = val.ValArr;
			if (val.ValArr.Length == 4 && this.CountTags() == 1)
			{
				// 毎回同じであれば、ノードを１つにしただけの場合
				this.valComment = new string[1]{val.ValArr[3]};
			}
		}

		/// <summary>
		/// An empty comment leaves current values alone, and parsed values are taken only when the
		/// comment's id3 and ncode match this element.
		/// </summary>
		public void SetComment(string comment)
		{
			if (comment.Length == 0)
			{
				return;
			}
			RecednTag tag = new RecednTag(comment);
			if (this.id3 == tag.Id3 && this.ncode == tag.Ncode)
			{
				this.valComment = tag.ToValStr();
			}
		}

		public override string ToString()
		{
			// Only the text before the first comma is rendered.
			string[] exp_ary = exp.Split(new char[]{','});
			string resultStr = PutTag(exp_ary[0]);
			return resultStr;
		}

		/// <summary>
		/// valComment[i] goes into the i-th tag in order; with null values str is returned as is.
		/// </summary>
		public string PutTag(string str)
		{
			if (valComment != null)
			{
				for (int i = 0 ; i < valComment.Length ; i++)
				{
					str = Funcs.InsertTag(str, i, valComment[i]);
				}
			}
			return str;
		}

		public string GetResultStr()
		{
			return PutTag(exp);
		}

		/// <summary>
		/// The prefix carries the table's fullname plus id, nc, a fixed sq=0 and dc fields, and
		/// tags are then filled the same way as in PutTag.
		/// </summary>
		public string Make351CommentStr()
		{
			// 351 を前置する場合、c11010110 を使うと受入れで怒られるので、対策する
			string fullname = SentakuCommentTbl.GetFullNameFromNcode(id3, ncode);
			string retstr = string.Format("{{351}}{0},id={1},nc={2},sq=0,dc={3},",
				fullname, id3, ncode, SentakuCommentTbl.GetDencdFromNcode(id3, ncode));
			if (valComment != null)
			{
				for (int i = 0 ; i < valComment.Length ; i++)
				{
					retstr = Funcs.InsertTag(retstr, i, valComment[i]);
				}
			}

			return retstr;
		}
	}

	public class DRSID3NCODESEQ
	{
		//		[ID3(8bit)][NCODE(24bit)][SEQ(8bit)]
		protected UInt64 value;
		public DRSID3NCODESEQ(int id3, int nc, int seq)
		{
			// Shifts are done in int before widening: id3 2, nc 0x1234, seq 5 give 0x02123405. The
			// getters read ID3 from bits 24–31, NCODE from bits 8–23 and SEQ from bits 0–7.
			this.value = (UInt64)(id3 << 24) + (UInt64)(nc << 8) + (UInt64)(seq);
		}
		public  byte ID3
		{
			get  // Getter
			{
				return (byte)((this.value&0xff000000)>>24);
			}
		}
		public  int NCODE
		{
			get
			{
				return (int)(this.value&0x00ffff00)>>8;
			}
		}
		public  byte SEQ
		{
			get 
			{
				return (byte)(this.value&0x000000ff);
			}
		}
	}

	public class SentakuCommentTbl
	{
		/// <summary>
		/// arr holds one master record per MakeKey(id3, ncode); arrLogic maps a group-1 logic2
		/// value to its individual logic codes.
		/// </summary>
		private static Dictionary<int, SentakuCommentBuf> arr = new Dictionary<int,SentakuCommentBuf>();
		private static Dictionary<int, int[]> arrLogic = new Dictionary<int,int[]>();

		// mkensa ダミー読み出し用
		private static LateBindComObj masverKumas = null;
		private static LateBindComObj pool = null;
		private static LateBindComObj masverKusuri = null;
		private static LateBindComObj poolKusuri = null;
		private static LateBindComObj masverLogic = null;
		private static LateBindComObj poolLogic = null;

		/// <summary>
		/// Each master object and pool is created once per process, bound to the cvisit of the
		/// first call; later calls with another cvisit reuse those pools. The logic pool gets one
		/// full Select only when its buffer is empty.
		/// </summary>
		public static void Init(LateBindComObj dbmain, int cvisit)
		{
			if (masverKumas == null)
			{
				masverKumas = new LateBindComObj(dbmain.InvokeMethod("CreateObject", "DrsOleMasVerKumas"));
				pool = new LateBindComObj(masverKumas.InvokeMethod("GetPool", cvisit));
			}
			if (masverKusuri == null)
			{
				masverKusuri = new LateBindComObj(dbmain.InvokeMethod("CreateObject", "DrsOleMasVerKusuri"));
				poolKusuri = new LateBindComObj(masverKusuri.InvokeMethod("GetPool", cvisit));
			}
			if (masverLogic == null)
			{
				masverLogic = new LateBindComObj(dbmain.InvokeMethod("CreateObject", "DrsOleMasVerLogic"));
				poolLogic = new LateBindComObj(masverLogic.InvokeMethod("GetPool", cvisit));
				// せめて一度だけ全件読み込んでおこう
				int BufCount = (int)poolLogic.InvokeMethod("GetRecordNumInBuf");
				if (BufCount == 0)
				{
					// logic は comment11010110 からは使えっこないので、全件読みだけしておく
					poolLogic.InvokeMethod("Select");
				}
			}
		}

		// 静的クラス用。
		//　FK_c_Logic 分割済みの場合、arrLogic[logic]が値を持ち、これは GetLogicArrayFromNcode にて取得可能
		// 分割していない場合、FK_c_Disp に入っているかどうかを見るしかない。
		// 本処理を GetLogicGROUP と呼ぶ
		public static int GetLogicGROUP(int logic)
		{
			// Olemas の仕様により、分割済みだと上位２バイトが 1 固定になる前提で実装する
			return logic >> 16;
		}

		/// <summary>
		/// Keeps the low 16 bits: 0x00010005 has group 1 and action 5.
		/// </summary>
		public static int GetLogicACTION(int logic)
		{
			int action = (logic & 0x0000ffff);
			return action;
		}

		/// <summary>
		/// A Select result of -1 means no record, and nothing is cached then, so the next lookup of
		/// that pair reads the pool again. On a hit, FullName2 falls back to Name when empty.
		/// </summary>
		private static void ReadFromOlemas(int id3, int ncode)
		{
			pool.InvokeMethod("ResetCondition");
			pool.InvokeMethod("SetCId3NcodeSeqTandoku", (Int16)id3, ncode, 0, (Int16)eFlag.Branch);
			Int16 cnt = (Int16)pool.InvokeMethod("Select");
			if (cnt > -1)
			{
				string fullname = (string)pool.GetProperty("FullName2");
				if (fullname == "")
				{
					fullname = (string)pool.GetProperty("Name");
				}
				// tablane は、c_Logic が複商テーブルから引っ張るように成って（データが巨大になるから）
				// 【代行】タグを使う予定の logic があるのなら、複商でもタグペアの取得が可能になります
				// 現時点ではそんな 予定はないようです
				string dencd = (string)pool.GetProperty("Dencd");
				int logic2 = (int)pool.GetProperty("Logic2");
				SentakuCommentBuf comment = new SentakuCommentBuf(id3, ncode, dencd, fullname, logic2);
				arr[MakeKey(id3, ncode)] = comment;

				// 分割済みの場合は arrLogic に格納しておかないとならないよ…
				// ここで確認しておけば、以降ループ内で確実に確認不要になる
				if (GetLogicGROUP(logic2) == 1 && !arrLogic.ContainsKey(logic2))
				{
					// Expanding here lets GetLogicArrayFromNcode index arrLogic directly for any
					// group-1 logic2 it gets through this table.
					Int16 logic_cnt = (Int16)poolLogic.InvokeMethod("GetKobetuFromTabaneNum", logic2);
					int[] ary = new int[logic_cnt];
					for (int i = 0 ; i < logic_cnt ; i++)
					{
						ary[i] = (int)poolLogic.InvokeMethod("GetKobetuFromTabaneSingle", logic2, i);
					}
					arrLogic[logic2] = ary;
				}
			}
		}

		/// <summary>
		/// Only the record cache is cleared; arrLogic and the pools stay.
		/// </summary>
		public static void Reset()
		{
			arr.Clear();
		}

		/// <summary>
		/// id3 goes above bit 16 and ncode is added: id3 3 and ncode 100 give 196708.
		/// </summary>
		public static int MakeKey(int id3, int ncode)
		{
			return (id3 << 16) + ncode;
		}

		/// <summary>
		/// A pair the master lacks gives false; the sibling lookups below give "" or 0 on the same
		/// miss.
		/// </summary>
		public static bool NotShowKensaKekka(int id3, int ncode)
		{
			// 要求されたID3+NCODEの組み合わせが登録済みならそれを返す
			// 無ければ要求されたのでデータをよみこんで辞書配列「arr」に登録して返す
			int key = MakeKey(id3, ncode);
			if (arr.ContainsKey(key))
			{
				return arr[key].bNoShowKensaKekka;
			}
			else
			{
				ReadFromOlemas(id3, ncode);
				return arr.ContainsKey(key)? arr[key].bNoShowKensaKekka : false;
			}
		}

		public static string GetDencdFromNcode(int id3, int ncode)
		{
			// 要求されたID3+NCODEの組み合わせが登録済みならそれを返す
			// 無ければ要求されたのでデータをよみこんで辞書配列「arr」に登録して返す
			int key = MakeKey(id3, ncode);
			if (arr.ContainsKey(key))
			{
				return arr[key].dencd;
			}
			else
			{
				ReadFromOlemas(id3, ncode);
				return arr.ContainsKey(key)? arr[key].dencd : "";
			}
		}
		public static string GetFullNameFromNcode(int id3, int ncode)
		{
			// 要求されたID3+NCODEの組み合わせが登録済みならそれを返す
			// 無ければ要求されたのでデータをよみこんで辞書配列「arr」に登録して返す
			int key = MakeKey(id3, ncode);
			if (arr.ContainsKey(key))
			{
				return arr[key].fullname;
			}
			else
			{
				ReadFromOlemas(id3, ncode);
				return arr.ContainsKey(key)? arr[key].fullname : "";
			}
		}

		/// <summary>
		/// Reads the drug master directly with no caching; a missing seq above 0 is retried with
		/// seq 0, and "" comes back when both miss.
		/// </summary>
		public static string GetFullNameFromIdNcSeq_Kus(int id3, int ncode, int seq)
		{
			poolKusuri.InvokeMethod("ResetCondition");
			poolKusuri.InvokeMethod("SetCId3NcodeSeqTandoku", (Int16)id3, ncode, seq, (Int16)eFlag.Branch);
			Int16 cnt = (Int16)poolKusuri.InvokeMethod("Select");
			if (cnt == -1)
			{
				if (seq > 0)
				{
					poolKusuri.InvokeMethod("ResetCondition");
					poolKusuri.InvokeMethod("SetCId3NcodeSeqTandoku", (Int16)id3, ncode, 0, (Int16)eFlag.Branch);
					cnt = (Int16)poolKusuri.InvokeMethod("Select");
				}
			}
			if (cnt > -1)
			{
				string fullname = (string)poolKusuri.GetProperty("FullName2");
				if (fullname == "")
				{
					fullname = (string)poolKusuri.GetProperty("Name");
				}
				return fullname;
			}
			else
			{
				return "";
			}
		}

		public static int GetTabaneFromNcode(int id3, int ncode)
		{
			// 要求されたID3+NCODEの組み合わせが登録済みならそれを返す
			// 無ければ要求されたのでデータをよみこんで辞書配列「arr」に登録して返す
			int key = MakeKey(id3, ncode);
			if (arr.ContainsKey(key))
			{
				return arr[key].logic2;
			}
			else
			{
				ReadFromOlemas(id3, ncode);
				return arr.ContainsKey(key)? arr[key].logic2 : 0;
			}
		}

		/// <summary>
		/// logic2 of 0 or less gives an empty array, group 1 gives the cached expansion, and any
		/// other value comes back alone.
		/// </summary>
		public static int[] GetLogicArrayFromNcode(int id3, int ncode)
		{
			int rawLogic = GetTabaneFromNcode(id3, ncode);
			if (rawLogic > 0)
			{
				if (GetLogicGROUP(rawLogic) == 1)
				{
					return arrLogic[rawLogic];
				}
				else
				{
					// ロジック複商有りの場合は、arrLogicに値が無い可能性があるので、
					// 値がない場合は rawLogic で判定しなおす必要がある
					return new int[]{rawLogic};
				}
			}
			else
			{
				return new int[0];
			}
		}

		public static bool LogicExistFromNcode(int id3, int ncode, int logic)
		{
			int[] tabane_ary = GetLogicArrayFromNcode(id3, ncode);
			return tabane_ary.Contains(logic);
		}
	}

	public class SentakuCommentBuf
	{
		public int id3, ncode;
		public string dencd;
		public string fullname;
		public int logic2;
		public bool bNoShowKensaKekka;
		public SentakuCommentBuf(int id3, int ncode, string dencd, string fullname, int logic2)
		{
			this.id3 = id3;
			this.ncode = ncode;
			this.dencd = dencd;
			// The marker sets bNoShowKensaKekka and every occurrence is removed from the stored
			// name.
			if (fullname.Contains("<dk />"))
			{
				this.bNoShowKensaKekka = true;
				fullname = fullname.Replace("<dk />", "");
			}
			this.fullname = fullname;
			this.logic2 = logic2;
		}
	}

	public enum eRetType
	{
		UserSelect,
		AutoInsert,
		ForceUserSelect,
	}
}
