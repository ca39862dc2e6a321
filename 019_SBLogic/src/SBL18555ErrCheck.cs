/*
 * Error-check phase for the pair 18555/18556. An 18555 action triggers the check only on an
 * ordinary record not marked HO_MUKOU, in Hoken7Mode, without whole-month calculation. It then
 * finds 18556 records, keeps those in the same month whose stored result has HO_MUKOU set, and
 * issues one warning that lists each of them with its date and category. An empty list raises no
 * warning.
 */
using System;
using System.Runtime.InteropServices;

using SBLBase;
using SBLCode;
using SailBoatLib;
using System.Collections.Generic;


namespace SBLogic
{
	[ClassInterface(ClassInterfaceType.None)]
	[AutomationProxy(false)]
	public class  SBL18555ErrCheck : SBLBaseHP, ISBLogicHP
	{
		string[] MyLogic = {"0-18555","0-18556"};
		string[] MyReadPast = {};
		short MySBPhase = HokenDefined.SBPHASE_ERRCHECK;

		public SBL18555ErrCheck()
		{
		}

		public override uint[] GetLogicsHP()
		{
			return ParseMyLogic(MyLogic);
		}

		public override string[] ReadPast()
		{
			return MyReadPast;
		}

		public override void Init(object[] oVT)
		{
			base.Init(oVT);
		}

		public override long STARTDATE()
		{
			return base.STARTDATE();
		}

		public override long ENDDATE()
		{
			return base.ENDDATE();
		}

		public override short SBPhase()
		{
			return MySBPhase;
		}

		public override void CalcHP(int AlgoHandle,int AlgoRec ,
																int Algologic ,int Algo_Hoken_if_buf)
		{
			base.CalcHP(AlgoHandle,AlgoRec,Algologic,Algo_Hoken_if_buf);
		}

		protected override void CalcHP_Core()
		{
			// Receives record indices from SBL_SEARCH_BY_LC; the returned count c says how many
			// leading slots are filled.
			Array tmp = new int[10];

			if (HokenDefined.Hoken7Mode && hoken[rec].id_hogai == 0 && (CK_HOKEN_REC_STATUS(rec) & HokenDefined.HO_MUKOU) == 0
					&& pair.ActionLC == 18555 && HokenDefined.GS.CalculateWholeMonth == 0)
			{
				// 再診料のチェック
				LogicPair group = new LogicPair(pair.GroupLC, 18556);
				int c = SBL_SEARCH_BY_LC(rec, group.LogicNum, 3, 0, 112, 0, 128, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0, ref tmp);
				List<int> errList = new List<int>();
				int month = hoken[rec].month;
				for (int i = 0; i < c; i++)
				{
					int n = (int)tmp.GetValue(i);
					if (hoken[n].id_hogai == 0)
					{
						if (month == hoken[n].month)
						{
							// -1 is excluded before the bit test because -1 has every bit set and
							// would otherwise always count as HO_MUKOU.
							int ret = GETRONRIKEKKA(n, group.LogicNum);
							if (ret != -1 && (ret & HokenDefined.HO_MUKOU) != 0 )
							{
								errList.Add(n);
							}
						}
					}
				}
				if (errList.Count > 0)
				{
					string currentKE = HokenDefined.HC07.GetKU_NAME(PHALGO_STRUCT(),rec); //現在算定している区分
					// The doubled braces make string.Format emit a literal {2}{0} in the text, so
					// only currentKE is substituted.
					string msg = string.Format("本日算定した {0} により、過去に算定した項目が無効になりました。以下の項目に子コメント{{2}}{{0}}を入力して0点で強制算定し、会計処理をやり直してください。", currentKE);
					for (int i = 0; i < errList.Count; ++i)
					{
						int n = (int)errList[i];
						string KE = HokenDefined.HC07.GetKU_NAME(PHALGO_STRUCT(),n); //本日以外で算定した区分
						// year is added to 1900 for display, so the stored year is an offset from
						// 1900.
						msg += string.Format("\n{0}年{1}月{2}日 {3}", hoken[n].year + 1900, hoken[n].month, hoken[n].day, KE);
					}
					OUT_WARNINGMSG(msg);
				}
			}
		}
	}
}
