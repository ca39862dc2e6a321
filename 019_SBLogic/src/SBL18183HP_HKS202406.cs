/*
 * Computes the entry for logic 18183. It starts from the record's master points and runs them
 * through the inpatient reduction helpers, then records the result with SBL_SANTEI_CK. After that
 * it attaches a fixed series of add-on helpers, two of which are called only inside a block
 * conditioned on cm_Gaihaku returning false. The other overrides return this class's fields or
 * forward to the base class.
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
	public class SBL18183HP_HKS202406 : SBLBaseHP_HKS202406, ISBLogicHP
	{
		/// <summary>
		/// Logic codes this class answers for; GetLogicsHP turns them into numbers through
		/// ParseMyLogic.
		/// </summary>
		string[] MyLogic = {"0-18183"};
		string[] MyReadPast = {"18183,日,0,1,18183,0,0,0,1"}; //コードで追加している加算は過去算定を読まない!!の是正
		short MySBPhase = HokenDefined.SBPHASE_DEFAULT;

		public SBL18183HP_HKS202406()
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
			// a carries the points as they are reduced step by step; b keeps a reference copy that
			// the outing check and H30_NYUUIN_GENSAN compare against.
			int a=0;
			int b=0;

			//入院基本料は点数大だが･･中にはいってる金額は加算されている（ネックは1･3食事で残りは引く）
			a = MASTER_TEN(rec);
			b = a;

		SBL_NYUIN_GENGAKU(rec,ref a ,HokenDefined.TRUE,HokenDefined.TRUE,HokenDefined.FALSE,HokenDefined.FALSE);
		// HOKEN_IF and HOKEN_END_IF are ordinary calls, so C# runs SET_NUM regardless; b is
		// changed through SET_NUM rather than by assignment, since a plain assignment here would
		// not be governed by the condition.
		HOKEN_IF(HokenDefined.GS.SBL_NYUIN_GAIHAKU == 1 && !(b == a)); //外泊全日の医学管理料対応（今回は14419が来た時）
			SET_NUM(ref b , a);
		HOKEN_END_IF();

			cm_H14TokuteiNyuinGensan(rec,ref a);    //入院基本料減算対応(当月14日以内にＸ線透視診断料,冠動脈造影法等の項目を算定したケースがあるか?)
			cm_H14TokuteiNyuinRyouTouGensan(rec,HO_FLAG(),ref a, a); //退院月14日特定項目等の減算処理
			H30_NYUUIN_GENSAN(rec , HO_FLAG() , ref a , b);
			// Sets the calculation's insurance location to the record of rec before SBL_SANTEI_CK
			// records a; the block at the end re-aligns rec when HOKEN_LOC no longer matches.
			SET_ALGO_HOKEN_LOC(GET_HOKEN_REC(rec));

			//ROSAPI側の送点項目を健保側に移行した
			SBL_SANTEI_CK(rec, 4, 0, 0, 0, 0, 1, logic, (float)a); //普通の点数項目だと引っ張っていくので･･工夫していかないといけない

			//in Algo_Ope_401_HP.cpp の方でH28/04/01施行の改正でH26/04/01の加算国保は自動算定加算をなくそうとしたが、
			//4098は自動算定として特別加算セットが必要　　普通何もセットしなければ5388含めロスカ算定項目は付かないとしてるが
			//特別加算セットするものには付かないとしているようだ
			int tmpLOC = SBL_SEARCH_1_BY_LC(rec,6327, 5);  //予防接種チェック
			// Both conditions govern SET_HOKEN_SEQ3: the calculation date must be in the
			// H2404_START_DATE–H2604_START_DATE range and the search must have found an entry at
			// tmpLOC.
			HOKEN_IF (CHECK_KEISAN_HANNI(GET_KEISAN_DATE() ,HokenDefined.H2404_START_DATE , HokenDefined.H2604_START_DATE )); //適用が平成24/4～平成26/4
				HOKEN_IF(HOKEN_EXIST(tmpLOC));
					SET_HOKEN_SEQ3(rec , 21);
				HOKEN_END_IF();
			HOKEN_END_IF();

			cm_KyoudoKoudouShougai_Kasan( rec, logic, HO_FLAG());     // 強度行動障害入院医療管理加算
			cm_SesshokuShougai_Kasan( rec, logic, HO_FLAG()); //摂食障がい入院医療管理加算	  //6.0で追加
			cm_IryouAnzzenTaisakuJisshi_kasan( rec, logic, HO_FLAG()); //医療安全対策加算　（基本料から加算に変更）
			cm_JyokusouHiRiskKanjaCare_kasan(rec, logic, HO_FLAG());    //褥瘡ハイリスク患者ケア
			cm_KyukyuHansouUkeire_Kasan(rec, logic, HO_FLAG());					//➁　救急医療管理加算（救急医療受入体制加算）
			cm_NiruiKansenshouKanjaRyouyou_Kasan_new(rec , logic, HO_FLAG()); //二類感染症感染症病棟入院医療管理加算

			//外泊
			HOKEN_IF(!cm_Gaihaku(rec , logic , HO_FLAG() , a));
				cm_RinShouKenshuu_Kasan(rec ,logic, HO_FLAG()); //臨床研修加算
				cm_Ritou_Kasan(rec ,logic, HO_FLAG()); //離島加算
			HOKEN_END_IF();

			// When the current insurance location no longer matches rec's record, the algorithm
			// record is moved to SRCH_HOKEN_LOC(rec) and rec is re-read from REC(), so the field
			// holds the new position once this method returns.
			if (HOKEN_LOC() != GET_HOKEN_REC(rec))
			{
				SET_ALGO_REC(SRCH_HOKEN_LOC(rec));
				rec = REC();
			}
		}
	}
}
