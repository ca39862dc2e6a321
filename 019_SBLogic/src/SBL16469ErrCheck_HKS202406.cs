/*
 * Checks one record under logic 0-16469 and reports up to two input problems about selective-care
 * items, without booking any points. Records with a nonzero id_hogai are skipped before either
 * check. The first check fires for records whose hobetu is 12 and that IsSenteiRyouyouTaisho
 * accepts. The second fires when HasSenteiSentakuComment finds no selection comment and the global
 * SBL_SHOW_SENTEI_WARNING setting is 1. The two checks are independent, so one record can produce
 * both messages.
 */
using System;
using System.Windows.Forms;

using SBLBase;
using SailBoatLib;
using System.Collections.Concurrent;



namespace SBLogic
{
	//	'-------------------------------------------------------------------------------
	//	'処理概要　：	レセプト備考欄（非点数）
	//	'-------------------------------------------------------------------------------
	//	'履歴      ：	H20.5.13 新規作成
	//	'依頼者情報：リスク管理小委(h1909)00003_薬剤選定療養の実施等に伴う医療保険システムの改修0 
    //  2024/06/28 20240401版 2024/6/10リリース10 SBLogic_HKS202404から持ち込み
	//	'-------------------------------------------------------------------------------

	/// <summary>
	/// SBLogic for HP0202404 (ID:16469 選定療養エラー)
	/// Revised:2024/06/28
	/// ・2024/06/28 新規作成
	/// </summary>
	public class SBL16469ErrCheck_HKS202406 : SBLBaseHP_HKS202406, ISBLogicHP
    {

        /// <summary>
        /// Single logic entry that GetLogicsHP hands to ParseMyLogic.
        /// </summary>
        private string[] MyLogic = { "0-16469" };
        private string[] MyReadPast = { };

        /// <summary>
        /// This class reports SBPHASE_FINAL, while the other logic classes here use the default
        /// phase or an earlier one.
        /// </summary>
        private short MySBPhase = SBPHASE_FINAL;

        public SBL16469ErrCheck_HKS202406()
        {
        }
        public override UInt32[] GetLogicsHP()
        {
            return ParseMyLogic(MyLogic);
        }
        public override string[] ReadPast()
        {
            return MyReadPast;
        }
        /// <summary>
        /// Init, ENDDATE and CalcHP only forward to the base class.
        /// </summary>
        public override void Init(Object[] oVT)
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
            // Below, mode is only compared with zero, so every nonzero scan mode is handled the
            // same way.
            byte mode = (byte)GET_NUM_hoken_mode(0);//スキャンモード：(S:-1 O:0 T:1)

            if (hoken[rec].id_hogai != 0)
            {
                return;
            }

            if (GET_HOBETU(rec) == 12)
            {
                if (IsSenteiRyouyouTaisho(rec) == true)
                {
                    string sPoint = $"「{ GetKUName(SHOCHI_ID3(rec), SHOCHI_NCODE(rec)) }」は生活保護が割り当たっていますが、選定療養の対象になっています。入力を確認してください。";
                    // The message goes out as a warning in Hoken7Mode with a nonzero mode and as
                    // an error outside Hoken7Mode. In Hoken7Mode with mode 0, no message is output
                    // at all.
                    if (HokenDefined.Hoken7Mode && mode != 0)
                    {
                        OUT_WARNINGMSG(sPoint);
                    }
                    else if (!HokenDefined.Hoken7Mode)
                    {
                        OUT_ERRMSG(sPoint);
                    }
                }
            }


            // This runs even when the first check already reported, so a record can get both
            // messages.
            if (!HasSenteiSentakuComment(rec) && GS202406.SBL_SHOW_SENTEI_WARNING == 1)
            {
                string sPoint;
                // A parent record with OYA_ID3 106 switches to the wording that also says the item
                // may not be substituted.
                if (hoken[rec].OYA_ID3() == 106)
                {
                    sPoint = $"「{ GetKUName(SHOCHI_ID3(rec), SHOCHI_NCODE(rec)) }」は長期収載品かつ代替不可ですが、選択式コメントが入力されていません。入力を確認してください。";
                }
                else
                {
                    sPoint = $"「{ GetKUName(SHOCHI_ID3(rec), SHOCHI_NCODE(rec)) }」は長期収載品ですが、選択式コメントが入力されていません。入力を確認してください。";
                }
                // This uses the same routing as the first check, and the returns only end a method
                // that ends here anyway.
                if (HokenDefined.Hoken7Mode && mode != 0)
                {
                    OUT_WARNINGMSG(sPoint);
                    return;
                }
                else if (!HokenDefined.Hoken7Mode)
                {
                    OUT_ERRMSG(sPoint);
                    return;
                }
            }
        }
    }
}
