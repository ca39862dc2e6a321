/*
 * Charges a counted item under logic 14060. It first sets a count limit, 7 or 3, through the
 * HOKEN_IF/HOKEN_ELSE/HOKEN_END_IF calls, which hinge on whether record 16844 is present. It then
 * counts matching records and books the fee from point location 1 or 2, or marks the item invalid.
 */
using System;
using SBLibrary;
using SBLBase;
using System.Windows.Forms;

namespace SBLogic
{
	public class SBL14060HP_HKS202406 : SBLBaseHP_HKS202406, ISBLogicHP
	{
		#region "SBLogicBase 定型部"
		private string[] MyLogic = new string[] { "0-14060" };
		public override UInt32[] GetLogicsHP() { return ParseMyLogic(MyLogic); }

		private string[] MyReadPast = new string[] { "14060,年,1,0,14060,0,0,0,1" };
		public override string[] ReadPast() { return MyReadPast; }

		private Int16 MySBPhase = HokenDefined.SBPHASE_DEFAULT;

		public override void Init(object[] oVT)
		{
			base.Init(oVT);
		}

		// ここから下は 編集可能領域　("0" で注釈行を表現）
		public override Int64 ENDDATE() { return base.ENDDATE(); }
		public override Int16 SBPhase() { return MySBPhase; }
		#endregion
		public override void CalcHP(int AlgoHandle, int AlgoRec, int Algologic, int Algo_Hoken_if_buf)
		{
			//2024年度改定
			base.CalcHP(AlgoHandle, AlgoRec, Algologic, Algo_Hoken_if_buf);
		}

		protected override void CalcHP_Core()
		{
			Array searchResults = new int[8];
			// The limit starts at 3, so it is 3 even before either SET_NUM runs.
			int maxCount = 3;
			HOKEN_IF(HOKEN_EXIST(SBL_SEARCH_1_BY_LC(this.rec, 16844, LC.CO, PTID.ZZ, 0, 0, 0, 0, 0, 0, 0, 0)));
			{
				SET_NUM(ref maxCount, 7);
			}
			HOKEN_ELSE();
			{
				SET_NUM(ref maxCount, 3);
			}
			HOKEN_END_IF();

			// The return value is the hit count that the range checks below use; the matching
			// records are written into searchResults.
			int hitCount = SBL_SEARCH_BY_LC(this.rec, this.logic, 1, -1, 0, 0, 208, 0, 0, 0, 0, 0, ref searchResults);
			if (hitCount == 0)
			{
				SBL_SANTEI(this.rec, this.rec, this.logic, (int)GETTEN_LOC(this.rec, 1, 0f), 1);
				SETDENCD_LOC(this.rec, 1);
				return;
			}
			// Each branch returns after booking, so the cases never overlap. With maxCount 3: 0
			// hits books location 1, 2 hits books location 2, and 4 hits falls through to the
			// invalid state.
			if (hitCount >= 1 && hitCount <= maxCount)
			{
				SBL_SANTEI(this.rec, this.rec, this.logic, (int)GETTEN_LOC(this.rec, 2, 0f), 1);
				SETDENCD_LOC(this.rec, 2);
				return;
			}
			SBL_JYOUTAI_KETUSTEI(this.rec, this.logic, HokenDefined.HO_MUKOU);
		}
	}
}
