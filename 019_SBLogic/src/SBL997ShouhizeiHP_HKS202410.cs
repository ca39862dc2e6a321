/*
 * Computes the consumption-tax addition line for a visit's charges and posts it once per
 * qualifying group of records. The rate comes from the native drsutil.dll lookup keyed by the
 * record's comeh number, with the base-class rate as a fallback. CalcHP_Core first decides which
 * of three tax codes applies: reduced (16738 present), selected (IsSenteiRyoyoTotal), or the
 * default. It then sets taishoflg only on the last matching record of its group. Finally it sums
 * the visit and prescription amounts, applies the rate and rounding mode, and adds or updates the
 * line. GetKyouseiSanteiLoc can override the stored amount with a fixed value.
 */
using System;
using System.Runtime.InteropServices;
using SBLBase;
using SBLDRS;
using SBLHH;
using SBLogic.newHP;
using SBLogic;
using System.Text;

namespace SBLogic
{
	[AutomationProxy(false), ClassInterface(ClassInterfaceType.None)]
	public class SBL997ShouhizeiHP_HKS202410 : SBLBaseHP_HKS202406, ISBLogicHP
	{
#region 星取表から取得

		/// <summary>
		/// The first argument is 0 for the default rate and 1 for the reduced rate. The rate is
		/// returned as text in retStr, and "-1" means the table has no entry.
		/// </summary>
		[DllImport("drsutil.dll")]
		static extern int GetShouhizeiRateByCvisit(uint n, uint comeh, StringBuilder retStr, int size);

#endregion

		/// <summary>
		/// These are the logic codes this class handles, parsed by GetLogicsHP. CalcHP_Core
		/// branches specifically on 991 and 997.
		/// </summary>
		string[] MyLogic = { "0-997", "0-984", "0-989", "0-991" };
		string[] MyReadPast = { };
		short MySBPhase = HokenDefined.SBPHASE_SHOUHIZEI;
		readonly int NCODE_KEIGEN = 357;		// 始めて経過措置用点数　軽減
		readonly int NCODE_SENTEI = 383;		// 始めて経過措置用点数　選定

		public SBL997ShouhizeiHP_HKS202410()
			: base()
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

		public override Int64 STARTDATE()
		{
			return STARTDATE_202410;
		}

		public override Int64 ENDDATE()
		{
			return base.ENDDATE();
		}

		public override Int16 SBPhase()
		{
			return MySBPhase;
		}

		public override void CalcHP(int AlgoHandle, int AlgoRec, int Algologic, int Algo_Hoken_if_buf)
		{
			base.CalcHP(AlgoHandle, AlgoRec, Algologic, Algo_Hoken_if_buf);
		}
		
		protected override void CalcHP_Core()
		{
			int tes;
			int loc2; int st; int lp1_ctr; int lp2_ctr; int lp3_ctr; int lp4_ctr; int lp5_ctr; int lp6_ctr;
			float lp1_val; float lp2_val; float lp6_val; float lp7_val; float lp8_val; float lp9_val;
			bool taishoflg = false;
			Decimal zei = 0;
			Decimal ritu = 0;
			int ritu_si = 0;
			CHokenPtr hoken = new CHokenPtr();

			// Logic 991 proceeds only when HOKEN_HOUBETSU_IsJihi is nonzero and no 6161 record is
			// found.
			if (logic == 991) {
				if (base.HOKEN_HOUBETSU_IsJihi(rec) == 0) {
					return;
				}
				if (HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 6161, 5, 0, 0, 0, 0, 0, 0, 0, 0, 0))) {
					return;
				}
			}

			if (hoken[rec].id_9 == (long)SBLBase.HokenDefined.CM_KASAN) {
				if ((hoken[rec].id_6 == 151) ||
					(hoken[rec].id_6 == NCODE_KEIGEN) ||						// 始めて経過措置用点数　軽減
					(hoken[rec].id_6 == NCODE_SENTEI))							// 始めて経過措置用点数　選定療養
				{
					//  除外：長期療養加算　乳幼児軽減　加算スキップ 
					return;
				}
			}

			// When the record has 6142 and pair.GroupLC is 1, tes is reset to NOT_EXIST. The group
			// is then handled like one without 6142, and taishoflg is set unconditionally.
			tes = CHECK_LC(HokenDefined.R_1REC, 6142U);		// 包括利用の有無 
			HOKEN_EXIST(tes);
			HOKEN_IF(pair.GroupLC == 1);
					SET_NUM(ref tes, HokenDefined.NOT_EXIST);		// 包括カルテ対象
			HOKEN_END_IF();
			Boolean iryokeigen = (CHECK_LC(HokenDefined.R_1REC, 16738) != -1);
			Boolean senteiflg2 = IsSenteiRyoyoTotal(rec);
			
			int cCvis_ID = HokenDefined.CM_KOWAKE_SHOUHIZEI; 

			// The buffer holds 64 characters, but the native call is told 16, so the rate text
			// must fit in 16.
			StringBuilder shouritu = new StringBuilder(64);
			GetShouhizeiRateByCvisit(0, hoken[rec].comeh_no, shouritu, 16);

			float ckshouritu = 0;

			if (shouritu.ToString() == "-1") {				// 星取表に登録がなかった場合は、既存処理とする
				ckshouritu = GET_SHOUHIZEI_RITU(rec);
				// Clearing this means the reduced branch is never taken without a table rate, so
				// cCvis_ID cannot become NCODE_KEIGEN from the fallback.
				iryokeigen = false;
			}

			if (iryokeigen) {
				HOKEN_IF(HOKEN_EXIST(tes));		// 包括カルテ対象
					loc2 = LOCATE_LC(HokenDefined.R_AFTER | HokenDefined.R_ORG_SHOHOU, 16738);
					if (HO_FLAG() && HOKEN_EXIST(loc2))
					{
						// The loop walks forward through later 16738 records from the same
						// prescription. It skips those whose hdl_shouhizei is 1 or 49 and stops at
						// the first other one. taishoflg is then set only if no such record exists
						// or its comeh number differs. As a result, only the last record of a
						// comeh group triggers the calculation.
						while (HOKEN_EXIST(loc2)) {
							if (hoken[loc2].status.hdl_shouhizei != 1 && hoken[loc2].status.hdl_shouhizei != 49) {
								break;
							}
							loc2 = LOCATE_LC_FROM_LOC(HokenDefined.R_AFTER | HokenDefined.R_ORG_SHOHOU, loc2, 16738);
						}
					}

					HOKEN_IF(HOKEN_NOT_EXIST(loc2));										// 未存在
						SET_NUM(ref taishoflg, true);
					HOKEN_ELSE_IF(HOK_COMEH_NO(rec) != HOK_COMEH_NO(loc2));			// 診療識別不一致
						SET_NUM(ref taishoflg, true);
					HOKEN_END_IF();
				HOKEN_ELSE();
					SET_NUM(ref taishoflg, true);
				HOKEN_END_IF();

				cCvis_ID = NCODE_KEIGEN;
				GetShouhizeiRateByCvisit(1, hoken[rec].comeh_no, shouritu, 16);
			}
			else {
				if (senteiflg2)
					cCvis_ID = NCODE_SENTEI;

				HOKEN_IF(HOKEN_EXIST(tes));														// 包括カルテ対象
					HOKEN_IF(CHECK_LAST_SHOHOU(rec, HokenDefined.R_1RAIIN));
						SET_NUM(ref taishoflg, true);
					HOKEN_END_IF();

					HOKEN_IF(logic == 997);
					{
						loc2 = LOCATE_LC(HokenDefined.R_AFTER | HokenDefined.R_ORG_SHOHOU, 997);
						if (HO_FLAG() && HOKEN_EXIST(loc2))
						{
							while (HOKEN_EXIST(loc2))
							{
								// For 997, a later record counts only if its hdl_shouhizei is not
								// 1 or 49, it has no 16738, and its selected status matches this
								// record's. This keeps the default, reduced and selected groups
								// separate.
								if (hoken[loc2].status.hdl_shouhizei != 1 && hoken[loc2].status.hdl_shouhizei != 49
									&& HOKEN_NOT_EXIST(LOCATE_LC_FROM_LOC(HokenDefined.R_1REC, loc2, 16738)) && senteiflg2 == IsSenteiRyoyoTotal(loc2))
								{
									break;
								}
								loc2 = LOCATE_LC_FROM_LOC(HokenDefined.R_AFTER | HokenDefined.R_ORG_SHOHOU, loc2, 997);
							}
						}

						HOKEN_IF(HOKEN_NOT_EXIST(loc2));										// 未存在
								SET_NUM(ref taishoflg, true);
						HOKEN_ELSE_IF(HOK_COMEH_NO(rec) != HOK_COMEH_NO(loc2));					// 診療識別不一致
								SET_NUM(ref taishoflg, true);
						HOKEN_END_IF();
					}
					HOKEN_END_IF();
				HOKEN_ELSE();
					SET_NUM(ref taishoflg, true);
				HOKEN_END_IF();
			}

			HOKEN_IF(HokenDefined.GS.SHOUHIZEI_KEISAN);
				HOKEN_IF(taishoflg);
					// Field 15 is summed over the visit (lp1, lp2, lp6 values) and over the
					// prescription (lp7, lp8, lp9 values), for all codes, 16738 and 16464. Records
					// flagged by R_MUKOU_MUSHI_REC are included.
					COUNT_SUM_LC(HokenDefined.R_1RAIIN | HokenDefined.R_MUKOU_MUSHI_REC, new uint[] { HokenDefined.LC_ALL_CHECK, 0 }, 15, out lp1_ctr, out lp1_val);
					COUNT_SUM_LC(HokenDefined.R_1RAIIN | HokenDefined.R_MUKOU_MUSHI_REC, new uint[] { 16738, 0 }, 15, out lp2_ctr, out lp2_val);
					COUNT_SUM_LC(HokenDefined.R_1RAIIN | HokenDefined.R_MUKOU_MUSHI_REC, new uint[] { 16464, 0 }, 15, out lp3_ctr, out lp6_val);
					COUNT_SUM_LC(HokenDefined.R_1SHOHOU | HokenDefined.R_MUKOU_MUSHI_REC, new uint[] { HokenDefined.LC_ALL_CHECK, 0 }, 15, out lp4_ctr, out lp7_val);
					COUNT_SUM_LC(HokenDefined.R_1SHOHOU | HokenDefined.R_MUKOU_MUSHI_REC, new uint[] { 16738, 0 }, 15, out lp5_ctr, out lp8_val);
					COUNT_SUM_LC(HokenDefined.R_1SHOHOU | HokenDefined.R_MUKOU_MUSHI_REC, new uint[] { 16464, 0 }, 15, out lp6_ctr, out lp9_val);

					if (iryokeigen) {
						lp1_val = lp2_val;
						lp7_val = lp8_val;
					}
					else if (senteiflg2) {
						lp1_val = lp6_val;
						lp7_val = lp9_val;
					}
					else {
						// The default base excludes the reduced and selected amounts, plus any
						// existing NCODE_SENTEI addition line. That line is searched with argument
						// 5 for the visit and 6 for the prescription, so tax is not charged on
						// those amounts again.
						lp1_val -= (lp2_val + lp6_val);
						lp7_val -= (lp8_val + lp9_val);

						tes = SBL_SEARCH_1_BY_CODE(rec, HokenDefined.CM_KASAN, NCODE_SENTEI, 0, 5, 0, 0, 0, 0, 0, 0, 0, 0, 0);
						if (HOKEN_EXIST(tes)) lp1_val -= hoken[tes].id_sum;
						tes = SBL_SEARCH_1_BY_CODE(rec, HokenDefined.CM_KASAN, NCODE_SENTEI, 0, 6, 0, 0, 0, 0, 0, 0, 0, 0, 0);
						if (HOKEN_EXIST(tes)) lp7_val -= hoken[tes].id_sum;
					}

					if (shouritu.ToString() == "-1") {
						// Worked example for the fallback: a rate of 0.1 becomes 10 after ×100 and
						// rounding, then 10/100 = 0.10. Rounding to an integer first strips float
						// error such as 0.0999999. A table string of "10" also yields 0.10.
						SET_NUM(ref ritu_si, R4SHA5NYU((double)(ckshouritu * 100)));
						SET_NUM(ref ritu, (decimal)ritu_si / 100);
					}
					else {
						ritu = Decimal.Parse(shouritu.ToString()) / 100;
					}

					// The tax is computed from lp1_val only. lp7_val here only decides whether the
					// line is posted.
					HOKEN_IF((lp1_val != 0 && HokenDefined.GB01.GB_JIHI_SHOUHIZEI_UCHI_SOTO == 2) ||
						 lp7_val != 0);														// 処方

						st = GET_SHOUHIZEI_HASUU(rec);
						// 有効桁数　１：切捨て、２：四捨五入、３：切上げ

						SET_NUM(ref zei, (decimal)lp1_val * ritu);							// 消費税

						HOKEN_IF(st == 1);															// 切捨て.
							KASAN_CK_AND_SETLOC(HokenDefined.R_1RAIIN, 1, HokenDefined.CM_KASAN, cCvis_ID, (long)KIRISUTE(zei), ref tes);// 1円未満		
						HOKEN_ELSE_IF(st == 2);														// 四捨五入.
							KASAN_CK_AND_SETLOC(HokenDefined.R_1RAIIN, 1, HokenDefined.CM_KASAN, cCvis_ID, (long)R4SHA5NYU(zei), ref tes);// 1円未満		
						HOKEN_ELSE_IF(st == 3);														// 切上げ			
							KASAN_CK_AND_SETLOC(HokenDefined.R_1RAIIN, 1, HokenDefined.CM_KASAN, cCvis_ID, (long)KIRIAGE(zei), ref tes);	// 1円未満		
						HOKEN_ELSE_IF(st == 4);														// 10円未満 切捨て.
							KASAN_CK_AND_SETLOC(HokenDefined.R_1RAIIN, 1, HokenDefined.CM_KASAN, cCvis_ID, (long)(KIRISUTE(zei / 10) * 10), ref tes);// 10円未満		
						HOKEN_ELSE_IF(st == 5);														// 10円未満 四捨五入.
							KASAN_CK_AND_SETLOC(HokenDefined.R_1RAIIN, 1, HokenDefined.CM_KASAN, cCvis_ID, (long)(R4SHA5NYU(zei / 10) * 10), ref tes);// 10円未満		
						HOKEN_ELSE_IF(st == 6);														// 10円未満 切上げ
							KASAN_CK_AND_SETLOC(HokenDefined.R_1RAIIN, 1, HokenDefined.CM_KASAN, cCvis_ID, (long)(KIRIAGE(zei / 10) * 10), ref tes);// 10円未満		
						HOKEN_END_IF();

						HOKEN_IF(HOKEN_EXIST(tes) && tes >= 0);											
							if (HO_FLAG())															// マスターサーチ成功
							{
								// This marks the addition's id_sum as a money amount rather than
								// points.
								hoken[tes].status.ten_ga_kingaku = 1;

								// When the tax is negative, the sign of the stored id_sum is
								// flipped.
								if (zei < 0)
									hoken[tes].id_sum *= (-1);

								// If a fixed-amount record is found, its id_14 replaces the
								// computed tax.
								loc2 = GetKyouseiSanteiLoc(iryokeigen, tes);
								if (HOKEN_EXIST(loc2))
								{
									Int64 workkingaku = (long)hoken[loc2].id_14;
									hoken[tes].id_sum = workkingaku;
								}
								// The priority key is this logic code followed by the line's
								// logic_code2, with the third slot left at 0.
								uint[] call3 = new uint[3];
								call3[0] = logic;
								call3[1] = hoken[tes].logic_code2;
								SET_PRITY(call3, 3, tes);
								// id_12 of the addition keeps the base amount the tax was computed
								// from.
								hoken[tes].id_12 = lp1_val;
							}
							
							// 自費項目へ
							if ((HOKEN_HOUBETSU_IsShuhoken(tes) != 0 ) || 
								(HOKEN_HOUBETSU_IsKouhi(tes) != 0 ) || 
								(HOKEN_HOUBETSU_IsKenKouhi(tes) != 0 ))
							{
								CHANGE_JIHI(tes);
							}

							SET_NUM(ref loc2, LOCATE_CODE(HokenDefined.R_1SHOHOU, HokenDefined.CM_KASAN, HokenDefined.CM_KOWAKE_SHOUHIZEI));	// 消費税
							// Other default tax lines in the prescription that have a zero sum and
							// were not yet computed get id_12 cleared.
							HOKEN_IF(HOKEN_EXIST(loc2) && tes != loc2 && hoken[loc2].id_sum == 0 && hoken[loc2].status.tensuu_ga_keisansareta == 0);
								if (HO_FLAG())													// マスターサーチ成功
									hoken[loc2].id_12 = 0;										// 消費税リツ(小数点)
							HOKEN_END_IF();

							SET_NUM(ref loc2, LOCATE_CODE(HokenDefined.R_1SHOHOU, HokenDefined.CM_KASAN, NCODE_KEIGEN));			// 始めて経過措置点数　軽減

							HOKEN_IF(HOKEN_EXIST(loc2) && tes != loc2 && hoken[loc2].id_sum == 0 && hoken[loc2].status.tensuu_ga_keisansareta == 0);
								if (HO_FLAG())													// マスターサーチ成功
									hoken[loc2].id_12 = 0;										// 消費税リツ(小数点)
							HOKEN_END_IF();
						HOKEN_END_IF();
					HOKEN_END_IF();
				HOKEN_END_IF();
			HOKEN_END_IF();
		}
		private bool IsSenteiRyoyoTotal(int rec)
		{
			if (HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 16464, 8, 0, 0, 0, 0, 0, 0, 0, 0, 0)))
				return true;

			return false;
		}
		/// <summary>
		/// Among up to 10 19064 records found from loc, the first with id_12 1, 2 or 0 is
		/// remembered for each value. The default branch prefers 1 and the reduced branch prefers
		/// 2. Either falls back to 0, and -1 is returned if none is found.
		/// </summary>
		private int GetKyouseiSanteiLoc(bool Keigen, int loc)
		{
			int cnt = 0;
			int[] locary = new int[10];

			Array locary0 = (Array)locary;

			cnt = SBL_SEARCH_BY_LC(loc, 19064, 6, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0, ref locary0);

			int wkloc_ci = -1;
			int wkloc_c1 = -1;
			int wkloc_c2 = -1;

			for (int ctr = 0; ctr < cnt; ctr++) {

				int alocp = (int)locary0.GetValue(ctr);

				if (hoken[alocp].id_12 == 1) {					// 匿名化区分	1:計算対象
					if (wkloc_c1 == -1) {
						wkloc_c1 = alocp;
					}
				}
				else if (hoken[alocp].id_12 == 2) {				// 匿名化区分	2:外対象
					if (wkloc_c2 == -1) {
						wkloc_c2 = alocp;
					}
				}
				else if (hoken[alocp].id_12 == 0) {				// 匿名化区分	0:非算定(純粋情報登録のみ)
					if (wkloc_ci == -1) {
						wkloc_ci = alocp;
					}
				}
			}

			if (Keigen == false) {
				if (wkloc_c1 != -1) {
					return wkloc_c1;
				}
			}
			else {
				if (wkloc_c2 != -1) {
					return wkloc_c2;
				}
			}

			if (wkloc_ci != -1) {
				return wkloc_ci;
			}

			return -1;
		}
	}
}
