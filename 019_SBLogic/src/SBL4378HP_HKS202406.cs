/*
 * Sets HOKEN_KU_DENCD on the current record for logics 4378 to 4381, according to the
 * GET_YOUKAIGO_KUBUN result and the calculation date. It first runs SBL_SANTEI_CK at the record's
 * MASTER_TEN and finishes with SetTanisuuFromServiceCode. The choices are framed by HOKEN_IF calls
 * around plain brace blocks that C# always runs, so which arm takes effect rests with the state
 * those calls keep.
 */
using System;
using System.Runtime.InteropServices;
using SBLBase;
using SailBoatLib;

namespace SBLogic
{
	[ClassInterface(ClassInterfaceType.None)]
	[System.Runtime.InteropServices.AutomationProxy(false)]
    public class SBL4378HP_HKS202406 : SBLBaseHP_HKS202406, ISBLogicHP
    {
        private String[] MyLogic = new String[]
        {
            "0-4378",
            "0-4379",
            "0-4380",
            "0-4381",
        };

        private String[] MyReadPast = new String[] 
        {
        };

        private short MySBPhase = HokenDefined.SBPHASE_DEFAULT;

        public SBL4378HP_HKS202406()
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
            Int32 id_46;
        	
        	id_46 = GET_YOUKAIGO_KUBUN(rec);
        	
        	SBL_SANTEI_CK(rec, 2, 0, 80, 0, 96, 1, logic, hoken[rec].MASTER_TEN());
        	
        	// YOUSHIEN_1 and YOUSHIEN_2 take the first arm, and every other result takes the
        	// second. 4378 and 4379 change nothing in either arm, and 4381 is handled only in the
        	// second.
        	HOKEN_IF(id_46 == HokenDefined.YOUSHIEN_1 || id_46 == HokenDefined.YOUSHIEN_2);
            {
        	    HOKEN_IF(logic == 4378);
        	    {
        	    	
        	    }
        	    HOKEN_ELSE_IF(logic == 4379);
        	    {
        	    	
        	    }
        	    HOKEN_ELSE_IF(logic == 4380);
        	    {
        	    	// From H2404_START_DATE on, 4380 writes back the record's own HOKEN_KU_DENCD.
        	    	// Before that date a fixed code is used: 634000 in this arm and 134000 in the
        	    	// other.
        	    	HOKEN_IF(CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), HokenDefined.H2404_START_DATE, HokenDefined.KEISAN_END_DATE));
        	    	{
        	    		SET_HOKEN_KU_DENCD(rec, (int)hoken[rec].HOKEN_KU_DENCD());
        	    	}
        	    	HOKEN_ELSE();
        	    	{
        	    		SET_HOKEN_KU_DENCD(rec, 634000);
        	    	}
        	    	HOKEN_END_IF();
        	    	
        	    }
        	    HOKEN_END_IF();
            }
            HOKEN_ELSE();
            {
        	    HOKEN_IF(logic == 4378);
        	    {
        	    	
        	    }
        	    HOKEN_ELSE_IF(logic == 4379);
        	    {
        	    	
        	    }
        	    HOKEN_ELSE_IF(logic == 4380);
        	    {
        	    	HOKEN_IF(CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), HokenDefined.H2404_START_DATE, HokenDefined.KEISAN_END_DATE));
        	    	{
        	    		SET_HOKEN_KU_DENCD(rec, (int)hoken[rec].HOKEN_KU_DENCD());
        	    	}
        	    	HOKEN_ELSE();
        	    	{
        	    		SET_HOKEN_KU_DENCD(rec, 134000);
        	    	}
        	    	HOKEN_END_IF();
        	    }
        	    HOKEN_ELSE_IF(logic == 4381);
        	    {
        	    	// 4381 gets 137000 with no date split.
        	    	SET_HOKEN_KU_DENCD(rec, 137000);
        	    }
        	    HOKEN_END_IF();
            }
            HOKEN_END_IF();
        	// This call sits after the whole HOKEN_IF chain, so every logic ends here with
        	// MASTER_TEN(rec) and false.
        	SetTanisuuFromServiceCode(rec, MASTER_TEN(rec), false);
        }
    }
}
