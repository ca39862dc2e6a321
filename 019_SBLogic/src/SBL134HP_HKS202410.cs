/*
 * Prices drug totals for one order record under logic codes 134, 135, 137, 139, 140, 144, 145.
 * CalcHP_Core first sums the record's drug points. It then picks a branch by the parent record's
 * ID3 category. Each branch either writes a total record for that category or calls SBL_SANTEI
 * directly. For oral and external drugs it also applies narcotic add-ons, a multi-drug or
 * long-term reduction rate and a monthly cap. The HOKEN_IF, HOKEN_ELSE_IF and HOKEN_END_IF calls
 * are ordinary method calls, so plain C# statements between them always run; only blocks guarded
 * by if (HO_FLAG()) depend on the branch state.
 */
using System;
using System.Linq;
using SailBoatLib;
using SBLBase;

namespace SBLogic
{
    public class SBL134HP_HKS202410 : SBLBaseHP_HKS202406, ISBLogicHP
    {
        #region 各保険者ごとの精算構造体定義
        /// <summary>
        /// 保険者各種セッティング
        /// </summary>
        private string[] MyLogic = {"0-134", "0-135", "0-137", "0-139", "0-140", "0-144", "0-145" };

        /// <summary>
        /// 過去データ
        /// </summary>
        private string[] MyReadPast = {};

        /// <summary>
        /// Returned unchanged by SBPhase; nothing in this class reassigns it.
        /// </summary>
        private short MySBPhase = HokenDefined.SBPHASE_DEFAULT;
        #endregion
    #region コンストラクタ
        /// <summary>
        /// 初期化
        /// </summary>
        public SBL134HP_HKS202410() 
        {

        }
	#endregion

	#region ISBLogicHP メンバ
        /// <summary>
        /// このクラスで利用されるSBLogic番号を返す
        /// </summary>
        /// <returns></returns>
        public override uint[] GetLogicsHP()
        {
            // Converts the "0-nnn" strings in MyLogic into the numeric logic list.
            return ParseMyLogic(MyLogic);
        }

        /// <summary>
        /// 過去データの請求年月設定
        /// </summary>
        /// <returns></returns>
        public override string[] ReadPast()
        {
            return MyReadPast;
        }

        /// <summary>
        /// 計算の決定付け
        /// </summary>
        /// <param name="oVT"></param>
        public override void Init(object[] oVT)
        {
            base.Init(oVT);
        }

        /// <summary>
        /// 施行年月
        /// </summary>
        /// <returns></returns>
        public override Int64 STARTDATE()
        {
            // This logic set takes effect from STARTDATE_202410.
            return STARTDATE_202410;
        }

		public override Int16 SBPhase()
		{
			return MySBPhase;
		}
		#endregion
		#region 基本計算
		/// <summary>
		/// 再計算
		/// </summary>
		/// <param name="AlgoHandle"></param>
		/// <param name="AlgoRec"></param>
		/// <param name="Algologic"></param>
		public override void CalcHP(Int32 AlgoHandle, Int32 AlgoRec, Int32 Algologic, Int32 Algo_Hoken_if_buf)
        {
            base.CalcHP(AlgoHandle, AlgoRec, Algologic, Algo_Hoken_if_buf);
        }

        /// <summary>
        /// 計算本体
        /// </summary>
        protected override void CalcHP_Core()
        {
			#region 変数宣言
			Int32 lcGairai = 0;
			Int32 iSearchRange = 0;
			Int32 iSame = 0;
			Int32 iYakuzaiCnt = 0;
			Int32 iDays = 0;
			Int32 iKasan_Flag = 0;
			Int32 iTen = 0;
			Int32 iMotoTen = 0;
			Double dMoto = 0;
			Int32 lcKasan = 0;
			Int32 iCalcFlag = 0;
			Int32 iWork = 0;
			Int32 pTen = 0;
			float fChushaSum = 0;
			float fYakuzai = 0;
			Int32 iFrc = 0;
			Int32 iMaxTen = 0;
			decimal dShinryouKasan = 0;
			decimal dSameParentTen = 0;
			bool bMyOyaParentCheck = false;
			decimal dShinryouKasanParent = 0;
			double dKouTanRate = 0.9;
			bool bChoukiTouyo = false;
			bool bKouseishinTazai = false;
			double dYakuzai;
			decimal dSameTen;
			decimal dTotalKingaku;
			#endregion

			#region 対象薬剤の投薬量から算定
			// Early exit path, checked with a plain C# if so that the return really ends the
			// method. It applies when the parent ID3 lies in the NAIHUKUMIN..GAIYOUMAX range and
			// logic 6382 is found, including invalid records (R_MUKOU_MUSHI_REC). It sums the drug
			// amount for the visit, multiplies by the dosing days and writes one TOTAL_TOYAKU_YAKU
			// total.
			if ((HokenDefined.NAIHUKUMIN <= hoken[rec].OYA_ID3()) && (hoken[rec].OYA_ID3() <= HokenDefined.GAIYOUMAX) && HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 6382, 8, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0)))
			{
				dYakuzai = 0;
				COUNT_SUM_LC_YAKUZAI_DOUBLE(HokenDefined.R_1RAIIN,
					new uint[] { 134, 135, 137, 139, 140, 144, 145, 0 },
					null,
					18, ref iYakuzaiCnt, ref dYakuzai, 0, null, null, null, ref pTen,
					0, null, null);

				// For example, a drug amount of 2.5 over 14 days gives R4SHA5NYU(35.0) as the
				// total's points.
				SET_NUM(ref iTen, R4SHA5NYU(dYakuzai * TOUYAKU_DAYS(rec)));
				lcKasan = MAKE_TOTAL_INT(HokenDefined.R_1RAIIN,
					new uint[] { 134, 135, 137, 139, 140, 144, 145, 0 },
					HokenDefined.CM_KASAN,
					HokenDefined.TOTAL_TOYAKU_YAKU, 1, iTen);

				// Marks the new total as carrying points that are a monetary amount. The method
				// then returns without the category branches, the reduction or the cap.
				hoken[lcKasan].status.ten_ga_kingaku = 1;
				return;
			}
			#endregion

			#region サンプル点数を削除
			// Sample points are deleted per prescription before any category branch runs.
			DELETE_SAMPLE_TEN(HokenDefined.R_1SHOHOU,
								new uint[] { 134, 135, 137, 139, 140, 144, 145, 0});
			#endregion

			#region 上限点数
			// Sets the per-day cap iMaxTen. If neither condition holds, iMaxTen stays 0, and 0
			// disables both cap sections below. The first branch needs logic 1332 or 1333, an
			// inpatient month of at least 12 and a non-zero TEN_NYUIN_MAX_KUTEN.
			HOKEN_IF((HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 1332, 4, 0, 0, 0, 0, 0, 0, 0, 0, 0))
					|| HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 1333, 4, 0, 0, 0, 0, 0, 0, 0, 0, 0)))
					&& (hoken[rec].NYUIN_GETU() >= 12) && (HokenDefined.TEN_NYUIN_MAX_KUTEN() != 0));
			SET_NUM(ref iMaxTen, HokenDefined.TEN_NYUIN_MAX_KUTEN());
			// Operator precedence groups this as (7002 && 6049) || 7003. That group must be
			// combined with insurance type 4 or SEIHO_AGE70OVER, and with an inpatient month of 12
			// or more.
			HOKEN_ELSE_IF((HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 7002, 6, 0, 0, 0, 0, 0, 0, 0, 0, 0))
					&& HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 6049, 6, 0, 0, 0, 0, 0, 0, 0, 0, 0))
					|| HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 7003, 6, 0, 0, 0, 0, 0, 0, 0, 0, 0)))
					&& (HokenDefined.SBLF.MI_SBL_HAS_HOKENSHURUI(PHALGO_STRUCT(), 4) || SEIHO_AGE70OVER(rec))
					&& !(hoken[rec].NYUIN_GETU() < 12));
			SET_NUM(ref iMaxTen, 102);
			HOKEN_END_IF();
			#endregion

			#region 薬剤点数集計
			// iSame is the count, dSameTen the summed points and dTotalKingaku the amount.
			// dShinryouKasan starts as a copy of dSameTen and is later narrowed or replaced per
			// branch.
			SBL_COUNT_SUM_LC_DECIMAL2(rec, new uint[] { 134, 135, 137, 139, 140, 144, 145, 0 },
				 2,
				 6, 0, 0, 0, 0, 0, out iSame, out dSameTen, out dTotalKingaku);
			dShinryouKasan = dSameTen;

			if (HokenDefined.GS.SBL_YAKUZAI_TOTAL_SAMEPARENT == 1)
			{
				// The return value is discarded. Only the out values are used: whether this is the
				// last qualifying prescription under its parent, and the adjusted parent sum.
				// Later branches use them only when the same setting is 1.
				SBL_COUNT_SUM_LC_SAMEPARENT(rec, out bMyOyaParentCheck, out dShinryouKasanParent);
			}

			// When this check returns TRUE, every sum is zeroed. Later branches then produce no
			// drug total, since 0 is not above 1.5 and a zero iTen is skipped.
			HOKEN_IF(cm_CheckHisanteiKotsuenKensa(rec) == HokenDefined.TRUE);
			SET_NUM(ref dShinryouKasan, 0M);
			SET_NUM(ref dMoto, 0d);
			SET_NUM(ref dTotalKingaku, 0M);
			SET_NUM(ref iSame, 0);
			HOKEN_END_IF();

			// Nested condition: it zeroes the sums only from H2604_START_DATE onward, and only for
			// an outpatient record where UGAI_ONLY holds.
			HOKEN_IF(CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), HokenDefined.H2604_START_DATE, HokenDefined.KEISAN_END_DATE));
			HOKEN_IF(IS_GAIRAI(rec) && UGAI_ONLY(rec));
			SET_NUM(ref dShinryouKasan, 0M);
			SET_NUM(ref dMoto, 0d);
			SET_NUM(ref dTotalKingaku, 0M);
			SET_NUM(ref iSame, 0);
			HOKEN_END_IF();
			HOKEN_END_IF();

			decimal dSeishinYaku = 0;
			// IsShippu70Over_CalcOverTen reports points in dSeishinYaku through its out value.
			// That value is subtracted from both the working sum and the amount, and the amount is
			// recomputed from dSameTen rather than from the already-reduced dShinryouKasan.
			HOKEN_IF(CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), HokenDefined.H2804_START_DATE, HokenDefined.KEISAN_END_DATE)
					&& IsShippu70Over_CalcOverTen(rec, out dSeishinYaku));
			SET_NUM(ref dShinryouKasan, dShinryouKasan - dSeishinYaku);
			SET_NUM(ref dTotalKingaku, TOUCH_TOUYAKU_RYOU_DECIMAL(dSameTen - dSeishinYaku));
			HOKEN_END_IF();
			#endregion

			#region 処方箋
			// This branch has no body. A parent of type SHOHOUSENMIN therefore matches here,
			// produces nothing and blocks every later branch of the chain.
			HOKEN_IF(hoken[rec].GET_OYA_ID3() == HokenDefined.SHOHOUSENMIN);
			#endregion

			#region 特定薬剤
			HOKEN_ELSE_IF((hoken[rec].OYA_ID3() == HokenDefined.TOKUTEIYAKU) || (hoken[rec].OYA_ID3() == HokenDefined.TOKUYAKU_KYU));
			SBL_SANTEI(rec, rec, logic, 0, 1);//特定薬剤
			// After SBL_SANTEI, slot 30 of the record is set to 0.
			SET_NUM_HOKEN(rec, 30, 0);
			HOKEN_ELSE_IF(HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 983, 6, 0, 0, 0, 0, 0, 0, 0, 0, 0)));
			SBL_SANTEI(rec, rec, logic, 0, 1);
			#endregion

			#region 在宅
			// Home-care pattern shared by most category branches below. It prefers the adjusted
			// parent sum when same-parent totalling is on and this is the last prescription. It
			// writes a total only when the sum exceeds 1.5: 1.5 writes nothing, and 1.6 writes
			// R5SHA6NYU(1.6).
			HOKEN_ELSE_IF((hoken[rec].OYA_ID3() == HokenDefined.SONOTAZAITAKU) || (hoken[rec].OYA_ID3() == 28));
			HOKEN_IF(HokenDefined.GS.SBL_YAKUZAI_TOTAL_SAMEPARENT == 1 && bMyOyaParentCheck);
			SET_NUM(ref dShinryouKasan, dShinryouKasanParent);
			HOKEN_END_IF();
			HOKEN_IF(dShinryouKasan > 1.5M);
			MAKE_TOTAL_INT(HokenDefined.R_1SHOHOU,
				new uint[] { 134, 135, 137, 139, 140, 144, 145, 0 },
				HokenDefined.CM_KASAN,
				HokenDefined.TOTAL_ZAITAKU_YAKU, iSame,
				R5SHA6NYU(dShinryouKasan));
			HOKEN_END_IF();
			#endregion

			#region 内服・外用
			HOKEN_ELSE_IF((HokenDefined.NAIHUKUMIN <= hoken[rec].OYA_ID3()) && (hoken[rec].OYA_ID3() <= HokenDefined.GAIYOUMAX));
			// Valid records search logic 1510 normally. Otherwise the search includes invalid
			// records, so lcKasan is set either way.
			HOKEN_IF(HokenDefined.SBLF.MI_SBL_IS_VALID(PHALGO_STRUCT(), rec));
			SET_NUM(ref lcKasan, SBL_SEARCH_1_BY_LC(rec, 1510, 5, 0, 0, 0, 0, 0, 0, 0, 0, 0));
			HOKEN_ELSE();
			SET_NUM(ref lcKasan, SBL_SEARCH_1_BY_LC(rec, 1510, 5, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0));
			HOKEN_END_IF();

			#region 加算対象の判定
			bool bKasanTaishou = false;
			// Plain C# ifs, so bKasanTaishou is computed even when another category branch is
			// active. It is read only inside the oral/external branch. Precedence groups the
			// second test as (none of 2908, 4622, 4623, 4624) || (5947 present || DPC mode 2 ||
			// 14820 present).
			if (HOKEN_NOT_EXIST(SBL_SEARCH_1_BY_LC(rec, 4620, 5, 0, 0, 0, 0, 0, 0, 0, 0, 0)))
			{
				if ((HOKEN_NOT_EXIST(SBL_SEARCH_1_BY_LC(rec, 2908, 5, 0, 0, 0, 0, 0, 0, 0, 0, 0)))
					&& (HOKEN_NOT_EXIST(SBL_SEARCH_1_BY_LC(rec, 4622, 5, 0, 0, 0, 0, 0, 0, 0, 0, 0)))
					&& (HOKEN_NOT_EXIST(SBL_SEARCH_1_BY_LC(rec, 4623, 5, 0, 0, 0, 0, 0, 0, 0, 0, 0)))
					&& (HOKEN_NOT_EXIST(SBL_SEARCH_1_BY_LC(rec, 4624, 5, 0, 0, 0, 0, 0, 0, 0, 0, 0)))
					|| (HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 5947, 5, 0, 0, 0, 0, 0, 0, 0, 0, 0))
						|| (HokenDefined.GB01.GB_G_DPCDataMode == 2)
						|| HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 14820, 6, 0, 0, 0, 0, 0, 0, 0, 0, 0))))
				{
					// Requires that none of the listed ID3 codes appear in the visit and that a
					// 1510 record was found above. The result is true only if the prescription
					// holds a drug with one of the four flags, excluding code 5851.
					if (HOKEN_NOT_EXIST(LOCATE_LC_ID3NCODE_ARREY(HokenDefined.R_1RAIIN, new uint[] { 1812, 1813, 1814, 1892, 1924, 1927, 4064, 4081,
																									4089, 4097, 4712, 4716, 4722, 4724, 4729, 0 }, null, null))
						&& HOKEN_EXIST(lcKasan))
					{
						bKasanTaishou = HOKEN_EXIST(LOCATE_KUSURI(HokenDefined.R_1SHOHOU,
							new uint[] { (uint)hoken[rec].GET_OYA_ID3(), 0 },
							HokenDefined.MA_YAKU | HokenDefined.KAKUSEIZAI | HokenDefined.DOKUYAKU | HokenDefined.KOU_SEISHIN,
							new uint[] { 5851, 0 }));
					}
				}
			}
			#endregion

			HOKEN_IF(bKasanTaishou);
			string strComment = HokenDefined.halgo8_tmpstr0;
			// When a 14046 record exists, only the CHO add-on is applied and the SHO add-on is
			// skipped in both the outpatient and inpatient paths.
			Int32 lcExclude = SBL_SEARCH_1_BY_LC(rec, 14046, 5, 0, 0, 0, 0, 0, 0, 0, 0, 0);
			HOKEN_IF(hoken[rec].IS_GAIRAI());
			// Both lookups use logic 5907 with selector 6 or 4. lcKasan is overwritten here, so
			// the 1510 result is no longer needed. lcGairai is reused later as a scratch location.
			lcKasan = SBL_SEARCH_1_BY_LC(rec, 5907, 6, 0, 0, 0, 0, 0, 0, 0, 42, 42);
			lcGairai = SBL_SEARCH_1_BY_LC(rec, 5907, 4, 0, 0, 0, 0, 0, 0, 0, 42, 42);
			HOKEN_IF(HOKEN_EXIST(lcKasan));
			// The add-on is multiplied by the prescription count. With per-unit points P and a
			// count of 3 from COUNT_MAYAKU_SHOHOU_KAISUU, the add-on is 3P, and upper_9 records 3.
			SET_NUM(ref iSame, COUNT_MAYAKU_SHOHOU_KAISUU());
			KASAN_AND_SETLOC_STR(HokenDefined.CM_KASAN, HokenDefined.CM_MA_CHO, GETTEN_CODE(HokenDefined.CM_KASAN, HokenDefined.CM_MA_CHO, 0, 1) * iSame, ref lcKasan, strComment);
			HOKEN_IF(HOKEN_EXIST(lcKasan));
			SET_NUM_HOKEN(lcKasan, SailBoatLib.hokenLab.upper_9, iSame);
			HOKEN_END_IF();
			HOKEN_IF(HOKEN_NOT_EXIST(lcExclude));
			KASAN_AND_SETLOC_STR(HokenDefined.CM_KASAN, HokenDefined.CM_MA_SHO, GETTEN_CODE(HokenDefined.CM_KASAN, HokenDefined.CM_MA_SHO, 0, 1) * iSame, ref lcKasan, strComment);
			HOKEN_IF(HOKEN_EXIST(lcKasan));
			SET_NUM_HOKEN(lcKasan, SailBoatLib.hokenLab.upper_9, iSame);
			HOKEN_END_IF();
			HOKEN_END_IF();
			HOKEN_ELSE_IF(HOKEN_NOT_EXIST(lcGairai));
			// When no 5907 record matched at all, a single add-on is charged once per visit with
			// the same doctor and department instead.
			KASAN_CK_STR(HokenDefined.R_1RAIIN | HokenDefined.R_SAME_DOCTOR | HokenDefined.R_SAME_SHINRYOUKA, 
			    1, 
			    HokenDefined.CM_KASAN, HokenDefined.CM_MA_CHO,
			    strComment,
			    GETTEN_CODE(HokenDefined.CM_KASAN, HokenDefined.CM_MA_CHO, 0, 1));
			if (HO_FLAG())
			{
				// The add-on call can change the current record, so rec is re-read before the
				// following steps use it.
				rec = REC();
			}
			HOKEN_IF(HOKEN_NOT_EXIST(lcExclude));
			KASAN_CK(HokenDefined.R_1RAIIN | HokenDefined.R_SAME_DOCTOR | HokenDefined.R_SAME_SHINRYOUKA, 
			    1, 
			    HokenDefined.CM_KASAN, HokenDefined.CM_MA_SHO, 
			    GETTEN_CODE(HokenDefined.CM_KASAN, HokenDefined.CM_MA_SHO, 0, 1));
			if (HO_FLAG())
			{
				rec = REC();
			}
			HOKEN_END_IF();
			HOKEN_END_IF();
			HOKEN_ELSE();
			// Inpatient path. It mirrors the outpatient one but marks the add-on with SETDENCD_LOC
			// and never applies the SHO add-on.
			lcKasan = SBL_SEARCH_1_BY_LC(rec, 5907, 6, 0, 0, 0, 0, 0, 0, 0, 42, 42);
			lcGairai = SBL_SEARCH_1_BY_LC(rec, 5907, 4, 0, 0, 0, 0, 0, 0, 0, 42, 42);
			HOKEN_IF(HOKEN_EXIST(lcKasan));
			SET_NUM(ref iSame, COUNT_MAYAKU_SHOHOU_KAISUU());
			KASAN_AND_SETLOC_STR(HokenDefined.CM_KASAN, HokenDefined.CM_MA_CHO,
			    GETTEN_CODE(HokenDefined.CM_KASAN, HokenDefined.CM_MA_CHO, 0, 1) * iSame, ref lcKasan,
			    strComment);
			if (HO_FLAG())
			{
				rec = REC();
			}
			HOKEN_IF(HOKEN_EXIST(lcKasan));
			SET_NUM_HOKEN(lcKasan, SailBoatLib.hokenLab.upper_9, iSame);
			SETDENCD_LOC(lcKasan, 1);
			HOKEN_END_IF();
			HOKEN_ELSE_IF(HOKEN_NOT_EXIST(lcGairai));
			// The fallback here counts per day (R_1DAY) rather than per visit.
			KASAN_CK_STR_AND_SETLOC(HokenDefined.R_1DAY, 1, HokenDefined.CM_KASAN,
			    HokenDefined.CM_MA_CHO, strComment,
			    GETTEN_CODE(HokenDefined.CM_KASAN, HokenDefined.CM_MA_CHO, 0, 1), ref lcKasan);
			if (HO_FLAG())
			{
				rec = REC();
			}
			// lcKasan >= 0 is tested before indexing hoken. Only inpatient add-ons get the
			// SETDENCD_LOC mark.
			HOKEN_IF(HOKEN_EXIST(lcKasan) && lcKasan >= 0 && hoken[lcKasan].IS_NYUIN());
			SETDENCD_LOC(lcKasan, 1);
			HOKEN_END_IF();
			HOKEN_END_IF();
			HOKEN_END_IF();
			HOKEN_END_IF();

			#region 薬剤数集計
			try
			{
				// If the newer counter throws, the older one is called with the same arguments. It
				// supplies iYakuzaiCnt, fYakuzai and the kind count pTen used below.
				COUNT_SUM_LC_YAKUZAI2(HokenDefined.R_1RAIIN, new uint[] { 134, 0 },
					new uint[] { 5806, 990, 0 }, 32, out iYakuzaiCnt,
					out fYakuzai, HokenDefined.SANZAI_KONGOU,
					new uint[] { 2, 4, 5, 0 }, new uint[] { 5809, 0 },
					new uint[] { 5836, 5837, 0 }, out pTen, 20.5, new uint[] { (uint)HokenDefined.NAIYAKU, 0 }, null); 
			}
			catch
			{
				COUNT_SUM_LC_YAKUZAI(HokenDefined.R_1RAIIN, new uint[] { 134, 0 }, new uint[] { 5806, 990, 0 },
					32, out iYakuzaiCnt, out fYakuzai,
					HokenDefined.SANZAI_KONGOU, new uint[] { 2, 4, 5, 0 }, new uint[] { 5809, 0 },
					new uint[] { 5836, 5837, 0 }, out pTen, 20.5, new uint[] { (uint)HokenDefined.NAIYAKU, 0 }, null); 
			}
			#endregion

			#region 種類数の基準
			// Chooses the drug-kind threshold by calculation date. From H8_START_DATE onward the
			// count is replaced by pTen and the threshold is 8, otherwise it is 10. The H12 test
			// runs afterwards, so from H12_START_DATE onward the threshold ends at 7.
			HOKEN_IF(CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), HokenDefined.H8_START_DATE, HokenDefined.KEISAN_END_DATE));
			SET_NUM(ref iYakuzaiCnt, pTen);
			SET_NUM(ref iKasan_Flag, 8);
			HOKEN_ELSE();
			SET_NUM(ref iKasan_Flag, 10);
			HOKEN_END_IF();
			HOKEN_IF(CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), HokenDefined.H12_START_DATE, HokenDefined.KEISAN_END_DATE));
			SET_NUM(ref iKasan_Flag, 7);
			HOKEN_END_IF();
			#endregion

			#region 向精神薬多剤・長期投与の割合
			decimal dKouseishinTen = 0;
			bool bKouseishin = false;
			// Both rate changes are limited to outpatient records. The multi-drug case sets the
			// rate to 0.8. The long-term case (logic 6349 and at least 30 dosing days) runs later
			// and sets 0.4, so 0.4 wins when both apply. Otherwise the rate stays 0.9.
			HOKEN_IF(CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), HokenDefined.H2610_START_DATE, HokenDefined.KEISAN_END_DATE));
			HOKEN_IF(KouseishinyakuTazaiTouyo(rec, SearchPeriod.KoniKikansyokai, 1510, KouseishinOption.None, out bKouseishin, out dKouseishinTen) && hoken[rec].IS_GAIRAI());
			SET_NUM(ref bKouseishinTazai, true);
			SET_NUM(ref dKouTanRate, 0.8);
			HOKEN_END_IF();
			HOKEN_END_IF();
			HOKEN_IF(CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), HokenDefined.H2704_START_DATE, HokenDefined.KEISAN_END_DATE));
			HOKEN_IF(HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 6349, 6, 0, 0, 0, 0, 0, 0, 0, 0, 0)) && TOUYAKU_DAYS(rec) >= 30 && hoken[rec].IS_GAIRAI());
			SET_NUM(ref bChoukiTouyo, true);
			SET_NUM(ref dKouTanRate, 0.4);
			HOKEN_END_IF();
			HOKEN_END_IF();
			#endregion

			// Unreduced points, truncated toward zero. For example, an amount of 12.34 over 14
			// days gives (int)172.76 = 172. This becomes the original value stored with a reduced
			// total.
			SET_NUM(ref iMotoTen, (Int32)(dTotalKingaku * hoken[rec].TOUYAKU_DAYS()));

			#region 除外対象の検索
			// A record found by both 14889 and 14790 is treated as absent. When nothing remains,
			// logic 16341 or 16342 is tried. A found record blocks the count-based reduction
			// below.
			lcKasan = SBL_SEARCH_1_BY_LC(rec, 14889, 2, 0, 80, 0, 96, 0, 0, 0, 0, 0);
			lcGairai = SBL_SEARCH_1_BY_LC(rec, 14790, 2, 0, 80, 0, 96, 0, 0, 0, 0, 0);
			HOKEN_IF(HOKEN_EXIST(lcKasan) && lcKasan == lcGairai);
			SET_NUM(ref lcKasan, HokenDefined.NOT_EXIST);
			HOKEN_END_IF();
			HOKEN_IF(HOKEN_NOT_EXIST(lcKasan));
			SET_NUM(ref lcKasan, SBL_SEARCH_1_BY_LC_ARRAY(rec, new uint[] { 16341, 16342, 0 }, 5, 0, 0, 0, 0, 0, 0, 0, 0, 0));
			HOKEN_END_IF();
			#endregion

			bool bTazaiGenzan = false;
			bool bTazai7 = false;
			// From H2604_START_DATE onward, precedence groups this as (count test && outpatient &&
			// oral parent && no 5837 && no exclusion) || bKouseishinTazai || bChoukiTouyo. Either
			// psychotropic flag alone therefore triggers the reduction.
			if (CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), HokenDefined.H2604_START_DATE, HokenDefined.KEISAN_END_DATE))
			{
				HOKEN_IF(iYakuzaiCnt >= iKasan_Flag && hoken[rec].IS_GAIRAI() && hoken[hoken[rec].OYA_REC()].OYA_ID3() == HokenDefined.NAIYAKU
					&& HOKEN_NOT_EXIST(SBL_SEARCH_1_BY_LC(rec, 5837, 6, 0, 0, 0, 0, 0, 0, 0, 0, 0)) && HOKEN_NOT_EXIST(lcKasan)
					|| bKouseishinTazai || bChoukiTouyo);
				SET_NUM(ref bTazaiGenzan, true);
				HOKEN_END_IF();
			}
			else
			{
				HOKEN_IF(iYakuzaiCnt >= iKasan_Flag && hoken[rec].IS_GAIRAI() && hoken[hoken[rec].OYA_REC()].OYA_ID3() == HokenDefined.NAIYAKU
					&& HOKEN_NOT_EXIST(SBL_SEARCH_1_BY_LC(rec, 5837, 6, 0, 0, 0, 0, 0, 0, 0, 0, 0)));
				SET_NUM(ref bTazaiGenzan, true);
				HOKEN_END_IF();
			}

			#region 減算点数の計算
			HOKEN_IF(bTazaiGenzan);
			HOKEN_IF(CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), HokenDefined.H2804_START_DATE, HokenDefined.KEISAN_END_DATE));
			HOKEN_IF(bKouseishinTazai);
			if (HO_FLAG())
			{
				// Splits the points into the psychotropic part kouTen and the rest. Drugs are then
				// recounted with 16712 to 16715 also excluded. bTazai7 is set when that recount
				// still meets the threshold.
				int totalTen = (int)(TOUCH_TOUYAKU_RYOU(dShinryouKasan) * hoken[rec].TOUYAKU_DAYS());
				int kouTen = (int)(TOUCH_TOUYAKU_RYOU(dKouseishinTen) * hoken[rec].TOUYAKU_DAYS());
				int otherTen = 0;

				COUNT_SUM_LC_YAKUZAI(HokenDefined.R_1RAIIN, 
					new uint[] { 134, 0 },
					new uint[] { 5806, 990, 16712, 16713, 16714, 16715, 0 },
					32, out iYakuzaiCnt, out fYakuzai,
					HokenDefined.SANZAI_KONGOU,
					new uint[] { 2, 4, 5, 0 }, new uint[] { 5809, 0 },
					new uint[] { 5836, 5837, 0 }, out pTen, 20.5, new uint[] { (uint)HokenDefined.NAIYAKU, 0 }, null); 
				if (pTen >= iKasan_Flag)
				{
					bTazai7 = true;
				}
				// With the setting off, or without bTazai7, the remainder is a subtraction.
				// Otherwise it is recomputed from the decimal difference, and iMotoTen is reset to
				// match the two parts.
				if (SBLBaseHP_HKS201804.GS201804.SBL_KOUSEISHIN_CALCTOKYO == 0 || !bTazai7)
				{
					otherTen = totalTen - kouTen;
				}
				else
				{
					otherTen = (int)(TOUCH_TOUYAKU_RYOU(dShinryouKasan - dKouseishinTen) * hoken[rec].TOUYAKU_DAYS());
					SET_NUM(ref iMotoTen, otherTen + kouTen);
				}
				int otherTenBefore = otherTen;
				if (bTazai7 && hoken[hoken[rec].OYA_REC()].OYA_ID3() == HokenDefined.NAIYAKU)
				{
					// Only the non-psychotropic part gets the 0.9 rate, and only when the parent
					// is NAIYAKU. For example, totalTen 300, kouTen 100 and rate 0.8 give otherTen
					// r45(180) and kouTenAfter r45(80), so iTen is 260.
					otherTen = r45(otherTen * 0.9);
				}
				int kouTenAfter = r45(kouTen * dKouTanRate);
				iTen = otherTen + kouTenAfter;

				if (bTazai7 && !HokenDefined.Hoken7Mode)
				{
					if (kouTen != kouTenAfter)
					{
						MAKE_TOTAL_ORIGINAL(HokenDefined.R_1SHOHOU,
							new uint[] { 134, 135, 137, 139, 140, 144, 145, 0 },
							HokenDefined.CM_KASAN,
							HokenDefined.TOTAL_KOUSEISHIN_TAZAI_INFO, iSame,
							kouTenAfter, kouTen);
						iTen = 0;
						iSame = 0;
					}
					if (otherTen != otherTenBefore)
					{
						MAKE_TOTAL_ORIGINAL(HokenDefined.R_1SHOHOU,
							new uint[] { 134, 135, 137, 139, 140, 144, 145, 0 },
							HokenDefined.CM_KASAN,
							HokenDefined.TOTAL_7_TAZAI_INFO, iSame,
							otherTen, otherTenBefore);
						iTen = 0;
						iSame = 0;
						HOKEN_IF(SBLBaseHP_HKS201804.GS201804.SBL_KOUSEISHIN_CALCTOKYO == 1);
						GENGAKU_TOTALREC_HOSEI(HokenDefined.GS.SBL_YAKUZAI_TOTAL_MONTH == 1 ? HokenDefined.R_CAL_1M : HokenDefined.R_1RAIIN,
							new uint[] { (uint)HokenDefined.CM_KASAN, 0 },
							new uint[] { (uint)HokenDefined.TOTAL_7_TAZAI_INFO, 0 }, 0.9);
						HOKEN_END_IF();
					}
				}
				else if (bTazai7 && HokenDefined.Hoken7Mode && SBLBaseHP_HKS201804.GS201804.SBL_KOUSEISHIN_CALCTOKYO == 1 && otherTen != otherTenBefore)
				{
					System.Array searchList = new Int32[10];
					// Running-sum correction. It adds genka (before) and id_14 (after) over the
					// existing TOTAL_7_TAZAI_INFO records plus the current values. Any gap between
					// r45(total before × 0.9) and the total after is added to otherTen. For
					// example, with sums 150 before and 134 after, adjustedSum r45(135) differs
					// and the gap goes into otherTen.
					Int32 searchCount = SBL_SEARCH_BY_CODE(rec, HokenDefined.CM_KASAN, HokenDefined.TOTAL_7_TAZAI_INFO, -1,
						5, 0, 0, 0, 208, 0, 0, 0, 0, 0, ref searchList);
					int genkaSum = 0;
					int id14Sum = 0;
					for (Int32 i = 0; i < searchCount; i++)
					{
						lcKasan = (Int32)searchList.GetValue(i);
						genkaSum += (int)hoken[lcKasan].genka;
						id14Sum += (int)hoken[lcKasan].id_14;
					}
					genkaSum += otherTenBefore;
					id14Sum += otherTen;
					int adjustedSum = r45(genkaSum * 0.9);
					if (adjustedSum != id14Sum)
					{
						otherTen += adjustedSum - id14Sum;
						iTen = otherTen + kouTenAfter;
					}
					Int32 lcInfo = MAKE_TOTAL_ORIGINAL(HokenDefined.R_1SHOHOU,
						new uint[] { 134, 135, 137, 139, 140, 144, 145, 0 },
						HokenDefined.CM_KASAN,
						HokenDefined.TOTAL_7_TAZAI_INFO, iSame, 0, 0);
					// Stores this record's before and after values, which the next call's
					// correction loop sums.
					hoken[lcInfo].genka = otherTenBefore;
					hoken[lcInfo].id_14 = otherTen;
				}

				SBLBaseHP_HKS201804.KouseishinDbgInfo2018 dbgInfo = GetKouseishinDbgInfo(rec, 1510);
				// Debug figures are filled only when the output switch is 1, debug info exists and
				// kouTen is non-zero. otherTenBefore is left at 0 unless the remainder changed.
				if (HokenDefined.GB01.GB_HOKENDISKOUT_SWITCH == 1 && dbgInfo != null && kouTen != 0)
				{
					HokenDefined.KouseishinTenItem dbgItem = dbgInfo.GetItem(rec);
					dbgItem.kouseishinTenBefore = kouTen;
					dbgItem.kouseishinTen = kouTenAfter;
					dbgItem.otherTen = otherTen;
					dbgItem.otherTenBefore = 0d;
					if (otherTen != otherTenBefore)
					{
						dbgItem.otherTenBefore = otherTenBefore;
					}
					dbgItem.genzanTen = kouTen - kouTenAfter;
					dbgItem.nisuu = hoken[rec].TOUYAKU_DAYS();
				}
			}
			HOKEN_ELSE();
			// The amount is truncated before it is multiplied here. An amount of 12.7 over 14 days
			// at 0.9 gives r45(12 × 14 × 0.9) = r45(151.2). The unreduced path below instead
			// truncates the product: (int)177.8 = 177.
			SET_NUM(ref iTen, r45((int)dTotalKingaku * hoken[rec].TOUYAKU_DAYS() * dKouTanRate));
			HOKEN_END_IF();
			HOKEN_ELSE();
			SET_NUM(ref iTen, r45((int)dTotalKingaku * hoken[rec].TOUYAKU_DAYS() * dKouTanRate));
			HOKEN_END_IF();
			SET_NUM(ref iCalcFlag, HokenDefined.TRUE);
			HOKEN_ELSE();
			SET_NUM(ref iTen, (int)(dTotalKingaku * hoken[rec].TOUYAKU_DAYS()));
			HOKEN_END_IF(); 
			#endregion

			#region 上限調整
			HOKEN_IF(iMaxTen != 0);
			// Cap check. The days are limited to 30, and the month's existing TOTAL_TOYAKU_YAKU
			// and both injection totals are summed into iFrc. With iMaxTen 102 and 10 days the
			// limit is 1020: iFrc 1000 and iTen 50 trim iTen to 20, and iFrc 1020 sets it to 0.
			SET_NUM(ref iDays, Math.Min(COUNT_SHINRYOU_DAYS(), 30));
			COUNT_SUM_CODE(HokenDefined.R_CAL_1M, new uint[] {(uint)HokenDefined.CM_KASAN, (uint)HokenDefined.CM_KASAN, (uint)HokenDefined.CM_KASAN, 0},
				new uint[] {(uint)HokenDefined.TOTAL_TOYAKU_YAKU, (uint)HokenDefined.TOTAL_CHUSHA_YAKU, (uint)HokenDefined.TOTAL_CHUSHA_YAKU2, 0},
				out iWork, out iFrc);
			HOKEN_IF(iFrc >= iMaxTen * iDays);
			SET_NUM(ref iTen, 0);
			HOKEN_ELSE_IF(iFrc + iTen >= iMaxTen * iDays);
			SET_NUM(ref iTen, iMaxTen * iDays - iFrc);
			HOKEN_END_IF();
			HOKEN_END_IF();
			#endregion

			#region 投薬薬剤の集計
			HOKEN_IF(iTen == 0);
			SET_NUM(ref iSame, 0);
			HOKEN_END_IF();

			// A reduced total keeps iMotoTen as its original value, and the stored totals are then
			// corrected with dKouTanRate per month or per visit. The psychotropic multi-drug case
			// from H2804_START_DATE onward has an empty branch and skips that correction.
			HOKEN_IF(iCalcFlag != 0 && iTen != 0 && (!bTazai7 || HokenDefined.Hoken7Mode));
			MAKE_TOTAL_ORIGINAL(HokenDefined.R_1SHOHOU, new uint[] { 134, 135, 137, 139, 140, 144, 145, 0 }, HokenDefined.CM_KASAN, HokenDefined.TOTAL_TOYAKU_YAKU, iSame, iTen, iMotoTen);
			HOKEN_IF(CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), HokenDefined.H2804_START_DATE, HokenDefined.KEISAN_END_DATE) && bKouseishinTazai);
			HOKEN_ELSE();
			GENGAKU_TOTALREC_HOSEI(HokenDefined.GS.SBL_YAKUZAI_TOTAL_MONTH == 1 ? HokenDefined.R_CAL_1M : HokenDefined.R_1RAIIN,
				new uint[] { (uint)HokenDefined.CM_KASAN, 0 },
				new uint[] { (uint)HokenDefined.TOTAL_TOYAKU_YAKU, 0 }, dKouTanRate);
			HOKEN_END_IF();
			HOKEN_ELSE();
			HOKEN_IF(iTen != 0);
			MAKE_TOTAL_INT(HokenDefined.R_1SHOHOU,
				new uint[] { 134, 135, 137, 139, 140, 144, 145, 0 },
				HokenDefined.CM_KASAN, HokenDefined.TOTAL_TOYAKU_YAKU, iSame,
				iTen);
			HOKEN_END_IF();
			HOKEN_END_IF();
			#endregion
			#endregion 内服・外用

			#region 検査
			HOKEN_ELSE_IF((HokenDefined.KENSAMIN <= hoken[rec].OYA_ID3()) && (hoken[rec].OYA_ID3() <= HokenDefined.KENSAMAX));
			HOKEN_IF(HokenDefined.GS.SBL_YAKUZAI_TOTAL_SAMEPARENT == 1 && bMyOyaParentCheck);
			SET_NUM(ref dShinryouKasan, dShinryouKasanParent);
			HOKEN_END_IF();
			HOKEN_IF(dShinryouKasan > 1.5M);
			MAKE_TOTAL_INT(HokenDefined.R_1SHOHOU,
							new uint[] { 134, 135, 137, 139, 140, 144, 145, 0 },
							HokenDefined.CM_KASAN,
							HokenDefined.TOTAL_KENSA3_YAKU, iSame,
							R5SHA6NYU(dShinryouKasan));
			HOKEN_END_IF();
			#endregion

			#region 画像
			HOKEN_ELSE_IF((HokenDefined.GAZOUMIN <= hoken[rec].OYA_ID3()) && (hoken[rec].OYA_ID3() <= HokenDefined.GAZOUMAX));
			HOKEN_IF(HokenDefined.GS.SBL_YAKUZAI_TOTAL_SAMEPARENT == 1 && bMyOyaParentCheck);
			SET_NUM(ref dShinryouKasan, dShinryouKasanParent);
			HOKEN_END_IF();
			HOKEN_IF(dShinryouKasan > 1.5M);
			MAKE_TOTAL_INT(HokenDefined.R_1SHOHOU,
							new uint[] { 134, 135, 137, 139, 140, 144, 145, 0 },
							HokenDefined.CM_KASAN,
							HokenDefined.TOTAL_GA_YAKU, iSame,
							R5SHA6NYU(dShinryouKasan));
			HOKEN_END_IF();
			#endregion

			#region 点滴・静脈注射
			// bChushaOver is a plain bool set only by this C# if: drip or intravenous parent,
			// logic 7001 or 7003, and logic 8001. It becomes true when the summed volume for
			// 1132/1133 exceeds 500.
			bool bChushaOver = false;
			if ((hoken[rec].OYA_ID3() == HokenDefined.TENTEKI || hoken[rec].OYA_ID3() == HokenDefined.ZYOUMYAKU)
				&& (HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 7001, 6, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0))
					|| HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 7003, 6, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0)))
				&& HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 8001, 6, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0)))
			{
				fChushaSum = SUM_CHUSHA_YAKU_CC_ROUJIN(new uint[] { 1132, 1133, 0 }, out fYakuzai);
				bChushaOver = fChushaSum > 500d;
			}
			HOKEN_ELSE_IF(bChushaOver);
			// Prorates the drug points to 500 of the volume. For example, fYakuzai 30 with a
			// volume of 750 gives TOUCH_TOUYAKU_RYOU(20).
			SET_NUM(ref iTen, TOUCH_TOUYAKU_RYOU(fYakuzai * 500d / fChushaSum));
			HOKEN_IF(iTen == 0);
			SET_NUM(ref iSame, 0);
			HOKEN_END_IF();
			HOKEN_IF(iTen != 0);
			MAKE_TOTAL_LOGIC(HokenDefined.R_1DAY,
				new uint[] { 134, 135, 137, 139, 140, 144, 145, 0 },
				new uint[] { 1132, 1133, 0 },
				HokenDefined.CM_KASAN, HokenDefined.TOTAL_CHUSHA_YAKU2, iSame, iTen);
			HOKEN_END_IF();
			#endregion

			#region 注射
			HOKEN_ELSE_IF((HokenDefined.CHUSHAMIN <= hoken[rec].OYA_ID3()) && (hoken[rec].OYA_ID3() <= HokenDefined.CHUSHAMAX));
			// The search range is built from several conditions. With 1133, 1135 or 1138 present,
			// it is inpatient or outpatient, widened by the same-insurance flag when
			// CheckHokenChigai returns 1 or 2. Otherwise, for inpatients with 1131 or 1132, it is
			// inpatient only when the NOMATOME setting is 0. Before H10_START_DATE it is forced to
			// 0.
			SET_NUM(ref iTen, (int)dTotalKingaku);
			SET_NUM(ref iSearchRange, 0);
			HOKEN_IF(HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 1133, 6, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0))
				|| HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 1135, 6, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0))
				|| HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 1138, 6, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0)));
			HOKEN_IF(hoken[rec].IS_NYUIN());
			SET_NUM(ref iSearchRange, HokenDefined.R_NYUIN_REC);
			HOKEN_ELSE();
			SET_NUM(ref iSearchRange, HokenDefined.R_GAIRAI_REC);
			HOKEN_END_IF();
			HOKEN_IF(CheckHokenChigai(rec) == 1);
			SET_NUM(ref iSearchRange, iSearchRange | HokenDefined.R_SAME_HOKEN2);
			HOKEN_ELSE_IF(CheckHokenChigai(rec) == 2);
			SET_NUM(ref iSearchRange, iSearchRange | HokenDefined.R_SAME_HOKEN3);
			HOKEN_END_IF();
			HOKEN_ELSE_IF(hoken[rec].IS_NYUIN()
				&& (HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 1131, 6, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0))
					|| HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 1132, 6, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0))));
			HOKEN_IF(HokenDefined.GS.SBL_CHUSYA_YAKUZAI_NOMATOME == 0);
			SET_NUM(ref iSearchRange, HokenDefined.R_NYUIN_REC);
			HOKEN_END_IF();
			HOKEN_END_IF();
			HOKEN_IF(CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), 0, HokenDefined.H10_START_DATE));
			SET_NUM(ref iSearchRange, 0);
			HOKEN_END_IF();
			HOKEN_IF(iSearchRange);
			if (HO_FLAG())
			{
				SBL_COUNT_SUM_LC_DECIMAL_SAMEPARENT(rec,
					new uint[] { 134, 135, 137, 139, 140, 144, 145, 0 },
					new int[] { hoken[rec].GET_OYA_ID3(), 0 },
					new int[] { (int)hoken[rec].GET_OYA_NCODE(), 0 },
					2, 4, 0, 0, 0, 208, iSearchRange, out iWork, out dSameParentTen, out dTotalKingaku);
			}
			// Rounding is applied to the running sum, and this record gets only the increase. With
			// earlier same-parent points a and own points b, iTen is T(a + b) − T(a), where T is
			// TOUCH_TOUYAKU_RYOU. If iSearchRange is 0, iTen stays at the truncated amount.
			SET_NUM(ref iTen, TOUCH_TOUYAKU_RYOU(dShinryouKasan + dSameParentTen) - TOUCH_TOUYAKU_RYOU(dSameParentTen));
			HOKEN_END_IF();

			HOKEN_IF(iMaxTen != 0);
			SET_NUM(ref iDays, Math.Min(COUNT_SHINRYOU_DAYS(), 30));
			COUNT_SUM_CODE(HokenDefined.R_CAL_1M, new uint[] {(uint)HokenDefined.CM_KASAN, (uint)HokenDefined.CM_KASAN, (uint)HokenDefined.CM_KASAN, 0},
				new uint[] {(uint)HokenDefined.TOTAL_TOYAKU_YAKU, (uint)HokenDefined.TOTAL_CHUSHA_YAKU, (uint)HokenDefined.TOTAL_CHUSHA_YAKU2, 0},
				out iWork, out iFrc);
			HOKEN_IF(iFrc >= iMaxTen * iDays);
			SET_NUM(ref iTen, 0);
			HOKEN_ELSE_IF(iFrc + iTen >= iMaxTen * iDays);
			SET_NUM(ref iTen, iMaxTen * iDays - iFrc);
			HOKEN_END_IF();
			HOKEN_END_IF();

			HOKEN_IF(iTen == 0);
			SET_NUM(ref iSame, 0);
			HOKEN_END_IF();
			HOKEN_IF(iTen != 0);
			MAKE_TOTAL_INT(HokenDefined.R_1SHOHOU,
				new uint[] { 134, 135, 137, 139, 140, 144, 145, 0 },
				HokenDefined.CM_KASAN, HokenDefined.TOTAL_CHUSHA_YAKU, iSame,
				iTen);
			HOKEN_ELSE();
			if (HO_FLAG())
			{
				// When no injection total is written, the record is flagged as not counted toward
				// totals.
				hoken[rec].status.total_no_taishou = 1;
			}
			HOKEN_END_IF();

			#region 無効レコードの再判定
			// If this record is invalid, later injection records (higher index, not CM_KASAN) that
			// match one of the seven logics with a HO_HYOUKA result are redirected to the current
			// logic. The loop bound skips the terminating 0.
			HOKEN_IF((CK_HOKEN_REC_STATUS(rec) & HokenDefined.HO_MUKOU) != 0);
			if (HO_FLAG())
			{
				System.Array foundRecs = new Int32[10];
				uint[] lcs = new uint[] { 134, 135, 137, 139, 140, 144, 145, 0 };
				Int32 foundCount = SBL_SEARCH_BY_LC_ARRAY(rec, lcs, 5, 0, 0, 0, 0, 0, 0, 0, 0, 0, ref foundRecs);
				for (Int32 i3 = 0; i3 < foundCount; i3++)
				{
					lcKasan = (Int32)foundRecs.GetValue(i3);
					if (lcKasan > rec && HokenDefined.CHUSHAMIN <= hoken[lcKasan].OYA_ID3() && hoken[lcKasan].OYA_ID3() <= HokenDefined.CHUSHAMAX && SHOCHI_ID3(lcKasan) != HokenDefined.CM_KASAN)
					{
						for (int a = 0; a < lcs.GetLength(0) - 1; a++)
						{
							uint swTmpLogic2 = (uint)lcs.GetValue(a);
							if (HOKEN_EXIST(SBL_SEARCH_1_BY_LC(lcKasan, swTmpLogic2, 8, 0, 0, 0, 0, 0, 0, 0, 0, 0))
								&& (GETRONRIKEKKA(lcKasan, swTmpLogic2) & HokenDefined.HO_HYOUKA) != 0)
							{
								RedirectLogicHP(PHALGO_STRUCT(), lcKasan, (Int32)logic, (Int32)swTmpLogic2);
							}
						}
					}
				}
			}
			HOKEN_END_IF();
			#endregion
			#endregion 注射

			#region 処置
			// Treatment, rehabilitation, psychiatric, surgery, transfusion, cast and anaesthesia
			// follow the home-care pattern. Each writes its own total kind.
			HOKEN_ELSE_IF((HokenDefined.SHOCHIMIN <= hoken[rec].OYA_ID3()) && (hoken[rec].OYA_ID3() <= HokenDefined.SHOCHIMAX));
			HOKEN_IF(HokenDefined.GS.SBL_YAKUZAI_TOTAL_SAMEPARENT == 1 && bMyOyaParentCheck);
			SET_NUM(ref dShinryouKasan, dShinryouKasanParent);
			HOKEN_END_IF();
			HOKEN_IF(dShinryouKasan > 1.5M);
			MAKE_TOTAL_INT(HokenDefined.R_1SHOHOU,
							new uint[] { 134, 135, 137, 139, 140, 144, 145, 0 },
							HokenDefined.CM_KASAN,
							HokenDefined.TOTAL_SHOCHI_YAKU, iSame,
							R5SHA6NYU(dShinryouKasan));
			HOKEN_END_IF();
			#endregion

			#region 理学療法
			HOKEN_ELSE_IF((HokenDefined.RIGAKUMIN <= hoken[rec].OYA_ID3()) && (hoken[rec].OYA_ID3() <= HokenDefined.RIGAKUMAX));
			HOKEN_IF(HokenDefined.GS.SBL_YAKUZAI_TOTAL_SAMEPARENT == 1 && bMyOyaParentCheck);
			SET_NUM(ref dShinryouKasan, dShinryouKasanParent);
			HOKEN_END_IF();
			HOKEN_IF(dShinryouKasan > 1.5M);
			MAKE_TOTAL_INT(HokenDefined.R_1SHOHOU,
							new uint[] { 134, 135, 137, 139, 140, 144, 145, 0 },
							HokenDefined.CM_KASAN,
							HokenDefined.TOTAL_RI_YAKU, iSame,
							R5SHA6NYU(dShinryouKasan));
			HOKEN_END_IF();
			#endregion

			#region 精神科専門療法
			HOKEN_ELSE_IF((HokenDefined.SEISHINMIN <= hoken[rec].OYA_ID3()) && (hoken[rec].OYA_ID3() <= HokenDefined.SEISHINMAX));
			HOKEN_IF(HokenDefined.GS.SBL_YAKUZAI_TOTAL_SAMEPARENT == 1 && bMyOyaParentCheck);
			SET_NUM(ref dShinryouKasan, dShinryouKasanParent);
			HOKEN_END_IF();
			HOKEN_IF(dShinryouKasan > 1.5M);
			MAKE_TOTAL_INT(HokenDefined.R_1SHOHOU,
							new uint[] { 134, 135, 137, 139, 140, 144, 145, 0 },
							HokenDefined.CM_KASAN,
							HokenDefined.TOTAL_SEISHIN_YAKU, iSame,
							R5SHA6NYU(dShinryouKasan));
			HOKEN_END_IF();
			#endregion 

			#region 手術
			HOKEN_ELSE_IF((HokenDefined.SHUJYUTUMIN <= hoken[rec].OYA_ID3()) && (hoken[rec].OYA_ID3() <= HokenDefined.SHUJYUTUMAX));
			HOKEN_IF(HokenDefined.GS.SBL_YAKUZAI_TOTAL_SAMEPARENT == 1 && bMyOyaParentCheck);
			SET_NUM(ref dShinryouKasan, dShinryouKasanParent);
			HOKEN_END_IF();
			HOKEN_IF(dShinryouKasan > 1.5M);
			// Surgery is the one branch that calls MAKE_TOTAL rather than MAKE_TOTAL_INT.
			MAKE_TOTAL(HokenDefined.R_1SHOHOU,
							new uint[] { 134, 135, 137, 139, 140, 144, 145, 0 },
							HokenDefined.CM_KASAN,
							HokenDefined.TOTAL_OPE_YAKU, iSame,
							R5SHA6NYU(dShinryouKasan));
			HOKEN_END_IF();
			#endregion

			#region 輸血
			HOKEN_ELSE_IF((HokenDefined.YUKETUMIN <= hoken[rec].OYA_ID3()) && (hoken[rec].OYA_ID3() <= HokenDefined.YUKETUMAX));
			HOKEN_IF(HokenDefined.GS.SBL_YAKUZAI_TOTAL_SAMEPARENT == 1 && bMyOyaParentCheck);
			SET_NUM(ref dShinryouKasan, dShinryouKasanParent);
			HOKEN_END_IF();
			HOKEN_IF(dShinryouKasan > 1.5M);
			MAKE_TOTAL_INT(HokenDefined.R_1SHOHOU,
							new uint[] { 134, 135, 137, 139, 140, 144, 145, 0 },
							HokenDefined.CM_KASAN,
							HokenDefined.TOTAL_YU_YAKU, iSame,
							R5SHA6NYU(dShinryouKasan));
			HOKEN_ELSE();
			// For transfusion at or below 1.5, a logic 140 record whose SHOCHI_NCODE is 1000 is
			// priced directly under logic 140.
			lcKasan = SBL_SEARCH_1_BY_LC(rec, 140, 6, 0, 0, 0, 0, 0, 0, 0, 0, 0);
			HOKEN_IF(HOKEN_EXIST(lcKasan) && (hoken[lcKasan].SHOCHI_NCODE()) == 1000);
			SBL_SANTEI(lcKasan, rec, 140, 0, 1);
			HOKEN_END_IF();
			HOKEN_END_IF();
			#endregion

			#region ギプス
			HOKEN_ELSE_IF((HokenDefined.GIBUSUMIN <= hoken[rec].OYA_ID3()) && (hoken[rec].OYA_ID3() <= HokenDefined.GIBUSUMAX));
			HOKEN_IF(HokenDefined.GS.SBL_YAKUZAI_TOTAL_SAMEPARENT == 1 && bMyOyaParentCheck);
			SET_NUM(ref dShinryouKasan, dShinryouKasanParent);
			HOKEN_END_IF();
			HOKEN_IF(dShinryouKasan > 1.5M);
			MAKE_TOTAL_INT(HokenDefined.R_1SHOHOU,
							new uint[] { 134, 135, 137, 139, 140, 144, 145, 0 },
							HokenDefined.CM_KASAN,
							HokenDefined.TOTAL_GIB_YAKU, iSame,
							R5SHA6NYU(dShinryouKasan));
			HOKEN_END_IF();
			#endregion

			#region 麻酔
			HOKEN_ELSE_IF((HokenDefined.MASUIMIN <= hoken[rec].OYA_ID3()) && (hoken[rec].OYA_ID3() <= HokenDefined.MASUIMAX));
			HOKEN_IF(HokenDefined.GS.SBL_YAKUZAI_TOTAL_SAMEPARENT == 1 && bMyOyaParentCheck);
			SET_NUM(ref dShinryouKasan, dShinryouKasanParent);
			HOKEN_END_IF();
			HOKEN_IF(dShinryouKasan > 1.5M);
			MAKE_TOTAL_INT(HokenDefined.R_1SHOHOU,
							new uint[] { 134, 135, 137, 139, 140, 144, 145, 0 },
							HokenDefined.CM_KASAN,
							HokenDefined.TOTAL_MASUI_YAKU, iSame,
							R5SHA6NYU(dShinryouKasan));
			HOKEN_END_IF();
			#endregion

			#region 放射線
			HOKEN_ELSE_IF(hoken[rec].OYA_ID3() == HokenDefined.HOUSHARYO);
			HOKEN_IF(HokenDefined.GS.SBL_YAKUZAI_TOTAL_SAMEPARENT == 1 && bMyOyaParentCheck);
			SET_NUM(ref dShinryouKasan, dShinryouKasanParent);
			HOKEN_END_IF();
			// Radiation writes its total with no 1.5 threshold, even when the sum is 0.
			MAKE_TOTAL_INT(HokenDefined.R_1SHOHOU,
							new uint[] { 134, 135, 137, 139, 140, 144, 145, 0 },
							HokenDefined.CM_KASAN,
							HokenDefined.TOTAL_HOUSHA_YAKU, iSame,
							R5SHA6NYU(dShinryouKasan));
			#endregion

			#region それ以外
			HOKEN_ELSE();
			// Any other category is priced directly from the master points, rounded by R4SHA5NYU.
			SBL_SANTEI(rec, rec, logic, R4SHA5NYU(hoken[rec].MASTER_TEN_D()), 1);
			HOKEN_END_IF();
			#endregion
		}
		#endregion
		#region 麻薬等処方回数
		private Int32 COUNT_MAYAKU_SHOHOU_KAISUU()
		{
			// Returns 0 when the current branch is inactive or no flagged drug is found. Otherwise
			// it returns the id_13 value of the located drug record. It reads the rec field, not a
			// parameter.
			if (!HO_FLAG())
			{
				return 0;
			}
			Int32 lc = 0;
			lc = LOCATE_KUSURI(HokenDefined.R_1SHOHOU,
				new uint[] { (uint)hoken[rec].GET_OYA_ID3(), 0 },
				HokenDefined.MA_YAKU | HokenDefined.KAKUSEIZAI | HokenDefined.DOKUYAKU | HokenDefined.KOU_SEISHIN,
				new uint[] { 5851, 0 });
			if (HOKEN_NOT_EXIST(lc))
			{
				return 0;
			}
			return (Int32)hoken[lc].id_13;
		}
		#endregion
		#region 親元が同じのシートをまとめる
		private decimal SBL_COUNT_SUM_LC_SAMEPARENT(Int32 rec, out bool bLastShohou, out decimal dsumAdjusted)
		{
			System.Array SearchRecList = new Int32[5];
			Int32 iParRec = hoken[rec].OYA_REC(); //入力レコードの親元
			
			decimal dTotalSameParent = 0; //親元同一処方集計値
			decimal dTotalTenInNyuCho = 0; // 総合
			
			decimal kasan, dSameTen, dTotalKingaku;

			bLastShohou = false; // 同親元の最後の処方かどうか
			dsumAdjusted = 0;

			// Finds every record sharing the parent's SHOCHI_ID3 and NCODE, including invalid
			// ones, then sums each record's drug points and its existing total amounts.
			Int32 SearchRecCount = SBL_SEARCH_BY_CODE(iParRec, hoken[iParRec].SHOCHI_ID3(), hoken[iParRec].SHOCHI_NCODE(), -1,
					5, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0, ref SearchRecList);

				for (Int32 i = 0; i < SearchRecCount; i++) {
				Int32 current_Rec = (Int32)SearchRecList.GetValue(i);

				// 対象月の薬剤点数
				Int32 temp;
				SBL_COUNT_SUM_LC_DECIMAL2(current_Rec, new uint[] { 134, 135, 137, 139, 140, 144, 145, 0 },
										2,
										 6, 0, 0, 0, 0, 0,
										out temp, out dSameTen, out kasan);

				// 総合
				dTotalTenInNyuCho += SBL_COUNT_SUM_LC_TOTALREC(current_Rec);

				dTotalKingaku = dSameTen;

				// Only sums above 1.5 count. bLastShohou ends true when the parent's own record
				// qualifies and no later qualifying entry in the list has a higher index than the
				// parent.
				if (dTotalKingaku > 1.5M) {
					dTotalSameParent += dTotalKingaku;
					if (iParRec == current_Rec) {
						bLastShohou = true;
						dsumAdjusted = dTotalKingaku;
					}
					if (iParRec < current_Rec) {
						bLastShohou = false;
					}
				}
			}
			/// 親元の最終か
			if (bLastShohou && R5SHA6NYU((decimal)dTotalTenInNyuCho) + R5SHA6NYU((decimal)dsumAdjusted) != R5SHA6NYU(dTotalSameParent)) {
				dsumAdjusted = (decimal)R5SHA6NYU(dTotalSameParent) - (decimal)R5SHA6NYU(dTotalTenInNyuCho); //調整してから返す
			}

			return (dTotalSameParent);
		}
		#endregion
		#region 総合記録のすでに自分のは足しているならスルー
		private decimal SBL_COUNT_SUM_LC_TOTALREC(Int32 loc)
		{
			System.Array lca = new Int32[5];
			// Sums id_sum over the logic-matched records whose kind is CM_KASAN and whose NCODE is
			// at least 30000.
			Int32 cnt = SBL_SEARCH_BY_LC_ARRAY(loc, new uint[] { 134, 135, 137, 139, 140, 144, 145, 0 }, 6, 0, 0,
				0, 0, 0, 0, 0, 0, 0, ref lca);
			decimal total = 0;
			for (Int32 i = 0; i < cnt; i++)
			{
				Int32 lc = (Int32)lca.GetValue(i);
				if (hoken[lc].SHOCHI_ID3() == HokenDefined.CM_KASAN &&
					hoken[lc].SHOCHI_NCODE() >= 30000)
				{
					total = total + CovDecimal(hoken[lc].id_sum);
				}
			}

			return (total);
		}
		#endregion
	}
}
