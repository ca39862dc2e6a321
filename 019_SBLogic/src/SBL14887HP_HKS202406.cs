/*
 * Evaluates logic 14887. The logic is voided when the patient is an inpatient or a 1000 record
 * exists. Otherwise SBL_MUKOU_KO_LC_ID1_REI_REIS applies exclusion code 992 using the two
 * zero-terminated code lists. Each outpatient 1058 record with matching insurance and no 5895
 * record is then voided under 992, together with any generic-name kasan attached to it. Finally a
 * CM_KASAN record with code 355 on rec is voided under its own logic_code2.
 */
using System;
using System.Runtime.InteropServices;
using SailBoatLib;
using SBLBase;

namespace SBLogic
{
    /// <summary>
    ///   14887 小児科特定疾患カウンセリング料(初回)
    /// </summary>
    [AutomationProxy(false)]
    [ClassInterface(ClassInterfaceType.None)]
    public class SBL14887HP_HKS202406 : SBLBaseHP_HKS202406, ISBLogicHP
    {
        private string[] MyLogic = { "0-14887" };
        /// <summary>
        /// Handed out unchanged by ReadPast.
        /// </summary>
        private string[] MyReadPast = { "4709,月,0,1,1000,0,0,0,1", "14887,月,0,1,5895,0,0,0,1", "14887,月,3,1,18549,0,0,0,1" };
        private short MySBPhase = HokenDefined.SBPHASE_DEFAULT;

        public SBL14887HP_HKS202406()
        {
        }

        public override uint[] GetLogicsHP()
        {
            return this.ParseMyLogic(MyLogic);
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

        public override void CalcHP(int AlgoHandle, int AlgoRec, int Algologic, int Algo_Hoken_if_buf)
        {
            base.CalcHP(AlgoHandle, AlgoRec, Algologic, Algo_Hoken_if_buf);
        }

        protected override void CalcHP_Core()
        {
            SailBoatLib.IMCINF07 HC07;
            HC07 = HokenDefined.HC07;

            int pos = -1;
            // The search result decides the invalid branch below; pos is reused later as the
            // loop's record index.
            pos = base.SBL_SEARCH_1_BY_LC(rec, 1000, 5, 0, 0, 0, 0, 0, 0, 0, 0, 0);
            //========================================================================================
            //入院中または続剤が存在
            //========================================================================================
            HOKEN_IF(IS_NYUIN(rec) || HOKEN_EXIST(pos));
            {
                SBL_JYOUTAI_KETUSTEI(rec, logic, HokenDefined.HO_MUKOU);
            }
            HOKEN_ELSE();
            {
                // Exclusion check using code 992. Both code lists end with a 0 entry, and the
                // flags limit it to outpatient records under the same third insurance.
                SBL_MUKOU_KO_LC_ID1_REI_REIS(rec, logic, 992,
                    new uint[] { logic, 981, 997, 4731, 4873, 1942, 14928, 4709, 1841, 14087, 16753, 16387, 16388, 0 },
                    new uint[] { 4731, 5895, 1000, 1001, 1058, 1510, logic, 0 },
                    (uint[])null,
                    2,
                    0,
                    80,
                    0,
                    96,
                    HokenDefined.R_GAIRAI_REC | HokenDefined.R_SAME_HOKEN3);

                // Buffer that receives the positions found by the 1058 search; num gives how many
                // entries are filled.
                Array input = new int[10];
                int num = SBL_SEARCH_BY_LC(rec, 1058, 2, 0, 80, 0, 96, HokenDefined.R_GAIRAI_REC, 0, 0, 0, 0, ref input);
                for (int i = 0; i < num; i++)
                {
                    pos = (int)input.GetValue(i);
                    // 保険の一致条件
                    if (CheckHokenChigai(rec) == 1)
                    {
                        // Mode 1 skips a 1058 record whose id_ko differs from rec's; mode 2
                        // compares main insurance handles. Any other mode applies no insurance
                        // filter.
                        if ((hoken[rec].id_ko != hoken[pos].id_ko)) continue;
                    }
                    else if (CheckHokenChigai(rec) == 2)
                    {
                        if (GetMainHohandle(rec) != GetMainHohandle(pos)) continue;
                    }

                    // Only a 1058 record with no 5895 record is voided.
                    if (HOKEN_NOT_EXIST(SBL_SEARCH_1_BY_LC(pos, 5895, 6, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0)))
                    {
                        // Looks for either generic-name kasan code; all three arrays end with a 0
                        // entry.
                        int pos_kk = SBL_SEARCH_1_BY_CODE_ARRAY(pos,
                            new int[] { HokenDefined.CM_KASAN, HokenDefined.CM_KASAN, 0 },
                            new int[] { HokenDefined.CM_IPPANMEI_KASAN1, HokenDefined.CM_IPPANMEI_KASAN2, 0 },
                            new int[] { -1, -1, 0 },
                            6, 0, 0, 0, 0, 0, 0, 0, 0, 0);
                        if (HOKEN_EXIST(pos_kk))
                        {
                            // The found kasan is voided under its own logic_code2, in the same
                            // result set as rec.
                            HC07.MI_SETRONRIKEKKA(PHALGO_STRUCT(), rec, RET_HO_FLAG(), pos_kk, (int)hoken[pos_kk].logic_code2, HokenDefined.HO_MUKOU);
                        }
                        HC07.MI_SETRONRIKEKKA(PHALGO_STRUCT(), rec, RET_HO_FLAG(), pos, 992, HokenDefined.HO_MUKOU);
                    }
                }
                // Finds a CM_KASAN record with code 355 at rec and voids it under its own
                // logic_code2.
                int pos_rihabiri = SBL_SEARCH_1_BY_CODE_ARRAY(rec,
                    new int[] { HokenDefined.CM_KASAN, HokenDefined.CM_KASAN, 0 },
                    new int[] { 355, 0 },
                    new int[] { -1, -1, 0 },
                    5, 0, 0, 0, 0, 0, 0, 0, 0, 0);
                if (HOKEN_EXIST(pos_rihabiri))
                {
                    HC07.MI_SETRONRIKEKKA(PHALGO_STRUCT(), rec, RET_HO_FLAG(), pos_rihabiri, (int)hoken[pos_rihabiri].logic_code2, HokenDefined.HO_MUKOU);
                }
            }
            HOKEN_END_IF();
        }
    }
}
