/*
 * Prices the current record at one of two GETTEN_LOC levels, chosen by the siftCount that
 * SBL_COUNT_SUM_LC_COMEH_DAYS2 returns for this logic plus 4212, 16323 and 16604. It then runs a
 * second count over this logic and 4212, and adds a CM_KASAN addition when NENREI() is below 6.
 * Each choice is framed by HOKEN_IF/HOKEN_ELSE/HOKEN_END_IF calls around plain brace blocks that
 * C# always runs, so which arm takes effect rests with the state those calls keep.
 */
using System;
using System.Runtime.InteropServices;
using SBLBase;
using SailBoatLib;

namespace SBLogic
{
	[ClassInterface(ClassInterfaceType.None)]
	[System.Runtime.InteropServices.AutomationProxy(false)]
    public class SBL4213HP_HKS202406 : SBLBaseHP_HKS202406, ISBLogicHP
    {
        private String[] MyLogic = new String[]
        {
            "0-4213",
        };

        private String[] MyReadPast = new String[] 
        {
            "4213,週,0,1,4213,0,0,0,1",
            "4213,週,0,1,4212,0,0,0,1",
            "4213,週,0,1,16604,0,0,0,1",
            "4213,週,0,1,16323,0,0,0,1",
        };

        private short MySBPhase = HokenDefined.SBPHASE_DEFAULT;

        public SBL4213HP_HKS202406()
            : base()
        {

        }

        public override UInt32[] GetLogicsHP()
        {
            return base.ParseMyLogic(MyLogic);
        }

        public override String[] ReadPast()
        {
            return MyReadPast;
        }

        public override void Init(Object[] oVT)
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

        public override void CalcHP(Int32 AlgoHandle, Int32 AlgoRec, Int32 Algologic, Int32 Algo_Hoken_if_buf)
        {
            base.CalcHP(AlgoHandle, AlgoRec, Algologic, Algo_Hoken_if_buf);
        }

        protected override void CalcHP_Core()
        {
            Int32 wCount = 0;
            float wSum = 0F;
            Int32 wRec = 0;
            Int32 siftDays = 0;
            Int32 siftCount = 0;
            // Slot 0 becomes the current logic before the call, so the count covers that logic
            // along with 4212, 16323 and 16604. The array ends with a 0 entry.
            UInt32[] oyarogic_array = new UInt32[] { 0, 4212, 16323, 16604, 0 };

            oyarogic_array[0] = logic;
            SBL_COUNT_SUM_LC_COMEH_DAYS2(rec, oyarogic_array, 1, 3, 0, 112, 0, 0, 0, 0, 0, out wCount, out wSum, out siftDays, out siftCount);

            // A siftCount of 3 or less prices at GETTEN_LOC index 0 with TEN_ZAITA_MAKKIKANGO21. A
            // count of 4 or more uses index 1 with TEN_ZAITA_MAKKIKANGO22 and also calls
            // SETDENCD_LOC with 1.
            HOKEN_IF(siftCount < 4);
            {
            	SBL_SANTEI(rec, rec, logic, (Int32)GETTEN_LOC(rec, 0, (Single)HokenDefined.TEN_ZAITA_MAKKIKANGO21()), 1);
            }
            HOKEN_ELSE();
            {
            	SBL_SANTEI(rec, rec, logic, (Int32)GETTEN_LOC(rec, 1, (Single)HokenDefined.TEN_ZAITA_MAKKIKANGO22()), 1);
            	SETDENCD_LOC(rec, 1);
            }
            HOKEN_END_IF();

            SBL_COUNT_SUM_LC(rec, new UInt32[] { logic, 4212, 0 }, 1, 3, -1, 112, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, out wCount, out wSum);

            //===============================================
            //年齢加算
            //===============================================
            HOKEN_IF(hoken[rec].NENREI() < 6);
            {
            	// If this search finds a 5907 record, the addition uses GETTEN_CODE(..., 2, 180)
            	// and SET_HOKEN_SEQ2 tags the returned wRec with 2. Otherwise GETTEN_CODE(..., 0,
            	// 130) is used with no tag.
            	HOKEN_IF(HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 5907, 6, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 98, 98)));
            	{
            	    // rec is passed by ref, so this call may reassign it before the age block
            	    // ends.
            	    SBL_KASAN_AND_SETLOC(HokenDefined.CM_KASAN, 256, (Double)GETTEN_CODE(HokenDefined.CM_KASAN, 256, 2, 180), ref wRec, ref rec);
            	    SET_HOKEN_SEQ2(wRec, 2);
            	}
            	HOKEN_ELSE();
            	{
            	    SBL_KASAN_AND_SETLOC(HokenDefined.CM_KASAN, 256, (Double)GETTEN_CODE(HokenDefined.CM_KASAN, 256, 0, 130), ref wRec, ref rec);
            	}
            	HOKEN_END_IF();
            }
            HOKEN_END_IF();
        }
    }
}
