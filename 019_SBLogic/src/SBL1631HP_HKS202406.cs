/*
 * Decides whether rule logic 1631 adds one of the NCODE_GAIRAIKANRI_KASAN codes to a record, and
 * how large that addition is. Init, ENDDATE and CalcHP simply forward to SBLBaseHP_HKS202406,
 * while the class reports its own logic list, read-past list and phase. CalcHP_Core does its work
 * only when HokenDefined.Hoken7Mode is set. It first derives a divisor, then a KanzenMiman flag
 * and several exclusion records from code searches on rec, and only when nothing blocks does it
 * pick a count and add the divided amount. Conditions are written as
 * HOKEN_IF/HOKEN_ELSE/HOKEN_END_IF calls, which must stay paired in this order.
 */
using System.Drawing.Printing;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using SailBoatLib;
using SBLBase;

namespace SBLogic
{
	[ClassInterface(ClassInterfaceType.None), AutomationProxy(false)]
	public class SBL1631HP_HKS202406
		: SBLBaseHP_HKS202406, SBLBase.ISBLogicHP
	{
		/// <summary>
		/// ParseMyLogic parses this list on each GetLogicsHP call.
		/// </summary>
		private string[] MyLogic = new string[] { "0-1631" };

		/// <summary>
		/// Empty, so ReadPast names no PST numbers to skip.
		/// </summary>
		private string[] MyReadPast = new string[] { };

		private short MySBPhase = SBLBase.HokenDefined.SBPHASE_DEFAULT;

		public SBL1631HP_HKS202406()
		{
		}
		// 利用条件
		public override uint[] GetLogicsHP()
		{
			return ParseMyLogic(MyLogic);
		}

		//起点データが有効でない場合、読み取らないPSTの番号をかえす
		public override string[] ReadPast()
		{
			return MyReadPast;
		}

		//カルテ起動時(レセプト読込カルテにおいて）に行われるカルテ読取前の処理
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

		//レセプト計算実行前の前計算
		public override void CalcHP(
			int AlgoHandle,
			int AlgoRec,
			int Algologic,
			int Algo_Hoken_if_buf
			)
		{
			base.CalcHP(AlgoHandle, AlgoRec, Algologic, Algo_Hoken_if_buf);
		}


		/// <summary>
		/// Braced blocks after HOKEN_IF are ordinary C# blocks that always run. Plain assignments
		/// and C# if statements therefore take effect on every path, and only values passed through
		/// base calls such as SET_NUM and KASAN can follow the HOKEN conditions.
		/// </summary>
		protected override void CalcHP_Core()
		{
			//作業用の変数
			int HokenFutanKaisu = 0;
			int KanzenMiman = 0;
			int CurrentRec = 0;
			int counter = 0;
			// Divisor for the added amount. It starts at 1 and is raised to 2 only in the counting
			// branches below.
			double Keisan_Wari = 0;
			int RousaiKaisuu = 0;
			int Shiharai_Iryohi_Gokei_Gendogaku_Gaku = 0;
			int Shiharai_Iryohi_Gokei_Gendogaku_Kaisuu_sho = 0;
			int Shiharai_Iryohi_Gokei_Gendogaku_Kaisuu_dai = 0;
			int Shiharai_Iryohi_Gokei_Gendogaku_Shuki = 0;
			// Narrowed to byte from GET_NUM_hoken_mode(0), and read only when
			// SBL_CHECK_GAIRAIKANRIKASAN is 1.
			byte Shiharai_Iryohi_Gokei_Sakuin = (byte)GET_NUM_hoken_mode(0);

			uint jinkouJinzou_ginoukensa = 0;

			// With Hoken7Mode off, nothing is computed and no priority is set.
			if (HokenDefined.Hoken7Mode)
			{
				//回答を記憶
				SET_NUM(ref counter, HO_FLAG() ? HokenDefined.SBLF.MI_SBL_GET_RONRI_KEKKA(PHALGO_STRUCT(), rec, logic) : 0);

				//仮設定
				Keisan_Wari = 1;

				HOKEN_IF(CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), HokenDefined.H14_START_DATE, HokenDefined.KEISAN_END_DATE));
				{
					HOKEN_IF(HOKEN_HOUBETSU_isRousai(rec));
					{
						GET_ROUSAI_JUSYIN_KAISUU(out RousaiKaisuu, out Shiharai_Iryohi_Gokei_Gendogaku_Kaisuu_sho, out Shiharai_Iryohi_Gokei_Gendogaku_Kaisuu_dai, out Shiharai_Iryohi_Gokei_Gendogaku_Gaku, HokenDefined.TRUE, HokenDefined.FALSE);
						// From H1509_START_DATE the count is forced to 0, so the next test cannot
						// reach 6 and the divisor stays 1.
						HOKEN_IF(CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), HokenDefined.H1509_START_DATE, HokenDefined.KEISAN_END_DATE));
						{
							SET_NUM(ref RousaiKaisuu, 0);
						}
						HOKEN_END_IF();

						// Before that date, a count of 6 gives divisor 2, while a count of 5 keeps
						// 1.
						HOKEN_IF(RousaiKaisuu >= 6);
						{
							SET_NUM(ref Keisan_Wari, 2);
						}
						HOKEN_END_IF();

					}
					HOKEN_ELSE();
					{
						GET_JYUSHIN_KAISUU(out Shiharai_Iryohi_Gokei_Gendogaku_Kaisuu_sho, out Shiharai_Iryohi_Gokei_Gendogaku_Kaisuu_dai, out Shiharai_Iryohi_Gokei_Gendogaku_Shuki);
						// Non-rousai records start at 2. For example, sho 4 with Shuki 0 keeps 2,
						// while sho 3 or any nonzero Shuki drops it to 1.
						SET_NUM(ref Keisan_Wari, 2);
						HOKEN_IF(Shiharai_Iryohi_Gokei_Gendogaku_Kaisuu_sho <= 3 || Shiharai_Iryohi_Gokei_Gendogaku_Shuki != 0);
						{
							SET_NUM(ref Keisan_Wari, 1);
						}
						HOKEN_END_IF();

						// From H1506_START_DATE the divisor is 1 whatever the counts, and sho is
						// cleared.
						HOKEN_IF(CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), HokenDefined.H1506_START_DATE, HokenDefined.KEISAN_END_DATE));
						{
							SET_NUM(ref Keisan_Wari, 1);
							SET_NUM(ref Shiharai_Iryohi_Gokei_Gendogaku_Kaisuu_sho, 0);
						}
						HOKEN_END_IF();
					}
					HOKEN_END_IF();
				}
				HOKEN_END_IF();

				// This is a direct assignment, so 6090 is set on every path, and from
				// H1509_START_DATE SET_NUM changes it to 6149. This code is searched both in the
				// KanzenMiman test and in the exclusion list.
				jinkouJinzou_ginoukensa = 6090;
				HOKEN_IF(CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), HokenDefined.H1509_START_DATE, HokenDefined.KEISAN_END_DATE));
				{
					SET_NUM(ref jinkouJinzou_ginoukensa, 6149);
				}
				HOKEN_END_IF();

				// KanzenMiman starts TRUE, and any of the next three tests clears it. A cleared
				// value blocks the whole addition through the KanzenMiman != 0 check.
				SET_NUM(ref KanzenMiman, HokenDefined.TRUE);
				HOKEN_IF(CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), HokenDefined.H10_START_DATE, HokenDefined.KEISAN_END_DATE)
					 && HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, jinkouJinzou_ginoukensa, 6, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0))
					 && (ROUJIN_HOKEN_REC(rec) || SEIHO_AGE70OVER_REC(rec)));
				{
					SET_NUM(ref KanzenMiman, HokenDefined.FALSE);
				}
				HOKEN_END_IF();

				HOKEN_IF(GET_HOBETU(rec) == 123);
				{
					SET_NUM(ref KanzenMiman, HokenDefined.FALSE);
				}
				HOKEN_END_IF();

				// A 4128 record is first passed to RedirectLogicHPWHOFLAG and then searched again;
				// its presence also clears KanzenMiman.
				CurrentRec = SBL_SEARCH_1_BY_LC(rec, 4128, 5, 0, 0, 0, 0, 0, 0, 0, 0, 0);
				HOKEN_IF(HOKEN_EXIST(CurrentRec));
				{
					RedirectLogicHPWHOFLAG(CurrentRec, 4128);
				}
				HOKEN_END_IF();

				CurrentRec = SBL_SEARCH_1_BY_LC(rec, 4128, 5, 0, 0, 0, 0, 0, 0, 0, 0, 0);
				HOKEN_IF(HOKEN_EXIST(CurrentRec));
				{
					SET_NUM(ref KanzenMiman, HokenDefined.FALSE);
				}
				HOKEN_END_IF();

				int rec_jinkou_jinzou = -1;
				rec_jinkou_jinzou = SBL_SEARCH_1_BY_LC(rec, 1839, 5, 0, 0, 0, 0, 0, 0, 0, 0, 0);
				// This HOKEN_IF has no braces and closes at the second HOKEN_END_IF below,
				// enclosing both the re-search with R_MUKOU_MUSHI_REC and the 138/142/143 test,
				// which sets NOT_EXIST when none is found.
				HOKEN_IF(HokenDefined.GS.SBL_JINKOUJINZOU_MUKOU_GAIRAIKANRI == 1);
				SET_NUM(ref rec_jinkou_jinzou, SBL_SEARCH_1_BY_LC(rec, 1839, 5, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0));
				HOKEN_IF(HOKEN_EXIST(rec_jinkou_jinzou) && HOKEN_NOT_EXIST(SBL_SEARCH_1_BY_LC_ARRAY(rec_jinkou_jinzou, new uint[] { 138, 142, 143, 0 },  6, 0, 0, 0, 0, 0, 0, 0, 0, 0)));
				{
					SET_NUM(ref rec_jinkou_jinzou, HokenDefined.NOT_EXIST);
				}
				HOKEN_END_IF();

				HOKEN_END_IF();

				int rec_hikaku_iji_ryoyou = SBL_SEARCH_1_BY_LC(rec, 2326, 5, 0, 0, 0, 0, 0, 0, 0, 0, 0);

				// A real C# branch: a result of 1 switches to SBL_SEARCH_1_BY_LC_SAME_ID_KO, 2
				// adds R_SAME_HOKEN3, and any other value keeps the plain search. CheckHokenChigai
				// may be called twice.
				if (CheckHokenChigai(rec) == 1)
				{
					rec_hikaku_iji_ryoyou = SBL_SEARCH_1_BY_LC_SAME_ID_KO(rec, 2326, 5, 0, 0, 0, 0, 0, 0, 0, 0, 0);
				}
				else if (CheckHokenChigai(rec) == 2)
				{
					rec_hikaku_iji_ryoyou = SBL_SEARCH_1_BY_LC(rec, 2326, 5, 0, 0, 0, 0, HokenDefined.R_SAME_HOKEN3, 0, 0, 0, 0);
				}

				int rec_rousai_name = -1;
				// The C# if runs whatever the date test gives, so rec_rousai_name stays -1 unless
				// HO_FLAG is true.
				HOKEN_IF(CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), HokenDefined.H2404_START_DATE, HokenDefined.KEISAN_END_DATE));
				if (HO_FLAG())
				{
					rec_rousai_name = SBL_SEARCH_1_BY_LC(rec, 5924, 6, 0, 0, 0, 0, 0, 0, 0, 0, 0);
				}
				HOKEN_END_IF();


				int rec_impress_file = SBL_SEARCH_1_BY_LC(rec, 4114, 5, 0, 0, 0, 0, 0, 0, 0, 0, 0);

				// Two unbraced HOKEN_IFs nest here and close at the two consecutive HOKEN_END_IF
				// calls before SET_PRITY. The inner one requires every exclusion record to be
				// absent.
				HOKEN_IF(HOKEN_NOT_EXIST(SBL_SEARCH_1_BY_LC(rec, 2327, 5, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0)) && KanzenMiman != 0);
				HOKEN_IF(HOKEN_NOT_EXIST(rec_hikaku_iji_ryoyou)
						 && HOKEN_NOT_EXIST(SBL_SEARCH_1_BY_LC_ARRAY(rec, new uint[]{ 2952, 14141, 0}, 2, 0, 80, 0, 96, 0, 0, 0, 0, 0))
						 && HOKEN_NOT_EXIST(SBL_SEARCH_1_BY_LC(rec, jinkouJinzou_ginoukensa, 6, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0))
						 && HOKEN_NOT_EXIST(rec_jinkou_jinzou)
						 && HOKEN_NOT_EXIST(rec_rousai_name)
						 && HOKEN_NOT_EXIST(rec_impress_file)
						 );
				{

					// From H2004_START_DATE the count follows SBL_CHECK_GAIRAIKANRIKASAN: 2 gives
					// 0, 1 uses CHECK_USER only when Shiharai_Iryohi_Gokei_Sakuin is nonzero, and
					// other values use CHECK_USER. Before that date CHECK_USER is used directly.
					HOKEN_IF(CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), HokenDefined.H2004_START_DATE, HokenDefined.KEISAN_END_DATE));

					HOKEN_IF(HokenDefined.GS.SBL_CHECK_GAIRAIKANRIKASAN == 2);
					{
						SET_NUM(ref HokenFutanKaisu, 0);
					}
					HOKEN_ELSE_IF(HokenDefined.GS.SBL_CHECK_GAIRAIKANRIKASAN == 1);
					{
						HOKEN_IF(Shiharai_Iryohi_Gokei_Sakuin != 0);
						{
							SET_NUM(ref HokenFutanKaisu, CHECK_USER(HokenDefined.halgo1_tmpstr1));
						}
						HOKEN_ELSE();
						{
							SET_NUM(ref HokenFutanKaisu, 0);
						}
						HOKEN_END_IF();
					}
					HOKEN_ELSE();
					{
						SET_NUM(ref HokenFutanKaisu, CHECK_USER(HokenDefined.halgo1_tmpstr1));
					}
					HOKEN_END_IF();

					HOKEN_ELSE();
					SET_NUM(ref HokenFutanKaisu, CHECK_USER(HokenDefined.halgo1_tmpstr1));
					HOKEN_END_IF();

					// A zero count, or G_mado_keisan_ct other than 1, means no KASAN call takes
					// effect.
					HOKEN_IF(HokenDefined.G_mado_keisan_ct == 1 && HokenFutanKaisu != 0);
					{
						// Hospitals without a 6001 record use GETTEN_CODE variant 1, and clinics
						// or hospitals with 6001 use variant 2. Records outside ROUJIN_HOKEN_REC
						// and SEIHO_AGE70OVER_REC use variant 3 with TEN_GAIRAIKANRI_KASAN.
						HOKEN_IF(ROUJIN_HOKEN_REC(rec) || SEIHO_AGE70OVER_REC(rec));
						{
							HOKEN_IF(HokenDefined.BYOUIN_OR_SHINRYOU == HokenDefined.HALGO_BYOUIN && HOKEN_NOT_EXIST(SBL_SEARCH_1_BY_LC(rec, 6001, 6, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0)));
							{
								// From H1804_START_DATE the amount goes to the ROU_BYOIN code, and
								// earlier dates use NCODE_GAIRAIKANRI_KASAN with the same source
								// value. The GETTEN_CODE result is divided by Keisan_Wari before
								// R4SHA5NYU; for example, 52 with divisor 2 gives 26.
								HOKEN_IF(CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), HokenDefined.H1804_START_DATE, HokenDefined.KEISAN_END_DATE));
								KASAN(HokenDefined.SAISHINMIN, HokenDefined.NCODE_GAIRAIKANRI_KASAN_ROU_BYOIN, R4SHA5NYU(GETTEN_CODE(HokenDefined.SAISHINMIN, HokenDefined.NCODE_GAIRAIKANRI_KASAN, 1, (double)HokenDefined.TEN_GAIRAIKANRI_KASAN_ROU_BYOIN()) / Keisan_Wari));
								HOKEN_ELSE();
								KASAN(HokenDefined.SAISHINMIN, HokenDefined.NCODE_GAIRAIKANRI_KASAN, R4SHA5NYU(GETTEN_CODE(HokenDefined.SAISHINMIN, HokenDefined.NCODE_GAIRAIKANRI_KASAN, 1, (double)HokenDefined.TEN_GAIRAIKANRI_KASAN_ROU_BYOIN()) / Keisan_Wari));
								HOKEN_END_IF();
							}
							HOKEN_ELSE();
							{
								// Same date split for the ROU_SINRYO code, using GETTEN_CODE
								// variant 2.
								HOKEN_IF(CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), HokenDefined.H1804_START_DATE, HokenDefined.KEISAN_END_DATE));
								KASAN(HokenDefined.SAISHINMIN, HokenDefined.NCODE_GAIRAIKANRI_KASAN_ROU_SINRYO, R4SHA5NYU(GETTEN_CODE(HokenDefined.SAISHINMIN, HokenDefined.NCODE_GAIRAIKANRI_KASAN, 2, (double)HokenDefined.TEN_GAIRAIKANRI_KASAN_ROU_SINRYO()) / Keisan_Wari));
								HOKEN_ELSE();
								KASAN(HokenDefined.SAISHINMIN, HokenDefined.NCODE_GAIRAIKANRI_KASAN, R4SHA5NYU(GETTEN_CODE(HokenDefined.SAISHINMIN, HokenDefined.NCODE_GAIRAIKANRI_KASAN, 2, (double)HokenDefined.TEN_GAIRAIKANRI_KASAN_ROU_SINRYO()) / Keisan_Wari));
								HOKEN_END_IF();
							}
							HOKEN_END_IF();
						}
						HOKEN_ELSE();
						{
							KASAN(HokenDefined.SAISHINMIN, HokenDefined.NCODE_GAIRAIKANRI_KASAN, R4SHA5NYU(GETTEN_CODE(HokenDefined.SAISHINMIN, HokenDefined.NCODE_GAIRAIKANRI_KASAN, 3, (double)HokenDefined.TEN_GAIRAIKANRI_KASAN()) / Keisan_Wari));
						}
						HOKEN_END_IF();
					}
					HOKEN_END_IF();
				}
				HOKEN_END_IF();
				// Closes the outer KanzenMiman test. The SET_PRITY call after it runs whenever
				// Hoken7Mode is on, passing logic followed by 0 with a count of 2.
				HOKEN_END_IF();

				//優先順位の設定
				SET_PRITY(new uint[] { logic, 0 }, 2, rec);
			}
		}
	}
}
