using System;
using System.Runtime.InteropServices;
using SBLBase;
using SailBoatLib;

namespace SBLogic
{
    /// <summary>
    /// No class interface is generated, so COM clients reach this object only through the
    /// ISBLogicHP interface.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None), AutomationProxy(false)]
    public partial class SBL998HP_HKS202406 : SBLBaseHP_HKS202406, ISBLogicHP
    {
        //処理対象の保険料計算ロジックを、「ｎｎｎ-ｍｍｍ」の形式で指定してください。
        private string[] MyLogic = { "0-998" };

        //読込対象の過去データ項目
        private string[] MyReadPast = { "998,月,1,0,2214,0,0,0,1", "998,月,0,1,1618,0,0,0,1", "998,月,0,1,1624,0,0,0,1", "998,月,0,1,2002,0,0,0,1", "998,月,0,1,2658,0,0,0,1", "998,月,0,1,4113,0,0,0,1", "998,日,0,1,16458,0,0,0,1", "998,日,0,1,1000,0,0,0,1" };

        //SBPhase：保険料率改訂前(1)、改訂後(2)
        private Int16 MySBPhase = HokenDefined.SBPHASE_DEFAULT;

        /// <summary>
        /// 保険料計算処理
        /// </summary>
        public override void CalcHP(int AlgoHandle, int AlgoRec, int Algologic, int Algo_Hoken_if_buf)
        {
            base.CalcHP(AlgoHandle, AlgoRec, Algologic, Algo_Hoken_if_buf);
        }

        #region ISBLogicHP メンバ

        public override uint[] GetLogicsHP()
        {
            // The entries in MyLogic must keep the "nnn-mmm" form that ParseMyLogic expects.
            return ParseMyLogic(MyLogic);
        }
        public override string[] ReadPast()
        {
            // Returns the array field itself rather than a copy, so a caller that edits it changes
            // every later read.
            return MyReadPast;
        }
        public override void Init(System.Object[] oVT)
        {
            base.Init(oVT);
        }
        public override Int64 ENDDATE()
        {
            return base.ENDDATE();
        }
        public override Int16 SBPhase()
        {
            // Always reports the default phase, since MySBPhase is never reassigned.
            return MySBPhase;
        }

        #endregion

        /// <summary>
        /// 全体チェック: the whole-claim checks of the visit, in this order: automatic lifestyle-disease management and
        /// work-injury electronic bonus, intractable-disease outpatient, pediatric family doctor and pediatric outpatient
        /// fee, medical-care allowance, dermatology specific disease, drug information, the specific-disease management
        /// fee (only one of them, when it can be billed), the pediatric counselling bonus and the outpatient base-up.
        /// </summary>
        protected override void CalcHP_Core()
        {
            int ShounikaGairai_loc = HokenDefined.NOT_EXIST;
            int sick_flag = 0;

            JidouSanteiSeikatsuShuukan();
            JidouSanteiRousaiDenshikaKasan();
            CheckNanbyouTenkanJibika();
            int locKakaritsuke = JidouSanteiShouniKakaritsuke(rec);
            CheckShouniGairai(locKakaritsuke, ref ShounikaGairai_loc);
            CheckRyouyouTantou();
            CheckHifukaShikkan(ShounikaGairai_loc, sick_flag);
            CheckYakuzaiJoho(ShounikaGairai_loc);
            if (CanTokuteiShikkanSantei())
            {
                CheckTokuteiShikkan(ShounikaGairai_loc);
            }
            CheckShouniCounsel(ShounikaGairai_loc, sick_flag);
            GairaiBaseUpSantei();
        }
    }
}
