/*
 * Works out the points for one care-service logic. It reads the care-level category of the current
 * record and looks up the fee points, number range and code string for that logic. With a nonzero
 * range it sets the record's DENCD and runs the care eligibility check. Otherwise it may emit a
 * warning and marks the record with HO_MUKOU. The other overrides forward to the base class or
 * return this class's own settings.
 */
using System.Windows.Forms;
using SailBoatLib;
using SBLBase;

namespace SBLogic
{
    public partial class SBL18250HP_HKS202508 : SBLBaseHP_HKS202406, ISBLogicHP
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
        protected override void CalcHP_Core()
        {
            string sTCode = "";
            int iKaigoCodeTen = 0;
            int iBangouHanni = 0;
            int nYoukaigoKubun = 0;
            string errStr = null;

            //要介護度区分
            nYoukaigoKubun = GET_YOUKAIGO_KUBUN(rec);

            //介護報酬点数取得
            GetKaigoCodeTen(logic, nYoukaigoKubun, ref iKaigoCodeTen, ref iBangouHanni, ref sTCode);

            // A nonzero iBangouHanni from GetKaigoCodeTen takes this branch, and zero falls
            // through to the HOKEN_ELSE branch below.
            HOKEN_IF(iBangouHanni != 0);
            {
                //②保険あり保険外
                if (HO_FLAG())
                {
                    // With HO_FLAG set, id_sum is cleared before the DENCD is assigned.
                    hoken[rec].id_sum = 0;
                }

                //平成27年4月からの介護報酬改定に伴い、2704_START_DATE、KEISAN_END_DATEの定義値を変更
                HOKEN_IF(CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), HokenDefined.H2704_START_DATE, HokenDefined.KEISAN_END_DATE));
                {
                    // Inside the calculation-date range between the two constants, the DENCD is
                    // parsed from sTCode; outside it, iKaigoCodeTen is used as is.
                    SET_HOKEN_KU_DENCD(rec,getIntDencd(sTCode));
                }
                HOKEN_ELSE();
                {
                    SET_HOKEN_KU_DENCD(rec, iKaigoCodeTen);
                }
                HOKEN_END_IF();

                //要介護の判定
                SBL_SANTEI_CK_FOR_KAIGO(rec, 5, 0, 0, 0, 0, 1, logic, iBangouHanni);
            }
            HOKEN_ELSE();
            {
                if (HokenDefined.Hoken7Mode)
                {
                    //６超過時
                    HOKEN_IF(hoken[rec].HOKEN_GAI() == 0 && (HO_FLAG() ? HokenDefined.SBLF.MI_SBL_GET_RONRI_KEKKA(PHALGO_STRUCT(), rec, logic) : 0) == 0 && GET_NUM_hoken_mode(0) == 1);
                    // These four ActionLC values get the short-stay medical care timing message;
                    // any other value gets halgo20_tmpstr4b.
                    HOKEN_IF(pair.ActionLC == 18820 || pair.ActionLC == 18264 || pair.ActionLC == 18271 || pair.ActionLC == 18288);
                    SET_NUM(ref errStr, "特定短期入所療養介護費の実施時間が算定要件を満たしていません");
                    HOKEN_ELSE();
                    SET_NUM(ref errStr, HokenDefined.halgo20_tmpstr4b);
                    HOKEN_END_IF();
                    OUT_WARNINGMSG(errStr);
                    HOKEN_END_IF();
                }
                // Runs whether or not Hoken7Mode is on, so a zero range always ends with HO_MUKOU.
                SBL_JYOUTAI_KETUSTEI(rec, logic, HokenDefined.HO_MUKOU);
            }
            HOKEN_END_IF();
        }
    }
}
