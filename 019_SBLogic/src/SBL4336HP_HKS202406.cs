/*
 * For logic 4336, a patient under 20 with no 16792 entry can get up to two add-ons. In Hoken7Mode
 * a start-date numeric item is created first if none exists. Then, only when no 14427 entry
 * exists, CM_JIDOUSHISHUNKI_KANRI is added when the 6301 and date entries exist and either the
 * time, 3-month and absence checks pass or the patient is under 16. CM_TSUUIN_SEI_JIDOU is added
 * when the date entry falls within 12 months. After each add, HokenRec is re-read from REC() when
 * HO_FLAG() is true.
 */
using System.Runtime.InteropServices;

using SBLBase;
using SBLCode;
using SailBoatLib;

namespace SBLogic
{
	[ClassInterface(ClassInterfaceType.None)]
	[AutomationProxy(false)]
	public class SBL4336HP_HKS202406 : SBLBaseHP_HKS202406 , ISBLogicHP
	{
		string[] MyLogic = {"0-4336"};
		string[] MyReadPast = {"4336,月,3,1,4336,0,0,0,1","4336,月,3,1,14427,0,0,0,1"};
		short MySBPhase = HokenDefined.SBPHASE_DEFAULT;

		public SBL4336HP_HKS202406 ()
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
			int HokenRec = REC();

      // 初回時加算を起動するため、ロジック収集を行う
			//共通処理呼び出し...もしくは...
			GetChildLogic();

			int iWk;
			//初回時加算　起動条件のチェック
			int shohoTen = SBL_SEARCH_1_BY_LC(HokenRec, 16792, 6);   //「小児科点数」
			if ((hoken[HokenRec].NENREI() < 20))
			{
				if (HOKEN_NOT_EXIST(shohoTen))
				{
          //過去の投与日数をチェックする前に、最新の開始日をセットする。

					if (HokenDefined.Hoken7Mode)
					{
						// iWk is reused: first the start-date item location, then the 14427
						// result, and later the literal 3 passed to the CM_KASAN search.
						iWk = SBL_SEARCH_1_BY_CODE(HokenRec, HokenDefined.ID_SUUJI_SHUSHOKU, 0, -1, 6, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC);
						if(HOKEN_NOT_EXIST(iWk))
						{
							// Creates the missing item and returns its location in iWk; the label
							// text is set only if that location exists.
							KASAN_AND_SETLOC(HokenDefined.ID_SUUJI_SHUSHOKU, 0, 0, ref iWk);
							if(HO_FLAG())
								HokenRec = REC(); //加算算定により再作成されている
							if(HOKEN_EXIST(iWk))
								SET_SUUJI_SHUSHOKU(iWk, HokenDefined.TANNI_JIKOKU, "通院・在宅精神療法開始日(初診の日)");
						}
					}
 
					iWk = SBL_SEARCH_1_BY_LC(HokenRec, 14427, 6);   //「過去投与日数」
					if (HOKEN_NOT_EXIST(iWk))
					{
            //小児科点数　なし、日数　なし
						int shochi = SBL_SEARCH_1_BY_LC(HokenRec, 6301, 6, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC); // 患者処置管理指導(小児科) 点数項目を読むのは子供に行くとため･･
						int hizuke = SBL_SEARCH_1_BY_CODE(HokenRec, HokenDefined.ID_SUUJI_SHUSHOKU, 0, -1, 6, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC);
						// KSHD and KASAN_SC stay 0 unless a branch below picks the add-on; the add
						// that follows requires both to be nonzero.
						int KSHD = 0;
						int KASAN_SC = 0;
						if (HOKEN_EXIST(shochi) && HOKEN_EXIST(hizuke))
						{
							iWk = 3;
							int tsuuin = SBL_SEARCH_1_BY_CODE(HokenRec, HokenDefined.CM_KASAN, HokenDefined.CM_JIDOUSHISHUNKI_KANRI, iWk, 2, -3, 0, 0, 208);
							int msTaisaku = SBL_SEARCH_1_BY_LC(HokenRec, 16744, 6);   //「総合的な精神保健・医療・福祉管理(初診病院又は一般診療所が実施した場合を除く)」

							// All four must hold: SHOCHI_JIKAN at least 1, the date entry within 3
							// months, no earlier CM_JIDOUSHISHUNKI_KANRI found by the search, and
							// no 16744 entry. If any fails, a patient under 16 still gets the same
							// add-on: age 15 qualifies, age 17 does not.
							if (hoken[HokenRec].SHOCHI_JIKAN() >= 1 &&  CHECK_KIKANNAI(HokenDefined.R_3MONTH, hizuke) == 1 && HOKEN_NOT_EXIST(tsuuin) && HOKEN_NOT_EXIST(msTaisaku))
							{
								KSHD = HokenDefined.CM_KASAN;
								KASAN_SC = HokenDefined.CM_JIDOUSHISHUNKI_KANRI;
							}
							else if(hoken[HokenRec].NENREI() < 16)
							{
								KSHD = HokenDefined.CM_KASAN;
								KASAN_SC = HokenDefined.CM_JIDOUSHISHUNKI_KANRI;
							}
						}
						int KSHD_hizuke1 = -1;
						if (KSHD != 0 && KASAN_SC != 0)
						{
							SBL_KASAN_EX_AND_SETLOC(KSHD, KASAN_SC, ref HokenRec, ref KSHD_hizuke1);
							if (HO_FLAG())
								HokenRec = REC();
						}

						// The date entry is searched again because HokenRec may have been
						// reassigned by the add above. The 12-month test runs whether or not the
						// first add-on was made.
						hizuke = SBL_SEARCH_1_BY_CODE(HokenRec, HokenDefined.ID_SUUJI_SHUSHOKU, 0, -1, 6, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC);

						if (CHECK_KIKANNAI(HokenDefined.R_12MONTH, hizuke) == 1)
						{
							KSHD = HokenDefined.CM_KASAN;
							KASAN_SC = HokenDefined.CM_TSUUIN_SEI_JIDOU;
							// Reuses the same KSHD_hizuke1 out location as the first add.
							SBL_KASAN_EX_AND_SETLOC(KSHD, KASAN_SC, ref HokenRec, ref KSHD_hizuke1);
							if (HO_FLAG())
								HokenRec = REC();
						}
					}
				}
			}
		}
	}
}
