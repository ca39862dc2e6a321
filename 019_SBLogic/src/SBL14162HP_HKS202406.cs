/*
 * Prices the current record at one of two GETTEN_LOC levels, chosen by the siftCount that
 * SBL_COUNT_SUM_LC_COMEH_DAYS2 returns for this logic plus 4213, 16604 and 16323. When NENREI() is
 * below 6 it then adds a CM_KASAN addition whose points depend on whether a 5907 record is found.
 * Each choice is framed by HOKEN_IF/HOKEN_ELSE/HOKEN_END_IF calls around plain brace blocks that
 * C# always runs, so which arm takes effect rests with the state those calls keep.
 */
using System;
using SBLBase;
using SailBoatLib;

namespace SBLogic
{
	[System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)]
	[System.Runtime.InteropServices.AutomationProxy(false)]
    public class SBL14162HP_HKS202406 : SBLBaseHP_HKS202406, ISBLogicHP
    {
        private String[] MyLogic = new String[]
        {
            "0-14162",
        };

        private String[] MyReadPast = new String[] 
        {
            "14162,週,0,1,14162,0,0,0,1",
            "14162,週,0,1,4213,0,0,0,1",
            "14162,週,0,1,16604,0,0,0,1",
            "14162,週,0,1,16323,0,0,0,1",
        };

        private short MySBPhase = HokenDefined.SBPHASE_DEFAULT;

        public SBL14162HP_HKS202406()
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
            // Slot 0 is a placeholder that is overwritten with the current logic before use. The
            // array ends with a 0 entry, like every code array these files pass to the helpers.
            UInt32[] oyarogic_array = new UInt32[] { 0, 4213, 16604, 16323, 0 };

            oyarogic_array[0] = logic;
            SBL_COUNT_SUM_LC_COMEH_DAYS2(rec, oyarogic_array, 1, 3, 0, 112, 0, 0, 0, 0, 0, out wCount, out wSum, out siftDays, out siftCount);

            // A siftCount of 3 or less prices at GETTEN_LOC index 0 with TEN_ZAITA_MAKKIKANGO11. A
            // count of 4 or more uses index 1 with TEN_ZAITA_MAKKIKANGO12 and also calls
            // SETDENCD_LOC with 1.
            HOKEN_IF(siftCount < 4);
            {
            	SBL_SANTEI(rec, rec, logic, (Int32)GETTEN_LOC(rec, 0, (Single)HokenDefined.TEN_ZAITA_MAKKIKANGO11()), 1);
            }
            HOKEN_ELSE();
            {
            	SBL_SANTEI(rec, rec, logic, (Int32)GETTEN_LOC(rec, 1, (Single)HokenDefined.TEN_ZAITA_MAKKIKANGO12()), 1);
            	SETDENCD_LOC(rec, 1);
            }
            HOKEN_END_IF();

            //===============================================
            //年齢加算
            //===============================================
            HOKEN_IF(hoken[rec].NENREI() < 6);
            {
            	HOKEN_IF(HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 5907, 6, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 98, 98)));
            	{
            	    // wRec comes back by ref and is the record that SET_HOKEN_SEQ2 tags with 2.
            	    // rec is also passed by ref, so this call may reassign it.
            	    SBL_KASAN_AND_SETLOC(HokenDefined.CM_KASAN, 256, (Double)GETTEN_CODE(HokenDefined.CM_KASAN, 256, 2, 180), ref wRec, ref rec);
            	    SET_HOKEN_SEQ2(wRec, 2);
            	}
            	HOKEN_ELSE();
            	{
            	    // Without a 5907 record the addition uses GETTEN_CODE(..., 0, 130), and no
            	    // sequence tag is set.
            	    SBL_KASAN_AND_SETLOC(HokenDefined.CM_KASAN, 256, (Double)GETTEN_CODE(HokenDefined.CM_KASAN, 256, 0, 130), ref wRec, ref rec);
            	}
            	HOKEN_END_IF();
            }
            HOKEN_END_IF();
        }
    }
}
