/*
 * Among the records SBL_SEARCH_BY_LC returns for this logic, picks the one with the highest
 * MASTER_TEN and passes a value for the current record to SBL_SANTEI. The value is 1.5 times its
 * MASTER_TEN, with a changed DENCD, when the current record is that top record and two or more
 * were found (100 gives 150). It is its own MASTER_TEN when it is the only one found, and 0
 * otherwise. The other overrides only forward to the base.
 */
using System;
using System.Runtime.InteropServices;
using SBLBase;
using iAR2;

namespace SBLogic {
	[ClassInterface(ClassInterfaceType.None), AutomationProxy(false)]
	public class SBL18970HP_HKS202406 : SBLBaseHP_HKS202406, ISBLogicHP {
		private string[] MyLogic = { "0-18970" };
		private string[] MyReadPast = {};
		private short MySBPhase = HokenDefined.SBPHASE_DEFAULT;
		public override uint[] GetLogicsHP() {
			return(ParseMyLogic(MyLogic));
		}
		public override string[] ReadPast() {
			return MyReadPast;
		}
		public override void Init(object[] oVT) {
			base.Init(oVT);
		}
		public override long ENDDATE() {
			return(base.ENDDATE());
		}
		public override short SBPhase() {
			return MySBPhase;
		}
		public override void CalcHP(  int AlgoHandle,  int AlgoRec,  int Algologic,  int Algo_Hoken_if_buf ) {
			base.CalcHP(AlgoHandle,AlgoRec,Algologic,Algo_Hoken_if_buf);
		}
    
		protected override void CalcHP_Core() {
			int iVal = 0;
			int _rec;
			System.Array _rec_list = new int[10];
			int _rec_count = SBL_SEARCH_BY_LC(rec,logic,5,0,0,0,0,0,0,0,0,0,ref _rec_list);
			int _rec2 = -1;
			int _rec2_ten = 0;
			for(int _i3=0; _i3<_rec_count; _i3++) {
				_rec = (int)_rec_list.GetValue(_i3);
				// Strict < keeps the first record on ties; when no MASTER_TEN exceeds 0, _rec2
				// stays -1 and the value is 0.
				if(_rec2_ten < hoken[_rec].MASTER_TEN()) {
					_rec2 = _rec;
					_rec2_ten = hoken[_rec].MASTER_TEN();
				}
			}
			HOKEN_IF( rec == _rec2 );
			HOKEN_IF(_rec_count >= 2);
			SET_NUM(ref iVal, ( hoken[rec].MASTER_TEN() * 1.5));
			SET_HOKEN_KU_DENCD(rec,GETDENCD_LOC(rec,1));
	        HOKEN_ELSE();
			SET_NUM( ref iVal, hoken[rec].MASTER_TEN());
			HOKEN_END_IF();
			HOKEN_ELSE();
			SET_NUM(ref iVal,0);
			HOKEN_END_IF();
			SBL_SANTEI(rec,rec,logic,iVal,1);
		}
	}
}
