/*
 * Computes one item from its master points unless a linked numeric-comment item shows a period
 * starting at least 12 months before the record's date, in which case the item is marked HO_MUKOU.
 * That comment item is found by code 3027, then by a broader search, or, under Hoken7Mode, added
 * on the spot. The other members return the logic list, the empty past-read list and the base
 * class values.
 */
using System;
using SailBoatLib;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using System.Data.SqlClient;
using System.Data.SqlTypes;
using System.Data.Common;
using System.Data.OleDb;

namespace SBLogic
{
    /// <summary>
    /// 慢性疼痛疾患受診加算(逓減なし)
    /// </summary>
    [ClassInterface(ClassInterfaceType.None)]
    [AutomationProxy(false)]
    public class SBL16405HP_HKS202406 : SBLBase.SBLBaseHP_HKS202406, SBLBase.ISBLogicHP
    {
        private string[] MyLogic = new string[]{ 
													 "0-16405"
													 };
        private string[] MyReadPast = new string[]{ 
													 };
        private short MySBPhase = SBLBase.HokenDefined.SBPHASE_DEFAULT;

        public SBL16405HP_HKS202406()
        {
        }

        public override uint[] GetLogicsHP()
        {
            return base.ParseMyLogic(MyLogic);
        }
        public override string[] ReadPast()
        {
            return MyReadPast;
        }
        public override void Init(object[] oVT)
        {
            base.Init(oVT);
        }
        public override long STARTDATE()
        {
            return base.STARTDATE();
        }
        public override long ENDDATE()
        {
            return base.ENDDATE();
        }
        public override short SBPhase()
        {
            return this.MySBPhase;
        }
        public override void CalcHP(int AlgoHandle, int AlgoRec, int Algologic, int Algo_Hoken_if_buf)
        {
            base.CalcHP(AlgoHandle, AlgoRec, Algologic, Algo_Hoken_if_buf);
        }

        /// <summary>
        /// IsTekiyou starts true, so a run that finds no comment item, or whose date step throws,
        /// still computes the item.
        /// </summary>
        protected override void CalcHP_Core()
        {
            bool IsTekiyou = true;
            int seishinShinsaCode = 3027;
            int SeishinShinsaF = SBL_SEARCH_1_BY_CODE(
                                rec, HokenDefined.ID_SUUJI_SHUSHOKU,
                                seishinShinsaCode,
                                0, 6, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC,
                                0, 0, 0, 0);
            if (HOKEN_NOT_EXIST(SeishinShinsaF))
            {
                // 診療明細のレセプト全体で探す
                SeishinShinsaF = SBL_SEARCH_1_BY_CODE(
                                    rec, HokenDefined.ID_SUUJI_SHUSHOKU,
                                    0, 0, 6, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC,
                                    0, 0, 0, 0);
            }
            // Only when both searches fail, bit 0 of id_hogai is clear and Hoken7Mode is on is a
            // code-3027 comment added, with SeishinShinsaF pointing at it for the period check
            // below.
            if (HOKEN_NOT_EXIST(SeishinShinsaF)
                && (hoken[rec].id_hogai & 1) == 0
                && HokenDefined.Hoken7Mode)
            {
                // 療養生活継続支援加算の開始日を取得
                KASAN_AND_SETLOC_LOGIC(HokenDefined.ID_SUUJI_SHUSHOKU, seishinShinsaCode, 0L, ref SeishinShinsaF, (int)logic);
                // rec is refreshed from REC() only when HO_FLAG() is set, before the hoken[rec]
                // reads below.
                if (HO_FLAG())
                {
                    rec = REC();
                }
                SET_SUUJI_SHUSHOKU(SeishinShinsaF, HokenDefined.TANNI_JIKOKU, "開始日(療養生活継続支援加算)");
            }
            if (HOKEN_EXIST(SeishinShinsaF))
            {
                try
                {
                    int[] kikanstart = new int[3];
                    // kikanstart receives year, month and day at indices 0 to 2, as the DateTime
                    // constructor below reads them.
                    CHECK_KIKANNAI_GETKIKAN(HokenDefined.R_ALL_B, SeishinShinsaF, ref kikanstart);
                    // The day is forced to 1. A start in month 3 of year Y against a record on day
                    // 28 of month 2 of Y+1 gives a cutoff in month 2 of Y, so the item stays
                    // applicable; a record on day 1 of month 3 of Y+1 reaches the start, so it is
                    // not.
                    kikanstart[2] = 1;
                    DateTime kikannaiStart = new DateTime(kikanstart[0], kikanstart[1], kikanstart[2]);
                    // The year field holds an offset from 1900; an invalid date here or above
                    // throws, and the empty catch keeps IsTekiyou true.
                    DateTime palgoMoshideDate = new DateTime((short)(hoken[rec].year + 1900), hoken[rec].month, hoken[rec].day);
                    DateTime noneKasanDate = palgoMoshideDate.AddMonths(-12);
                    if (kikannaiStart <= noneKasanDate)
                    {
                        IsTekiyou = false;
                    }
                }
                catch
                {
                }

            }
            if (!IsTekiyou)
            {
                SBL_JYOUTAI_KETUSTEI(rec, logic, HokenDefined.HO_MUKOU);
                return;
            }
            SBL_SANTEI(rec, rec, logic, MASTER_TEN(rec), 1);
        }

    }
}
