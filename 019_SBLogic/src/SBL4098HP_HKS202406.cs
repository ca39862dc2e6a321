/*
 * Computes logics 4098, 4720 and 18043 for patients under an age limit of 15. The limit rises to
 * 20 when the calculation date is from H2804_START_DATE onward and a 19071 entry exists. Under the
 * limit, the master points go through the inpatient reduction helpers and SBL_SANTEI_CK, then
 * add-ons are attached; some are called only inside a block conditioned on cm_Gaihaku returning
 * false, and some only for particular logic codes. At or above the limit the logic is marked
 * HO_MUKOU instead.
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
	public class SBL4098HP_HKS202406 : SBLBaseHP_HKS202406, ISBLogicHP
	{
		string[] MyLogic = {"0-4098","0-4720","0-18043"};
		string[] MyReadPast = {};
		short MySBPhase = HokenDefined.SBPHASE_DEFAULT;

		public SBL4098HP_HKS202406()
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
			int a=0;
			int b=0;

			int h2804StartDateLoc = 0;

			int tmpLOC;

			// Default limit; SET_NUM below may raise it to 20 before the age test reads it.
			int ageLimit = 15;     //年齢上限15歳

			// This date check is plain C#, so the 19071 search runs only inside the range; the
			// inner HOKEN_IF then governs the raise.
			if (CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), HokenDefined.H2804_START_DATE, HokenDefined.KEISAN_END_DATE))
			{
				//年齢上限20歳フラグチェック
				h2804StartDateLoc = SBL_SEARCH_1_BY_LC(rec, 19071, 6, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC);
				HOKEN_IF(HOKEN_EXIST(h2804StartDateLoc));
				SET_NUM(ref ageLimit , 20);    //年齢上限20歳
				HOKEN_END_IF();
			}

			// Everything down to HOKEN_ELSE is the under-limit path. Age 17 with the 19071 entry
			// is under 20 and is computed; without the entry, 17 is not under 15 and goes to
			// HOKEN_ELSE.
			HOKEN_IF(hoken[rec].NENREI() < ageLimit); //上限年齢未満なら

			//入院時医学管理料　＋　入院時食事療養費　＋　入院時生活療養費　の項目から入院基本料を分離した
      //入院基本料（元）
			a = hoken[rec].MASTER_TEN();
			//入院基本料（後）= (入院基本料）-加算計　(3区分の合計) あとで工作している
			b = a;

		  SBL_NYUIN_GENGAKU(rec,ref a ,HokenDefined.TRUE,HokenDefined.TRUE,HokenDefined.FALSE,HokenDefined.FALSE);   //入院基本料は点数大だが･･中にはいってる金額は加算されている（ネックは1･3食事で残りは引く）

			HOKEN_IF(HokenDefined.GS.SBL_NYUIN_GAIHAKU == 1 && !(b == a)); //外泊全日の医学管理料対応（今回は14419が来た時）
			  SET_NUM(ref b , a);
			HOKEN_END_IF();

		  cm_H14TokuteiNyuinGensan(rec,ref a);    //入院基本料減算対応(当月14日以内にＸ線透視診断料,冠動脈造影法等の項目を算定したケースがあるか?)
      // Unlike the previous call, the last argument is the unreduced master points re-read from
      // the record, not a or b.
      cm_H14TokuteiNyuinRyouTouGensan(rec,HO_FLAG(),ref a, hoken[rec].MASTER_TEN()); //退院月14日特定項目等の減算処理

			//ROSAPI側の送点項目を健保側に移行した
			SBL_SANTEI_CK(rec, 4, 0, 0, 0, 0, 1, logic, (float)a); //普通の点数項目だと引っ張っていくので･･工夫していかないといけない

			//in Algo_Ope_401_HP.cpp の方でH28/04/01施行の改正でH26/04/01の加算国保は自動算定加算をなくそうとしたが、
			//4098は自動算定として特別加算セットが必要　　普通何もセットしなければ5388含めロスカ算定項目は付かないとしてるが
			//特別加算セットするものには付かないとしているようだ
			tmpLOC = SBL_SEARCH_1_BY_LC(rec,6327, 5);  //予防接種チェック
			HOKEN_IF (CHECK_KEISAN_HANNI(GET_KEISAN_DATE() ,HokenDefined.H2404_START_DATE , HokenDefined.H2604_START_DATE )); //適用が平成24/4～平成26/4
			HOKEN_IF(HOKEN_EXIST(tmpLOC));
			SET_HOKEN_SEQ3(rec , 21);
			HOKEN_END_IF();
			HOKEN_END_IF();

			//有現入院をやめて入院基本料から減算なくなったので…新たに追加する仕組み
			HOKEN_IF(!cm_Gaihaku(rec , logic , HO_FLAG() , b));

			  // These calls lie inside the cm_Gaihaku block. That block receives b, which holds
			  // the value after the outing adjustment but before the H14 reductions.
			  cm_ChouJyuushou_JyunChouJyushou_Kasan(rec, logic, HO_FLAG()); //（16113追加）2才以上乳幼児加算・3才以上乳幼児加算
        cm_ShouniRyouyouKankyoTokubetu_Kasan( rec, logic, HO_FLAG()); //小児療養環境特別加算
			  // From H2204_START_DATE onward the helper is reached only for logic 18043; before
			  // that, only for 4098. Neither branch selects 4720.
			  HOKEN_IF( CHECK_KEISAN_HANNI(GET_KEISAN_DATE() ,HokenDefined.H2204_START_DATE , HokenDefined.KEISAN_END_DATE ) ); //平成22/4以降
			    HOKEN_IF( logic == 18043 );
			      cm_JidouShisyunkiSeisinka_Kasan( rec, logic, HO_FLAG()); //自動算定指導管理(16727依存)
			    HOKEN_END_IF();
			  HOKEN_ELSE();
			    HOKEN_IF( logic == 4098 );
			      cm_JidouShisyunkiSeisinka_Kasan( rec, logic, HO_FLAG()); //自動算定指導管理(16727依存)
			    HOKEN_END_IF();
			  HOKEN_END_IF();

        //H30　入院基本料から入院時医学管理料へ工(栄養,院内感染,薬剤管理など)
        cm_RinShouKenshuu_Kasan(rec ,logic, HO_FLAG()); //臨床研修加算
        cm_Ritou_Kasan(rec ,logic, HO_FLAG()); //離島加算
			HOKEN_END_IF();

  	  	// These add-ons come after the outing block closes, so they are governed by the age test
  	  	// but not by cm_Gaihaku.
  	  	cm_EiyouKanriJisshi_kasan( rec, logic, HO_FLAG()); //栄養管理実施加算（基本料から加算に変更）
  	  	cm_IryouAnzzenTaisakuJisshi_kasan( rec, logic, HO_FLAG()); //医療安全対策加算　（基本料から加算に変更）
  	  	cm_JyokusouKanjaKanri_kasan( rec, logic, HO_FLAG()); //褥瘡患者管理加算	(16614、18196)を基本料からいただく
  	  	cm_JyokusouHiRiskKanjaCare_kasan(rec, logic, HO_FLAG());    //褥瘡ハイリスク患者ケア
  	  	cm_ChouKyuseikiNousocchuu_Kasan( rec, logic, HO_FLAG());  //頭部外傷等の急性期意識障害(20201)
  	  	cm_IshiJimuSagyouHojoTaisei_Kasan( rec, logic, HO_FLAG()); //医師事務作業補助体制（産科　一般　特定機能要件）
			cm_KyukyuHansouShoukai_Kasan(rec, logic, HO_FLAG());		//医療機関連携加算

		// The emergency add-on is limited to 4098 and 18043, leaving 4720 out; the next block
		// narrows two more add-ons to 18043 alone.
		HOKEN_IF(logic == 4098 || logic == 18043);  //　外来がつく子供へ行くを防ぐため･･'
		cm_KyukyuHansouUkeire_Kasan(rec, logic, HO_FLAG());          //➁　救急医療管理加算（救急医療受入体制加算）

		HOKEN_END_IF();
  	  	HOKEN_IF(logic == 18043);  //　外来がつく子供へ行くを防ぐため･･'
			cm_KyoudoKoudouShougai_Kasan( rec, logic, HO_FLAG());     // 強度行動障害入院医療管理加算
			cm_SesshokuShougai_Kasan( rec, logic, HO_FLAG()); //摂食障がい入院医療管理加算	  //6.0で追加
			HOKEN_END_IF();

			//5.1　従来の２類感染症患者入院診療加算（①地方厚生（支）局長への届出、②二類感染症患者入院診療加算の算定）に加え、新たに
			//（①地方厚生（支）局長への届出、②院内感染対策の基準を満たしていない病院は-5点減算の判断に入る
			cm_NiruiKansenshouKanjaRyouyou_Kasan_new(rec , logic, HO_FLAG());
      HOKEN_ELSE();  //上限年齢以上は加算できない後始末
			//上限年齢以上は健保側で計算しない為、健保側での計算結果を保持する。
			SBL_JYOUTAI_KETUSTEI(rec , logic , HokenDefined.HO_MUKOU);
      HOKEN_END_IF();
		}
	}
}
