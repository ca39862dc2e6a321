/*
 * Picks one of three point levels for the current record under logic 0-18719 and books it. Nothing
 * is booked unless a record with logic 6521 is found and the patient is under 20. Level 1 needs an
 * ID_SUUJI_SHUSHOKU record within R_3MONTH, no hit from the same-code search and a parent record
 * with SHOCHI_JIKAN of at least 1. Otherwise level 2 applies within R_24MONTH, and level 3 applies
 * beyond that or when no such record exists. The chosen level selects the points from GETTEN_CODE
 * and is also stored with SET_HOKEN_SEQ2.
 */
using System;

using System.Windows.Forms;

using SBLBase;
using SailBoatLib;
using System.Collections.Concurrent;

namespace SBLogic
{
	//	'-------------------------------------------------------------------------------
	//	'処理概要　：1.0-MUSHI(3)
    //  '        　：3月以内の外来化学療法加算4の点数設定。
    //  'H23.10.1～計算
	//  '2024/06/28 20240401版 2024/6/10リリース10 SBLogic_HKS202404から持ち込み
	//	'-------------------------------------------------------------------------------

	/// <summary>
	/// SBLogic for HP0202404 (ID:18719 外来化療による症状改善患者（６月以内）)
	/// Revised:2024/06/28
	/// ・2024/06/28 新規作成
	/// </summary>
    public class SBL18719HP_HKS202406 : SBLBaseHP_HKS202406, ISBLogicHP
    {

        private string[] MyLogic = { "0-18719" };
        /// <summary>
        /// Past-read spec that ReadPast returns unchanged.
        /// </summary>
        private string[] MyReadPast = { "18719,月,3,0,18719,0,0,0,1" };

        private short MySBPhase = HokenDefined.SBPHASE_DEFAULT;


        public SBL18719HP_HKS202406()
        {
        }

        public override short SBPhase()
        {
            return MySBPhase;
        }
        public override UInt32[] GetLogicsHP()
        {
            return ParseMyLogic(MyLogic);
        }
        public override string[] ReadPast()
        {
            return MyReadPast;
        }

        protected override void CalcHP_Core()
        {
            int a = REC();	//ｺﾝﾋﾟｭｰﾀの仕様　EVAL_FUNC(ﾗｲﾌﾞﾗﾘの関数)に渡されるﾚｺｰﾄは子がいるはずがない

            UInt32 aLogic = GetChildLogic(); //ｺﾝﾋﾟｭｰﾀの仕様　Logic設定情報の再読み込みの時点で親ﾚｺｰﾄ探索しているためOYA_LOGIC(ﾕｰｻﾞが設定)が使用できない

            int c = 0;
            int d = 0;
            int e = 0;
            int ne = 0;
            int ni = 0;
            c = SBL_SEARCH_1_BY_LC(a, 6521, 6, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC);
            d = 0;
            // If either condition fails, d stays 0 and the booking at the end is skipped.
            if (HOKEN_EXIST(c) && hoken[a].NENREI() < 20)
            {
                ne = SBL_SEARCH_1_BY_CODE(a, HokenDefined.ID_SUUJI_SHUSHOKU, 0, -1, 6, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC);
                if (HOKEN_EXIST(ne) && CHECK_KIKANNAI(HokenDefined.R_3MONTH, ne) == 1)
                {
                    ni = -1;
                    // A hit from this search on the record's own code blocks level 1, even when
                    // the date and parent conditions hold.
                    ni = SBL_SEARCH_1_BY_CODE(a, SHOCHI_ID3(a), SHOCHI_NCODE(a), 1, 2, -3, 0, 0, 208);
                    if (HOKEN_NOT_EXIST(ni))
                    {
                        e = OYA_REC(a);
                        if (HOKEN_EXIST(e))
                        {
                            if (hoken[e].SHOCHI_JIKAN() >= 1)
                            {
                                d = 1;
                            }
                        }
                    }
                }

                // Example: if ne lies within three months but the parent's SHOCHI_JIKAN is 0, d is
                // still 0 here and becomes 2. If no ne record exists at all, d becomes 3.
                if (d == 0)
                {
                    if (HOKEN_EXIST(ne) && CHECK_KIKANNAI(HokenDefined.R_24MONTH, ne) == 1)
                    {
                        d = 2;
                    }
                    else
                    {
                        d = 3;
                    }
                }
            }
            // d, from 1 to 3, is both the column passed to GETTEN_CODE and the value written by
            // SET_HOKEN_SEQ2.
            if (d > 0)
            {
                int f = (int)GETTEN_CODE(hoken[a].SHOCHI_ID3(), hoken[a].SHOCHI_NCODE(), d);
                SBL_SANTEI(a, a, aLogic, f, 1);
                SET_HOKEN_SEQ2(a, d);
            }

        }
    }
}
