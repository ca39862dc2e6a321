/*
 * Builds one extra total record for this logic. It sums CalcSenteiRyouyouSagaku over all matching
 * records, passes the sum through TOUCH_TOUYAKU_RYOU_DECIMAL and multiplies the result by
 * TOUYAKU_DAYS, and lets id_14 of a 19176 record replace that count. The count then goes to
 * MAKE_TOTAL, and the new record's flags and logic codes are set. Only the record found first for
 * this logic does the work. hoken[h_rec].id_hogai is zeroed for paper codes 107 and 108 during the
 * build and restored on each return after that.
 */
using System;
using SBLBase;
using SailBoatLib;

namespace SBLogic
{
    public partial class SBL18553_HKS202410: SBLBaseHP_HKS202406, ISBLogicHP
    {
        private String[] MyLogic = new string[]
        {
            "0-18553",
        };
        private String[] MyReadPast = new string[] 
        {
        };

        private short MySBPhase = SBLBaseHP_HKS202204.SBPHASE_FINAL;

        public SBL18553_HKS202410()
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

        public override Int64 STARTDATE()
        {
            return STARTDATE_202410;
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
            Int32 h_rec = REC();
            Int32 BuffRec;

            BuffRec = SBL_SEARCH_1_BY_LC(h_rec, logic, 6, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0);

            // Any other record of the same logic returns here, so the total is made once rather
            // than once per record.
            if (BuffRec != h_rec)
            {
                return;
            }

            // RecArray starts with five slots and is passed by ref, so the search can hand back a
            // different array. KensaCount gives how many entries to read.
            Array RecArray = new Int32[5];
            Int32 KensaCount = SBL_SEARCH_BY_LC(h_rec, logic, 6, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0, ref RecArray);
            Decimal KensaientenKingaku = 0;
            Int32 KensaCountIndex;
            for (KensaCountIndex = 0; KensaCountIndex < KensaCount; KensaCountIndex++)
            {
                BuffRec = (int)RecArray.GetValue(KensaCountIndex);

                Decimal TesuuryouWithConsumptionTax = CalcSenteiRyouyouSagaku(BuffRec);
                KensaientenKingaku += TesuuryouWithConsumptionTax;
            }

            Decimal TouyakuRyou = TOUCH_TOUYAKU_RYOU_DECIMAL(KensaientenKingaku);
            // Example: if TOUCH_TOUYAKU_RYOU_DECIMAL yields 12 and TOUYAKU_DAYS is 7, the count is
            // 84 unless a 19176 record overrides it below.
            Decimal TotalSenteiRyouyouKaisuu = TouyakuRyou * (Decimal)hoken[h_rec].TOUYAKU_DAYS();

            //手技料(10)を取得する(加算タイル判定用)
            Byte hogaiID = hoken[h_rec].id_hogai;
            // hogaiID, saved just above, is written back on each return below, so the zeroing
            // lasts only while the total is built.
            Boolean OutPtTesqRyou_KASAN = HokenDefined.GB01.GB_PAPER_CODE == 107 || HokenDefined.GB01.GB_PAPER_CODE == 108;
            if (OutPtTesqRyou_KASAN)
            {
                hoken[h_rec].id_hogai = 0;
            }

            BuffRec = SBL_SEARCH_1_BY_LC(h_rec, 19176, 6, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0);

            // The count is taken in this order: first the computed value, then id_14 of the first
            // 19176 record found here, then id_14 of a 19176 parent record found below. Each id_14
            // goes through Single before becoming Decimal.
            if (HOKEN_EXIST(BuffRec))
            {
                TotalSenteiRyouyouKaisuu = (Decimal)(Single)hoken[BuffRec].id_14;
            }

            KensaCount = SBL_SEARCH_BY_LC(h_rec, 19176, 5, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0, ref RecArray);

            Int32 OyaRecord = HokenDefined.NOT_EXIST;
            Int32 RecordIndex;
            for (RecordIndex = 0; RecordIndex < KensaCount; RecordIndex++)
            {
                BuffRec = (int)RecArray.GetValue(RecordIndex);

                // A record whose OYA_REC is itself counts as the parent. The loop keeps the first
                // such record in search order.
                if (hoken[BuffRec].OYA_REC() == BuffRec)
                {
                    OyaRecord = BuffRec;
                    break;
                }
            }

            if (HOKEN_EXIST(OyaRecord))
            {
                BuffRec = SBL_SEARCH_1_BY_LC(h_rec, logic, 5, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0);
                // If this logic's record has a different OYA_REC from h_rec's, no total is made.
                if (hoken[BuffRec].OYA_REC() != hoken[h_rec].OYA_REC())
                {
                    //同剤型以外は算定できない
                    hoken[h_rec].id_hogai = hogaiID;
                    return;
                }

                TotalSenteiRyouyouKaisuu = (Decimal)(Single)hoken[OyaRecord].id_14;
            }
            // A count of 0, whether computed or read from id_14, produces no total record.
            if (TotalSenteiRyouyouKaisuu == 0)
            {
                hoken[h_rec].id_hogai = hogaiID;
                return;
            }

            Int32 TotalSenteiRyouyouRec;

            UInt32[] logics = new UInt32[] { 0, 0 };
            logics[0] = logic;
            TotalSenteiRyouyouRec = MAKE_TOTAL(HokenDefined.R_1SHOHOU, logics, HokenDefined.CM_KASAN, TOTAL_JIHI_SENTEIRYOUYOU, 1, (Double)TotalSenteiRyouyouKaisuu);

            //手技料(10)を戻す
            if (OutPtTesqRyou_KASAN)
            {
                hoken[h_rec].id_hogai = hogaiID;
            }

            if (GS202406.SBL_SHOW_SENTEI_TOTAL == 1)
            {
                hoken[TotalSenteiRyouyouRec].status.make_de_tukurareta = 1;
            }
            hoken[TotalSenteiRyouyouRec].id_13 = 1;
            // Any exception from MI_CHANGE_JIHI2 is swallowed, and CHANGE_JIHI is applied to the
            // same total record instead.
            try
            {
                IMCINF04 _IMCINF04 = HokenDefined.HC04;
                _IMCINF04.MI_CHANGE_JIHI2(PHALGO_STRUCT(), h_rec, RET_HO_FLAG(), TotalSenteiRyouyouRec);
            }
            catch
            {
                CHANGE_JIHI(TotalSenteiRyouyouRec);
            }

            ADD_LOGIC_TO_HOKEN_STRUCT(TotalSenteiRyouyouRec, 997);
            ADD_LOGIC_TO_HOKEN_STRUCT(TotalSenteiRyouyouRec, 16464);
            // Paper codes 107 and 108 set the total's id_hogai to 0, and any other nonzero code
            // except 101 sets it to 1. Codes 0 and 101 keep whatever MAKE_TOTAL set.
            if (HokenDefined.GB01.GB_PAPER_CODE == 107 || HokenDefined.GB01.GB_PAPER_CODE == 108)
            {
                hoken[TotalSenteiRyouyouRec].id_hogai = 0;
            }
            else if (HokenDefined.GB01.GB_PAPER_CODE != 0 && HokenDefined.GB01.GB_PAPER_CODE != 101)
            {
                hoken[TotalSenteiRyouyouRec].id_hogai = 1;
            }

            return;
        }

    }
}
