/*
 * Evaluates logic 4343 on an outpatient record. It is charged with the master points when the
 * calculation date is in range, no 5907 record is found, and a 6083 record is found by a search
 * made with R_MUKOU_MUSHI_REC; otherwise it is set to HO_MUKOU. Inside the charging branch a
 * warning is issued first when the record's parent is not SHOHOUSENMIN, no HO_HYOUKA result is set
 * and id_hogai is 0.
 */
using SailBoatLib;
using SBLBase;

namespace SBLogic
{
    /// <summary>
    /// 特定疾患処方管理加算
    /// </summary>
    [System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None), System.Runtime.InteropServices.AutomationProxy(false)]
    public class SBL4343HP_HKS202406 : SBLBaseHP_HKS202406, ISBLogicHP
    {
        /// <summary>
        /// このメソッドで判定するレセプト電算コードを配列に保存
        /// </summary>
        string[] MyLogic = new string[] { "0-4343" };
        /// <summary>
        /// このロジックで処理される遡及情報の、遡及元の電算コードを保存
        /// </summary>
        string[] MyReadPast = new string[] { };
        /// <summary>
        /// SBPhaseメソッドの戻り値を保存
        /// </summary>
        short MySBPhase = SBLBase.HokenDefined.SBPHASE_DEFAULT;

        /// <summary>
        /// 引数で与えられたロジックのリストを返却する
        /// </summary>
        /// <returns>ロジック番号のリスト</returns>
        public override uint[] GetLogicsHP()
        {
            return ParseMyLogic(MyLogic);
        }

        public override string[] ReadPast()
        {
            return MyReadPast;
        }

        /// <summary>
        /// この判定が組み込まれエンジンが使用される前に、評価に使用するパラメータを初期化する。
        /// </summary>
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

        // 特定疾患処方管理加算
        public override void CalcHP(int AlgoHandle, int AlgoRec, int Algologic, int Algo_Hoken_if_buf)
        {
            base.CalcHP(AlgoHandle, AlgoRec, Algologic, Algo_Hoken_if_buf);
        }

        protected override void CalcHP_Core()
        {
            int erflg = 0;

            // erflg takes the stored evaluation result for rec and this logic only when HO_FLAG()
            // is set, and is 0 otherwise, so the HO_HYOUKA test below only sees results already
            // recorded.
            SET_NUM(ref erflg, HO_FLAG() ? SBLF.MI_SBL_GET_RONRI_KEKKA(PHALGO_STRUCT(), rec, logic) : 0);

            // All four conditions must hold; CHECK_KEISAN_HANNI checks that the date lies between
            // H8_START_DATE and KEISAN_END_DATE.
            HOKEN_IF(CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), HokenDefined.H8_START_DATE, HokenDefined.KEISAN_END_DATE)
                  && HOKEN_NOT_EXIST(SBL_SEARCH_1_BY_LC(rec, 5907, 6, 0, 0, 0, 0, 0, 0, 0, 24, 24))
                  && HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 6083, 6, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0))
                  && hoken[rec].IS_GAIRAI());

            HOKEN_IF(hoken[rec].GET_OYA_ID3() != HokenDefined.SHOHOUSENMIN
                  && (erflg & HokenDefined.HO_HYOUKA) == 0
                  && hoken[rec].id_hogai == 0);
            // When SBL_NUM_MESSAGEBOX is set, the message is prefixed with SBLogic:4343:01.
            string msg = (HokenDefined.GS.SBL_NUM_MESSAGEBOX ? "SBLogic:4343:01 " : "") + "「処方せん料(特定疾患処方管理加算)」は、「処方せん料」の下に入力してください。";
            OUT_WARNINGMSG(msg);

            // Closes only the warning condition; the charge below belongs to the outer condition
            // and runs whether or not the warning was shown.
            HOKEN_END_IF();

            // Charges with the record's master points from MASTER_TEN.
            SBL_SANTEI_CK(rec, 5, 0, 0, 0, 0, 1,
                          logic, hoken[rec].MASTER_TEN());

            HOKEN_ELSE();
            SBL_JYOUTAI_KETUSTEI(rec, logic, HokenDefined.HO_MUKOU);

            HOKEN_END_IF();
        }
    }// end of class SBL4343
}
