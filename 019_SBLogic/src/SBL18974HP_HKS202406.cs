/*
 * Overrides for Init, ENDDATE and CalcHP hand straight to the base class, and GetLogicsHP,
 * ReadPast and SBPhase return values built from this class's fields. CalcHP_Core holds the rule.
 * For record rec, it searches by 16843 with value 8. If that search finds a hit, IS_NYUIN is
 * false, and IS_JIKANGAI, IS_KYUJITU or IS_SHINYA is true, it looks for code 173-28405-0 and
 * passes it to SBL_SANTEI when found or to SBL_KASAN_AND_SETLOC when not.
 */
using System;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using SBLBase;

namespace SBLogic
{
    [ClassInterface(ClassInterfaceType.None)]
    [AutomationProxy(false)]
    public class SBL18974HP_HKS202406 : SBLBaseHP_HKS202406, ISBLogicHP
    {
        /// <summary>
        /// GetLogicsHP runs this through ParseMyLogic on every call instead of caching the result.
        /// </summary>
        private string[] MyLogic = { "0-18974" };
        /// <summary>
        /// Left empty, so ReadPast returns a zero-length array, not null.
        /// </summary>
        private string[] MyReadPast = { };
        private Int16 MySBPhase = HokenDefined.SBPHASE_DEFAULT;

        public SBL18974HP_HKS202406()
        {
        }

        public override UInt32[] GetLogicsHP()
        {
            return ParseMyLogic(MyLogic);
        }
        public override string[] ReadPast()
        {
            return MyReadPast;
        }

        /// <summary>
        /// InitDonwLoadから呼ばれる初期化ルーチン
        /// </summary>
        /// <param name="oVT">エラー時にメッセージを付加するオブジェクト（大抵はString型）</param>
        public override void Init(object[] oVT)
        {
            base.Init(oVT);
        }

        /// <summary>
        /// 初期化時に各加算が制限に達したら、COMMITする
        /// </summary>
        /// <returns></returns>
        public override Int64 ENDDATE()
        {
            return base.ENDDATE();
        }

        /// <summary>
        /// SBPHASEを返す
        /// </summary>
        /// <returns></returns>
        public override Int16 SBPhase()
        {
            return MySBPhase;
        }

        /// <summary>
        /// 基本加算
        /// </summary>
        /// <param name="AlgoHandle">算定ロジック管轄ハンドル</param>
        /// <param name="AlgoRec">算定対象レコード番号</param>
        /// <param name="Algologic">医科固定=0</param>
        /// <param name="Algo_Hoken_if_buf">算定ロジック内保険処理ハンドル</param>
        public override void CalcHP(Int32 AlgoHandle, Int32 AlgoRec, Int32 Algologic, Int32 Algo_Hoken_if_buf)
        {
            base.CalcHP(AlgoHandle, AlgoRec, Algologic, Algo_Hoken_if_buf);
        }

        protected override void CalcHP_Core()
        {
            Int32 Num/*201305/InhMod1*/;
			Num/*201305/InhMod1*/ = SBL_SEARCH_1_BY_LC( rec, 16843/*剤型*/, 8/*外用*/, 0, 0, 0, 0, 0, 0, 0, 0, 0);
			// C# runs each braced block below unconditionally, so any branching rests on these
			// HOKEN_IF, HOKEN_ELSE and HOKEN_END_IF calls, which must stay matched and nested.
			HOKEN_IF(HOKEN_EXIST(Num/*201305/InhMod1*/));
			{
				HOKEN_IF(!(hoken[rec].IS_NYUIN()) && (hoken[rec].IS_JIKANGAI() || hoken[rec].IS_KYUJITU() || hoken[rec].IS_SHINYA()));
				{
					// This overwrites Num, the result of the first search.
					Num/*201305/InhMod1*/ = SBL_SEARCH_1_BY_CODE_AND_LC( rec, 173, 28405, 0, 5867/*ハキが舌に付着した場合加算*/, 6,
						0, 0, 0, 0, 0,  0, 0, 0, 0);
					HOKEN_IF(HOKEN_EXIST(Num/*201305/InhMod1*/));
					{
						// Both branches get points from GETTEN_CODE with the same arguments; this
						// one casts them to int, the other to double.
						SBL_SANTEI(Num/*201305/InhMod1*/, rec, 5867/*200602/InhMod2*//*【己】検１１９２コードに置換えて、整理番号は直に指定*/, (int)GETTEN_CODE(173, 28405, 0, 200), 2);
					}
					HOKEN_ELSE();
					{
						// Num and rec are passed by ref, so this call may change them.
						SBL_KASAN_AND_SETLOC(173, 28405,(double)GETTEN_CODE(173, 28405, 0, 200), ref Num/*201305/InhMod1*/, ref rec);
					}
					HOKEN_END_IF();
				}
				HOKEN_END_IF();
			}
            HOKEN_END_IF();
        }
    }
}
