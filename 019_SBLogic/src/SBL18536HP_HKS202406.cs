/*
 * For logic 18536, searches for a logic 5907 entry, passing 95 as both range arguments. When one
 * is found, an admission-start record gets sequence 1; any other record has the child logic from
 * GetChildLogic marked HO_MUKOU. Without a match nothing is changed.
 */
using SBLBase;
using SBLCode;
using SailBoatLib;

namespace SBLogic
{
	//共通ロジック...これを継承し･･･
	public class SBL18536HP_HKS202406 : SBLBaseHP_HKS202406, ISBLogicHP
	{
		string[] MyLogic = {"0-18536"};
		string[] MyReadPast = {};
		short MySBPhase = HokenDefined.SBPHASE_DEFAULT;

		public SBL18536HP_HKS202406()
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
			int thisRec = REC();

			// 共通処理呼び出し...もしくは簡易な同等処理...
			uint nSenseiKanrenLC = GetChildLogic();


			if (HOKEN_EXIST(SBL_SEARCH_1_BY_LC(thisRec, 5907, 6, 0, 0, 0, 0, 0, 0, 0, 95, 95))) //「95歳」
			{
				if (IS_NYUIN_KAISHI(thisRec))
					SET_HOKEN_SEQ3(thisRec, 1);
				else
					SBL_JYOUTAI_KETUSTEI(thisRec, nSenseiKanrenLC, HokenDefined.HO_MUKOU);
			}
		}
	}
}
