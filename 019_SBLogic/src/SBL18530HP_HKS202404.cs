/*
 * Applies invalidation rules for child logic 992 instead of charging anything. It first hands the
 * trigger lists to MUKOU_KO_LC_ID1_REI_REIS. It then marks 992 invalid on each 1406 hit that lacks
 * a 5895 record. Finally, for every 14110 or 1925 hit, it marks 992 invalid on each record with
 * one of the listed codes from 134 to 145.
 */
using System;
using System.Data;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using SBLBase;

namespace SBLogic
{
    /// <summary>
    /// Class  SBL18530HP_HKS202404:SB_L(18528)->SUB(18530).
    /// </summary>
    [ClassInterface(ClassInterfaceType.None)]
    [AutomationProxy(false)]
    public class SBL18530HP_HKS202404 : SBLBaseHP_HKS202404, ISBLogicHP
    {
        //SB_Lのロジック番号配列MyLogic
        String[] MyLogic = new string[] { "0-18528" };
        //解析過去レコード
        String[] MyReadPast = new string[] { "" };

        //SBフェーズ
        short MySBPhase = HokenDefined.SBPHASE_DEFAULT;

        /// <summary>
        ///  SB_Lのロジック番号配列MyLogicのグェッター
        /// </summary>
        /// <returns>
        /// 戻り値 : ロジック番号の配列</returns> 
        public override uint[] GetLogicsHP() { return ParseMyLogic(MyLogic); }

        /// <summary>
        ///  解析で必要と考えられる過去レコードを取得
        /// </summary>
        /// <returns>
        /// 戻り値 : 過去レコード定義の配列
        /// </returns>
        public override string[] ReadPast() { return MyReadPast; }

        public override void Init(object[] oVT) { base.Init(oVT); }
        
        public override long ENDDATE() { return base.ENDDATE(); }

        public override short SBPhase() { return MySBPhase; }

        public override void CalcHP(int AlgoHandle, int AlgoRec, int Algologic, int Algo_Hoken_if_buf) { base.CalcHP(AlgoHandle, AlgoRec, Algologic, Algo_Hoken_if_buf); }

        protected override void CalcHP_Core()
        {
            /* 本文 */
            int R_TRG = HokenDefined.R_1RAIIN;
            uint LOGIC_TRG = logic;
            int YOBI_1_MEN = 992;
            int _REC;
            Array TmpRecs = new int[5];
            int Recs_Count, i_;
            int REC_JUSHIN;
            Array TmpRecs2 = null;
            int Recs_Count2, j_;
            int REC_ALL_JUSHIN;
            // Every logic list in this method ends with a 0 entry, including the arrays passed to
            // SBL_SEARCH_BY_LC_ARRAY, so new codes belong before it.
            uint[] LCs = { HokenDefined.SHIDOU, HokenDefined.TONHUKU, HokenDefined.GAIYOU, HokenDefined.CHUYAKU, HokenDefined.CHUSHA, HokenDefined.SHOCHI, HokenDefined.KENSA, HokenDefined.GAZOU, 0 }; 
            // Starts with the logic this run was called with, followed by 997 and 16456.
            uint[] LCTRG = { logic, 997, 16456, 0 };
            uint[] LCTRG2 = { logic, 5895, 0 };

            // Runs before the loops below, with R_TRG and child logic 992 as the target.
            this.MUKOU_KO_LC_ID1_REI_REIS(R_TRG, LOGIC_TRG, (uint)YOBI_1_MEN, LCs, LCTRG, LCTRG2);

            _REC = rec;

            //再診算定可能歯科疾患があれば算定
            Recs_Count = this.SBL_SEARCH_BY_LC(_REC, 1406, 5, 0, 0, 0, 0, 0, 0, 0, 0, 0, ref TmpRecs);
            // TmpRecs is a fixed five-slot array and this loop walks only the Recs_Count hits,
            // so unused slots are not visited.
            for (i_ = 0; i_ < Recs_Count; i_++)
            {
                int REC_IKI = (int)TmpRecs.GetValue(i_);
                // Only hits with no 5895 record get 992 invalidated; hits that have one keep it.
                if (!HOKEN_EXIST(SBL_SEARCH_1_BY_LC(REC_IKI, 5895, 6, 0, 0, 0, 0, 0, 0, 0, 0, 0))){
                    SBL_JYOUTAI_KETUSTEI(REC_IKI, (uint)YOBI_1_MEN, HokenDefined.HO_MUKOU);
                }
            }

            _REC = rec;
            
            Recs_Count = this.SBL_SEARCH_BY_LC_ARRAY(_REC, new uint[] { 14110, 1925, 0 }, 5, 0, 0, 0, 0, 0, 0, 0, 0, 0, ref TmpRecs);
            for (i_ = 0; i_ < Recs_Count; i_++)
            {
                REC_JUSHIN = (int)TmpRecs.GetValue(i_);
                // A fresh five-slot array for each outer hit keeps the indexes from an earlier hit
                // out of this search, and Recs_Count2 bounds the inner walk.
                TmpRecs2 = new int[5];
                Recs_Count2 = this.SBL_SEARCH_BY_LC_ARRAY(REC_JUSHIN, new uint[] { 134, 135, 137, 139, 140, 144, 145, 0 }, 6, 0, 0, 0, 0, 0, 0, 0, 0, 0, ref TmpRecs2);
                for (j_ = 0; j_ < Recs_Count2; j_++)
                {
                    REC_ALL_JUSHIN = (int)TmpRecs2.GetValue(j_);
                    // Every record found gets 992 invalidated; unlike the first loop, there is no
                    // exemption check.
                    SBL_JYOUTAI_KETUSTEI(REC_ALL_JUSHIN, (uint)YOBI_1_MEN, HokenDefined.HO_MUKOU);
                }
            }

            /* END 本文 */
        }
    }
}
