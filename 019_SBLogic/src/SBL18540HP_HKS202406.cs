/*
 * Decides whether logic 18540 is valid from the patient's age alone. Records with age_year 0 and
 * age_day under 91 are marked HO_YUKOU, and all others are marked HO_MUKOU.
 */
using System.Runtime.InteropServices;

using SBLBase;
using SBLCode;
using SailBoatLib;

namespace SBLogic
{
	//共通ロジック...これを継承し･･･
	[ClassInterface(ClassInterfaceType.None)]
	[AutomationProxy(false)]
	public class SBL18540HP_HKS202406 : SBLBaseHP_HKS202406, ISBLogicHP
	{
		string[] MyLogic = {"0-18540"};
		string[] MyReadPast = {};
		short MySBPhase = HokenDefined.SBPHASE_DEFAULT;

		public SBL18540HP_HKS202406()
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
			// Both parts must hold. Age 0 years 100 days fails the day test and is marked invalid.
			// The && means age_day is compared only when age_year is 0, so a one-year-old with
			// age_day 10 is also invalid.
			HOKEN_IF(hoken[rec].age_year==0 && hoken[rec].age_day <  91); //生後91日未満
				SBL_JYOUTAI_KETUSTEI(rec , logic , HokenDefined.HO_YUKOU);
			HOKEN_ELSE();
				SBL_JYOUTAI_KETUSTEI(rec , logic , HokenDefined.HO_MUKOU);
			HOKEN_END_IF();
		}
	}
}
