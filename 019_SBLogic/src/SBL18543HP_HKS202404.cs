/*
 * Serves both 18543 and 18544 from one class, but only the 18544 action does work. It marks the
 * child logic from GetChildLogic HO_YUKOU when an 18543 entry in the same group exists, and
 * HO_MUKOU otherwise. A call for 18543 changes nothing.
 */
using SBLBase;
using SBLCode;

namespace SBLogic
{
	public class SBL18543HP_HKS202404 : SBLBaseHP_HKS202404, ISBLogicHP
	{
		string[] MyLogic = {"0-18543","0-18544"};
		string[] MyReadPast = {""};
		short MySBPhase = HokenDefined.SBPHASE_DEFAULT;

		public SBL18543HP_HKS202404 ()
		{
		}

		public override short SBPhase()
		{
			return MySBPhase;
		}

		public override uint[] GetLogicsHP()
		{
			return ParseMyLogic(MyLogic);
		}

		public override string[] ReadPast()
		{
			return MyReadPast;
		}


		protected override void CalcHP_Core()
		{
			int HokenRec = REC();

			// 	共通処理呼び出し...もしくは...
			uint nSenseiKanrenLC=GetChildLogic();

			//該当するロジックの時のみ処理させる
			if( pair.ActionLC == 18544)
			{
				//閾値超えチェック
				//該当データ存在しているかチェック

				//超えた月　状態確定
				//超えてない　算定させない
				HOKEN_IF( HOKEN_EXIST( SBL_SEARCH_1_BY_LC_4B( HokenRec , new LogicPair(pair.GroupLC ,18543), 5, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC) ) );
					// The search pairs pair.GroupLC with 18543, so only an 18543 entry from the
					// current group counts toward the valid result.
					SBL_JYOUTAI_KETUSTEI( HokenRec , nSenseiKanrenLC , HokenDefined.HO_YUKOU ) ;
				HOKEN_ELSE();
				  SBL_JYOUTAI_KETUSTEI( HokenRec , nSenseiKanrenLC , HokenDefined.HO_MUKOU ) ;
				HOKEN_END_IF(); //閾値超え
			}
		}
	}
}
