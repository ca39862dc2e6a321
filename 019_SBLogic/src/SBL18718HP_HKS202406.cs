/*
 * Declares one logic string and a default phase, then sets the current record's state from its
 * parent record: HO_YUKOU when the parent's id_11 is at least 12.0, HO_MUKOU when it is lower.
 */
using SBLBase;
using iAR2;

namespace SBLogic {
	public class SBL18718HP_HKS202406 : SBLBaseHP_HKS202406, ISBLogicHP {	
		private string[] MyLogic = { "0-18718" };
		private string[] MyReadPast = {};
		private short MySBPhase = HokenDefined.SBPHASE_DEFAULT;
		public override short SBPhase() {
			return MySBPhase;
		}
		public override uint[] GetLogicsHP() {
			return(ParseMyLogic(MyLogic));
		}
		public override string[] ReadPast() {
			return MyReadPast;
		}
		
		protected override void CalcHP_Core() {
			int Arec = REC();
			uint Algologic = GetChildLogic();
			int OyaRec = OYA_REC(Arec);
			// Without a parent record, no state is set at all.
			if(HOKEN_EXIST(OyaRec)) {
				if(hoken[OyaRec].id_11 >= 12.0f) {
					SBL_JYOUTAI_KETUSTEI(Arec, Algologic, HO_YUKOU);
				} else {
					SBL_JYOUTAI_KETUSTEI(Arec, Algologic, HO_MUKOU);
				}
			}
		} 
	}
}
