/*
 * Walks every record up to the count from MI_SBL_GET_RANGE. For each ordinary record (id_hogai 0,
 * positive seq, HO_MUKOU bit clear), it replaces a stored positive id_sum with the GETTEN_CODE
 * points when they differ. It then rewrites the sequence from the record's own seq.
 */
using SBLBase;
using SBLCode;
using SailBoatLib;


namespace SBLogic
{
	//共通ロジック...これを継承し･･･
	public class SBL18554HP : SBLBaseHP , ISBLogicHP
	{
		string[] MyLogic = {"0-18554"};
		string[] MyReadPast = {};
		short MySBPhase = HokenDefined.SBPHASE_DEFAULT;

		public SBL18554HP()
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
			int HokenRec = REC();

			for (int i = 0; i < HokenDefined.SBLF.MI_SBL_GET_RANGE(PHALGO_STRUCT()); i++)
			{
				//通常の保険の場合のみ
				if(hoken[i].id_hogai == 0 && hoken[i].seq>0 && (CK_HOKEN_REC_STATUS(i) & HokenDefined.HO_MUKOU) == 0)
				{
					float ten = GETTEN_CODE(SHOCHI_ID3(i),SHOCHI_NCODE(i),SHOCHI_SEQ(i),0);
					// A lookup of zero or less, or an id_sum of 0, leaves the stored value alone;
					// with ten 120 and id_sum 100, id_sum becomes 120.
					if (ten > 0 &&
						hoken[i].id_sum>0 && hoken[i].id_sum != ten)
					{
						//点数が違うので修正
						hoken[i].id_sum = (long)ten;
					}
					SET_HOKEN_SEQ3(i , (int)hoken[i].seq ) ; //SEQ判定が親die用のseq を信じてくれていないため･･保険の値を上書き
				}
			}
		}
	}
}
