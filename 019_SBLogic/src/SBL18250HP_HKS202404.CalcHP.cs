using SailBoatLib;
using SBLBase;

namespace SBLogic
{
    public partial class SBL18250HP_HKS202404 : SBLBaseHP_HKS202404, ISBLogicHP
    {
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

        /// <summary>
        /// 介護報酬点数取得: the units of the service for the care level (iBangouHanni, 0 when the service has none for
        /// it) and its service code, the row's master code at the care level's position (iKaigoCodeTen as a number,
        /// sTCode as text).
        /// </summary>
        private void GetKaigoCodeTen(uint logic, int YouKaigoKubun, ref int iKaigoCodeTen, ref int iBangouHanni, ref string sTCode)
        {
            iBangouHanni = GetKaigoTen(logic, YouKaigoKubun);
            int pos = (YouKaigoKubun == HokenDefined.YOUSHIEN_1 || YouKaigoKubun == HokenDefined.YOUSHIEN_2)
                ? YouKaigoKubun - HokenDefined.YOUSHIEN_1 : YouKaigoKubun - HokenDefined.YOUKAIGO_1;
            iKaigoCodeTen = GETDENCD_LOC(rec, pos);
            sTCode = iKaigoCodeTen != 0 ? iKaigoCodeTen.ToString() : "";
        }

        /// <summary>
        /// Bills the care service by the care level: its units once a claim with its service code; without units for
        /// the level the service is not billed (with a warning in Hoken7 mode).
        /// </summary>
        protected override void CalcHP_Core()
        {
            string sTCode = "";
            int iKaigoCodeTen = 0;
            int iBangouHanni = 0;
            string errStr = null;

            //要介護度区分
            int nYoukaigoKubun = GET_YOUKAIGO_KUBUN(rec);

            //介護報酬点数取得
            GetKaigoCodeTen(logic, nYoukaigoKubun, ref iKaigoCodeTen, ref iBangouHanni, ref sTCode);

            HOKEN_IF(iBangouHanni != 0);
            {
                if (HO_FLAG())
                {
                    hoken[rec].id_sum = 0;
                }
                HOKEN_IF(CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), HokenDefined.H2704_START_DATE, HokenDefined.KEISAN_END_DATE));
                {
                    SET_HOKEN_KU_DENCD(rec, getIntDencd(sTCode));
                }
                HOKEN_ELSE();
                {
                    SET_HOKEN_KU_DENCD(rec, iKaigoCodeTen);
                }
                HOKEN_END_IF();

                SBL_SANTEI_CK_FOR_KAIGO(rec, 5, 0, 0, 0, 0, 1, logic, iBangouHanni);
            }
            HOKEN_ELSE();
            {
                if (HokenDefined.Hoken7Mode)
                {
                    HOKEN_IF(hoken[rec].HOKEN_GAI() == 0 && (HO_FLAG() ? HokenDefined.SBLF.MI_SBL_GET_RONRI_KEKKA(PHALGO_STRUCT(), rec, logic) : 0) == 0 && GET_NUM_hoken_mode(0) == 1);
                    SET_NUM(ref errStr, HokenDefined.halgo20_tmpstr4b);
                    OUT_WARNINGMSG(errStr);
                    HOKEN_END_IF();
                }
                SBL_JYOUTAI_KETUSTEI(rec, logic, HokenDefined.HO_MUKOU);
            }
            HOKEN_END_IF();
        }
    }
}
