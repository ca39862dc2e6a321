/*
 * Computes the inpatient fee for logic 18198. It takes the master points and applies the inpatient
 * reductions in sequence to a working total. It then adds a stay-period addition in one of two
 * bands and books the total with SBL_SANTEI. After that it sets a sequence mark when record 6327
 * exists within a date window. If the cm_Gaihaku check returns false, it runs a long list of
 * optional additions, each of which books its own item. Otherwise the item is set to the invalid
 * state.
 */
using System;
using SBLibrary;
using SBLBase;
using SBLogic;
using SBLogic.SBLizBase;
using System.Windows.Forms;

namespace SBLogic
{
	[System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)]
	[System.Runtime.InteropServices.AutomationProxy(false)]
	public class SBL18198HP_HKS202406 : SBLBaseHP_HKS202406, ISBLogicHP
	{
		#region "SBLogicBase 定型部"
		private string[] MyLogic = new string[] { "0-18198" };
		public override UInt32[] GetLogicsHP() { return ParseMyLogic(MyLogic); }

		/// <summary>
		/// No past records are requested for this logic.
		/// </summary>
		private string[] MyReadPast = new string[] { };
		public override string[] ReadPast() { return MyReadPast; }

		private Int16 MySBPhase = HokenDefined.SBPHASE_DEFAULT;

		public override void Init(object[] oVT)
		{
			base.Init(oVT);
		}

		// ここから下は 編集可能領域　("0" で注釈行を表現）
		public override Int64 ENDDATE() { return base.ENDDATE(); }
		public override Int16 SBPhase() { return MySBPhase; }
		#endregion
		public override void CalcHP(int AlgoHandle, int AlgoRec, int Algologic, int Algo_Hoken_if_buf)
		{
			base.CalcHP(AlgoHandle, AlgoRec, Algologic, Algo_Hoken_if_buf);
		}


		protected override void CalcHP_Core()
		{
			int searchRec = -1;
			int nyuinNisuu1 = 0;
			int nyuinNisuu2 = 0;
			int kikanNisuu = 0;
			// Only kikanNisuu is read later; it selects the stay-period band below.
			COUNT_NYUIN_KIKAN_NISUU(out nyuinNisuu1, out nyuinNisuu2, out kikanNisuu);

			HOKEN_IF(HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 6314, LC.CO, PTID.ZZ, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0)));

			// wTen is the running total that every later reduction and addition modifies, and oTen
			// keeps the master value as the basis for the last reduction.
			int wTen = MASTER_TEN(rec);
			int oTen = wTen;
			SBL_NYUIN_GENGAKU(rec, ref wTen, HokenDefined.TRUE, HokenDefined.TRUE, HokenDefined.FALSE, HokenDefined.FALSE);
			// If the GS flag SBL_NYUIN_GAIHAKU is 1 and the first reduction changed the fee, oTen
			// takes the reduced value. H30_NYUUIN_GENSAN then works from that reduced value and
			// not from the master points.
			HOKEN_IF(HokenDefined.GS.SBL_NYUIN_GAIHAKU == 1 && (oTen != wTen));
			{
				SET_NUM(ref oTen, wTen);
			}
			HOKEN_END_IF();
			// The reductions run in sequence on wTen; the last one is computed from the saved
			// fee in oTen.
			cm_H14TokuteiNyuinGensan(rec, ref wTen);
			// wTen is passed both by ref and by value, so the value argument is a snapshot of the
			// total after cm_H14TokuteiNyuinGensan.
			cm_H14TokuteiNyuinRyouTouGensan(rec, HO_FLAG(), ref wTen, wTen);
			H30_NYUUIN_GENSAN(rec, HO_FLAG(), ref wTen, oTen);

			//特定一般病棟入院医療管理料 Start

			HOKEN_IF(kikanNisuu <= 14);
			{
				int hokenLoc8 = 0;
				// A period of 14 days or less uses column 0 of addition 269. A period of 15 to 30
				// days uses column 1; for example, 20 days lands in the second band. Above 30 days
				// no period addition is made. Within each band the same column index is used for
				// the sequence, the location code and the added points, so they stay consistent.
				SBL_KASAN_AND_SETLOC_STR(HokenDefined.CM_KASAN, 269, 0, ref hokenLoc8, "入院期間加算(特定一般病棟 14日以内)", ref rec);
				SET_HOKEN_SEQ(hokenLoc8, 0);
				SETDENCD_LOC(hokenLoc8, 0);
				ADD(ref wTen, GETTEN_CODE(HokenDefined.CM_KASAN, 269, 0));
			}
			HOKEN_ELSE_IF(kikanNisuu <= 30);
			{
				int hokenLoc8 = 0;
				SBL_KASAN_AND_SETLOC_STR(HokenDefined.CM_KASAN, 269, 0, ref hokenLoc8, "入院期間加算(特定一般病棟 15日-30日)", ref rec);
				SET_HOKEN_SEQ(hokenLoc8, 1);
				SETDENCD_LOC(hokenLoc8, 1);
				ADD(ref wTen, GETTEN_CODE(HokenDefined.CM_KASAN, 269, 1));
			}
			HOKEN_END_IF();
			//特定一般病棟入院医療管理料 End

			SET_ALGO_HOKEN_LOC(GET_HOKEN_REC(rec));

			// The booked amount is wTen after all the reductions and the period addition.
			SBL_SANTEI(rec, rec, logic, wTen);
			searchRec = SBL_SEARCH_1_BY_LC(rec, 6327, LC.SI, PTID.ZZ, 0, 0, 0, 0, 0, 0, 0, 0);
			// The sequence mark 21 applies only when the calculation date falls in the range
			// bounded by H2404_START_DATE and H2604_START_DATE, and only if record 6327 was found.
			HOKEN_IF(CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), HokenDefined.H2404_START_DATE, HokenDefined.H2604_START_DATE));
			{
				HOKEN_IF(HOKEN_EXIST(searchRec));
				{
					SET_HOKEN_SEQ3(rec, 21);
				}
				HOKEN_END_IF();
			}
			HOKEN_END_IF();

			// cm_Gaihaku receives the final wTen. When it returns false, each of the following
			// calls books its own addition under the same record and logic.
			HOKEN_IF(!cm_Gaihaku(rec, logic, HO_FLAG(), wTen));
			{
				cm_NyuinJiIgakuKanri_Kasan(rec, logic, HO_FLAG());
				cm_ZaitakuKanjyaOukyu_Kasan(rec, logic, HO_FLAG());
				cm_ShinRyouroku_Kasan(rec, logic, HO_FLAG());
				cm_NyuYouji_Youji_Kasan(rec, logic, HO_FLAG(), HokenDefined.BYOINNYUIN_KASAN);
				cm_NanByou_NiruiKansen_Kasan(rec, logic, HO_FLAG());
				cm_ChouJyuushou_JyunChouJyushou_Kasan(rec, logic, HO_FLAG(), false);
				cm_KangoHaichi_Kasan(rec, logic, HO_FLAG(), 0);
				cm_KangoHojyo_Kasan(rec, logic, HO_FLAG(), 0);
				cm_RyouyouKankyo_Kasan(rec, logic, HO_FLAG());
				cm_HIVKansenSha_Kasan(rec, logic, HO_FLAG());
				cm_JyuuShouSha_Kasan(rec, logic, HO_FLAG());
				cm_MukinChiryouShitsu_Kasan(rec, logic, HO_FLAG());
				cm_HouShaSenChiryouByoushitsu_Kasan(rec, logic, HO_FLAG());
				cm_ShouniRyouyouKankyoTokubetu_Kasan(rec, logic, HO_FLAG());
				cm_KanwakeaShinryou_Kasan(rec, logic, HO_FLAG());
				cm_RinShouKenshuu_Kasan(rec, logic, HO_FLAG());
				cm_Ritou_Kasan(rec, logic, HO_FLAG());            //離島等連携総合医療管理加算
				cm_GanShinryoRenkeiKyotenByoin_kasan(rec, logic, HO_FLAG());
				cm_IryouAnzzenTaisakuJisshi_kasan(rec, logic, HO_FLAG());
				cm_JyokusouHiRiskKanjaCare_kasan(rec, logic, HO_FLAG());
				cm_HiRiskBunbenKanri_kasan(rec, logic, HO_FLAG());
				cm_ChouKyuseikiNousocchuu_Kasan(rec, logic, HO_FLAG());
				cm_NinsanpuKinkyuHansoNyuin_Kasan(rec, logic, HO_FLAG());
				cm_IshiJimuSagyouHojoTaisei_Kasan(rec, logic, HO_FLAG());
				cm_NiruiKansenshouKanjaRyouyou_Kasan(rec, logic, HO_FLAG());
				cm_HiRiskNihshinKanri_Kasan(rec, logic, HO_FLAG());
				//4/2022
				cm_KoukiSougouHyouka_Kasan(rec, logic, HO_FLAG());
				//4/2024
				cm_KyoudoKoudouShougai_Kasan(rec, logic, HO_FLAG());
				//4/2024
				cm_JyuudoAlcholIzonshou_Kasan(rec, logic, HO_FLAG());
				//4/2024
				cm_SesshokuShougai_Kasan(rec, logic, HO_FLAG());
				//4/2024
				cm_KyukyuHansouShoukai_Kasan(rec, logic, HO_FLAG());
				//4/2024
				cm_KokyuuCareTeam_Kasan(rec, logic, HO_FLAG());
				//2/2023
				cm_KouhatsuShiyouTaisei_Kasan202304(rec, logic, HO_FLAG());
				//4/2023
				cm_NiruiKansenshouKanjaRyouyou_Kasan_new(rec, logic, HO_FLAG());

			}
			HOKEN_END_IF();
			HOKEN_ELSE();
			{
				SBL_JYOUTAI_KETUSTEI(rec, logic, HokenDefined.HO_MUKOU);
			}
			HOKEN_END_IF();
		}
	}
}
