/*
 * Adds a newborn or infant surcharge to the current record under one logic. A newborn uses rate 1
 * and code 366 when HC07 has a name for it, and CM_SHOCHI_SHOU otherwise. A record whose age is
 * under 3 uses rate 0.7, and its amounts are drawn from two test-total records when both were
 * found. rec is reread from REC() after additions, and priority 2 is set on the added record and
 * finally on rec.
 */
using System;
using System.Runtime.InteropServices;
using SBLBase;
using System.ComponentModel.Design;
using System.Runtime.CompilerServices;
using SailBoatLib;

namespace SBLogic
{
    [ClassInterface(ClassInterfaceType.None), AutomationProxy(false)]
    public class SBL1908HP_HKS202406 : SBLBaseHP_HKS202406, ISBLogicHP
    {
        private string[] MyLogic = new string[] { "0-1908" };
        private string[] MyReadPast = new string[] { };
        private short MySBPhase = HokenDefined.SBPHASE_DEFAULT;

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

        public override Int64 ENDDATE()
        {
            return base.ENDDATE();
        }


        public override short SBPhase()
        {
            return MySBPhase;
        }
       
        public override void CalcHP(int AlgoHandle, int AlgoRec, int Algologic, int Algo_Hoken_if_buf)
        {

            //宣言なし
            base.CalcHP(AlgoHandle, AlgoRec, Algologic, Algo_Hoken_if_buf);
        }

        protected override void CalcHP_Core()
        {
            //宣言
            
            int y_nensyu = 0;
            int nissu = 0;
            String strbuf = "";
            int shinseiji_rec = HokenDefined.NOT_EXIST;
            double num_kasan = 0d;
            
            // This is the infant age limit: NENREI() must be below 3, so ages 0, 1 and 2 qualify.
            SET_NUM(ref y_nensyu, 3);

            int shinseiji_kasan_rec= HokenDefined.NOT_EXIST;
            int sekkai_total_rec_2= HokenDefined.NOT_EXIST;
            // In Hoken7Mode both searches are skipped and the two records stay
            // HokenDefined.NOT_EXIST, which is the value the HOKEN_EXIST checks below then see.
            if( ! (HokenDefined.Hoken7Mode))
            {
                shinseiji_kasan_rec = this.SBL_SEARCH_1_BY_CODE_AND_LC(rec, HokenDefined.CM_KASAN, HokenDefined.TOTAL_KENSA1_BASE, -1, 1101, 6, 0, 0, 0, 0, 0, 0, 0, 0, 0);
                sekkai_total_rec_2 = this.SBL_SEARCH_1_BY_CODE_AND_LC(rec, HokenDefined.CM_KASAN, HokenDefined.TOTAL_KENSA2_BASE, -1, 1101, 6, 0, 0, 0, 0, 0, 0, 0, 0, 0);
            }
            
            HOKEN_IF(hoken[rec].IsSHINSEIJI());
            
            SET_NUM(ref num_kasan, 1);
            SET_NUM(ref strbuf, "新生児加算");
            // Code 366 needs both HO_FLAG() and a non-empty KU name from HC07. If either is
            // missing, the surcharge goes under CM_SHOCHI_SHOU and SETDENCD_LOC is also applied
            // with 1.
            if(HO_FLAG() && !String.IsNullOrEmpty(HokenDefined.HC07.GetKUName((short)HokenDefined.CM_KASAN, 366)))
            {
                KASAN_AND_SETLOC_STR(HokenDefined.CM_KASAN, 366, HokenDefined.HC03.FI_cm_sum_shoteitenwrate(PHALGO_STRUCT(), rec, 1, num_kasan), ref shinseiji_rec, strbuf);
                //ポストマスタ未検索で入力コードの場合、コード停止加算で算定ってできないのでこんな感じ
                rec = REC();
                SET_PRITY(new uint[]{logic, 0}, 2, shinseiji_rec);
            }
            else
            {
                KASAN_AND_SETLOC_STR(HokenDefined.CM_KASAN, HokenDefined.CM_SHOCHI_SHOU, HokenDefined.HC03.FI_cm_sum_shoteitenwrate(PHALGO_STRUCT(), rec, 1, num_kasan), ref shinseiji_rec, strbuf);
                //ポストマスタ未検索で入力コードの場合、コード停止加算で算定ってできないのでこんな感じ
                if(HO_FLAG()) { rec = REC(); }
                this.SETDENCD_LOC(shinseiji_rec, 1);

                SET_PRITY(new uint[]{logic, 0}, 2, shinseiji_rec);
            }
            // rec may already have been replaced by REC() above, and the age is read from that
            // record at the moment this line runs.
            HOKEN_ELSE_IF(hoken[rec].NENREI()<y_nensyu);

                SET_NUM(ref num_kasan, 0.7);
                SET_NUM(ref strbuf, "乳幼児加算");
                // The default infant amount is FI_cm_sum_shoteitenwrate on rec at rate 0.7. It is
                // overridden below when both test-total records exist.
                SET_NUM(ref nissu, HokenDefined.HC03.FI_cm_sum_shoteitenwrate(PHALGO_STRUCT(), rec, 1, num_kasan));
            
                HOKEN_IF(HOKEN_EXIST(shinseiji_kasan_rec) && HOKEN_EXIST(sekkai_total_rec_2));
                    if (HO_FLAG())
                    {
                        // This override comes from the first test-total record: an id_sum of 100
                        // gives 100 * 0.7 = 70, which is then passed to R4SHA5NYU.
                        nissu = R4SHA5NYU(hoken[shinseiji_kasan_rec].id_sum * num_kasan);
                    }
                    HOKEN_END_IF();
                    
                // The infant addition sits under nissu > 0 and closes at the HOKEN_END_IF just
                // before the final SET_PRITY on rec.
                HOKEN_IF(nissu > 0);
                        KASAN_AND_SETLOC_STR(HokenDefined.CM_KASAN, HokenDefined.CM_SHOCHI_SHOU, nissu, ref shinseiji_rec, strbuf);
                        if(HO_FLAG())
                        {
                            rec = REC();
                        }
                        HOKEN_IF(HOKEN_EXIST(shinseiji_kasan_rec) && HOKEN_EXIST(sekkai_total_rec_2));
                            if(HO_FLAG())
                            {
                                // The second amount comes from the other test-total record at the
                                // same 0.7 rate. It is added under TOTAL_KENSA3_BASE into the same
                                // shinseiji_rec and then given the CM_SHOCHI_SHOU code.
                                nissu = R4SHA5NYU(hoken[sekkai_total_rec_2].id_sum * num_kasan);
                                KASAN_AND_SETLOC(HokenDefined.CM_KASAN, HokenDefined.TOTAL_KENSA3_BASE, nissu, ref shinseiji_rec);
                                this.SETDENCD_CODE(shinseiji_rec, HokenDefined.CM_KASAN, (ushort)HokenDefined.CM_SHOCHI_SHOU, 0);
                            }
                        HOKEN_END_IF();
                    HOKEN_END_IF();
                    SET_PRITY(new uint[]{logic, 0}, 2, shinseiji_rec);
                HOKEN_END_IF();
            // This runs after the whole newborn or infant chain, so rec here holds the value left
            // by any REC() reassignment above.
            SET_PRITY(new uint[] { logic, 0 }, 2, rec);
        }
    }
}
