/*
 * Computes logic 5388. The basic inpatient points come from the 5388 item, scaled to 0.9 or 0.8
 * for patients with a 6006 entry depending on ROUJIN_HOKEN_REC or SEIHO_AGE70OVER_REC, and a
 * reduction add-on value is set alongside. The item is output through SANTEI_LOC only while
 * kisanYmd does not exceed the day threshold iWK. Patients under 6 then get the CM_NYUYOU_KYUKYU
 * add, and those aged 6 to 14 get CM_SHOUNI_KYUKYU.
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
	public class SBL5388HP_HKS202406 : SBLBaseHP_HKS202406, ISBLogicHP
	{
		string[] MyLogic = {"0-5388"};
		string[] MyReadPast = {};
		short MySBPhase = HokenDefined.SBPHASE_DEFAULT;

		/// <summary>
		/// Passed with CM_KASAN as the code argument to GETTEN_CODE and KASAN.
		/// </summary>
		private readonly int CM_NYUYOU_KYUKYU = 169; //「入院環保対策未実施減算」(入院栄養管理体制未実施減算)
		private readonly int CM_SHOUNI_KYUKYU = 264; //小児患者に対するかかりつけ体制未整備時・・・・もともと加減あり


		public SBL5388HP_HKS202406()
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
			int nyuin = 0;  //入院基本料はテーブル参照に変更

			int LOCnyuin;
			int tmpLOC;

			int kasan = 0;
			// Day threshold compared with kisanYmd. It starts at 7, becomes 90 minus the clamped
			// id_14 when a 19155 entry is found, and becomes 14 when the sick-kind check further
			// down passes.
			int iWK = 7;
			bool bCal = false;

			//入院栄養経過措置期間か判断
			if (CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), 20220122, HokenDefined.KEISAN_END_DATE))
			{
				tmpLOC = SBL_SEARCH_1_BY_LC(rec, 19155, 6, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC);
				if (HOKEN_EXIST(tmpLOC))
				{
					// id_14 is clamped to 0..90 so iWK stays within 0..90: id_14 40 gives 50, 120
					// gives 0, and -5 gives 90.
					int m = (int)hoken[tmpLOC].id_14;
					if (m < 0) m = 0;
					if (m > 90) m = 90;
					SET_NUM(ref iWK, 90 - m);
					bCal = true;
				}
			}

			// When the 19155 branch did not run, the method returns early unless an 18057 entry
			// exists.
			if (!bCal)					//バイパス
				if (HOKEN_NOT_EXIST(SBL_SEARCH_1_BY_LC(rec,18057, 6)))
					return;

			LOCnyuin = LOCATE_LC(HokenDefined.R_1SHOHOU, 5388); //点数項目から「入院基本料」を検索

      //入院栄養減算対象患者か否か
			tmpLOC = CHECK_LC(HokenDefined.R_1SHOHOU, 6006);
			HOKEN_IF(HOKEN_EXIST(tmpLOC));
      //入院栄養減算対象患者
			  HOKEN_IF(ROUJIN_HOKEN_REC(rec) || SEIHO_AGE70OVER_REC(rec));
        //入院栄養経過措置
			    SET_NUM(ref nyuin , (MASTER_TEN(LOCnyuin) * 0.9));
			  HOKEN_ELSE();
			    SET_NUM(ref nyuin ,(MASTER_TEN(LOCnyuin) * 0.8));
			    SET_NUM(ref kasan , (GETTEN_CODE(HokenDefined.CM_KASAN , CM_NYUYOU_KYUKYU , 0 , (double)HokenDefined.TEN_NYUYOU_KYUKYU())*0.8));  //0.8　初期値をセットしておく
			  HOKEN_END_IF();
			HOKEN_ELSE();
			  SET_NUM(ref nyuin , MASTER_TEN(LOCnyuin));   //患者が当てはまらなければ入院基本料はそのまま
			  SET_NUM(ref kasan , GETTEN_CODE(HokenDefined.CM_KASAN , CM_NYUYOU_KYUKYU , 0 , (double)HokenDefined.TEN_NYUYOU_KYUKYU()));  //初期値をセットしておく
			HOKEN_END_IF();

			// Runs after the 19155 step, so a pass here sets iWK to 14 even when that step had set
			// it.
			HOKEN_IF(COUNT_SICK_KIND(0,8211,0,(int)hoken[rec].comeh_no)>0 && (hoken[rec].id_3_5==1343 || hoken[rec].id_3_5==1635));
			  SET_NUM(ref iWK,14);
			HOKEN_END_IF();

			if (HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec,   6515, 6)))
			{
				// With a 6515 entry, nyuin is replaced by GETTEN_LOC's value for the item and the
				// item's sequence is set to 1.
				SET_NUM(ref nyuin , GETTEN_LOC(LOCnyuin ,1,(float)nyuin));
				SET_HOKEN_SEQ3(LOCnyuin , 1);

			}

			//入院期間算出
			int zaiinYmd,nyuinYmd,kisanYmd;
			COUNT_NYUIN_KIKAN_NISUU(out zaiinYmd , out nyuinYmd , out kisanYmd);
				// With iWK 14, kisanYmd 15 sets LOCnyuin to NOT_EXIST and nothing is output;
				// kisanYmd 14 is still output.
				HOKEN_IF(kisanYmd > iWK );
          SET_NUM(ref LOCnyuin , HokenDefined.NOT_EXIST);
				HOKEN_END_IF();

			//明示してあげないと、特掲項目を算定に行ってしまう為、明示的に出力する
			HOKEN_IF(HOKEN_EXIST(LOCnyuin));
				SANTEI_LOC(5388,LOCnyuin,nyuin,1);

				// Age 14 gets CM_SHOUNI_KYUKYU; age 15 and over get neither add-on.
				HOKEN_IF(NENREI(rec) < 6);    //6歳未満まで
					//入院栄養未実施減算
					KASAN(HokenDefined.CM_KASAN , CM_NYUYOU_KYUKYU  ,kasan);
				HOKEN_ELSE_IF(NENREI(rec) >= 6  && NENREI(rec) < 15);
					KASAN(HokenDefined.CM_KASAN , CM_SHOUNI_KYUKYU, GETTEN_CODE(HokenDefined.CM_KASAN , CM_SHOUNI_KYUKYU , 0 , 0) );
				HOKEN_END_IF();
			HOKEN_END_IF();

		}
	}
}
