/*
 * Scores the current record with a points value chosen by a flag from 1 to 4. In Hoken7Mode it
 * first makes sure a record with code ID_SUUJI_SHUSHOKU exists; if none is found, it adds one
 * through KASAN_AND_SETLOC and labels it. It then searches for that record again and checks it
 * against the R_36MONTH period with CHECK_KIKANNAI. That result, combined with whether the
 * facility is a hospital, gives nFlag. nFlag picks the points from GETTEN_CODE and is also written
 * as SEQ2 after SBL_SANTEI.
 */
using System;

// *************************************************
// * 本ファイルの修正可能範囲のご説明              *
// *                                               *
// * 修正可能範囲は、自由に変更してかまいません。  *
// * ロジックの特性上、計算結果に偏りが起きないよう *
// * 十分に留意した上で修正を行ってください。       *
// *************************************************

namespace SBLogic
{
    /// <summary>
    ///  【18720】　通院・在宅精神療法
    ///  　通院・在宅精神療法（2024/6改定対応済）
    /// </summary>

    public class SBL18720HP_HKS202406 : SBLBase.SBLBaseHP_HKS202406, SBLBase.ISBLogicHP
    {
        /// <summary>
        /// There is one entry, parsed by ParseMyLogic in GetLogicsHP.
        /// </summary>
        private string[] MyLogic = { "0-18720" };          // 必ず修正してください
        private string[] MyReadPast = { };                        // 必ず修正してください
        /// <summary>
        /// SBPhase returns this default unchanged.
        /// </summary>
        private Int16 MySBPhase = SBLBase.HokenDefined.SBPHASE_DEFAULT; // SBPHASE_DEFAULT以外必ず修正してください 他は通常は修正しないでください


        /// <summary>
        /// コンストラクタ
        /// </summary>
        public SBL18720HP_HKS202406()
        {
        }

        /// <summary>
        /// SBPhase
        /// </summary>
        /// <param></param>
        /// <returns name="SBPhase">フェーズ</returns>
        public override Int16 SBPhase()
        {
            return MySBPhase;
        }

        /// <summary>
        /// GetLogicsHP
        /// </summary>
        /// <returns name="ICalc">実施対象のMyロジックのリスト（ホーム・パーティ用）</returns>
        public override UInt32[] GetLogicsHP()
        {
            // Myロジックのリスト
            return ParseMyLogic(MyLogic);
        }

        /// <summary>
        /// ReadPast
        /// </summary>
        /// <returns name="ICalc">過去データ読込のためのロジックリスト</returns>
        public override String[] ReadPast()
        {
            // 過去データ読込のためのロジックの情報格納クラス
            // 通常は無設定
            return MyReadPast;
        }

        /// <summary>
        /// CalcHP_Core
        /// </summary>
        protected override void CalcHP_Core()
        {
            int current_rec = REC();
            // logic is read once, before any insertion, and is used only by SBL_SANTEI.
            uint logic = GetChildLogic();

            // 2024法改正対応
            // 項目数修飾「（初診の日を１として）」を診療報酬明細書へ出力する
            if (SBLBase.HokenDefined.Hoken7Mode == true)
            {
                int suuji = SBL_SEARCH_1_BY_CODE(current_rec, SBLBase.HokenDefined.ID_SUUJI_SHUSHOKU, 0, -1, 6, 0, 0, 0, 0, SBLBase.HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0);

                // レコードがなければ挿入する
                // レイアウト時、記載はされるが、審査側、空欄判定のため
                if (HOKEN_NOT_EXIST(suuji))
                {
                    // 加算および部位設定（部位ありの時は部位設定を行う）
                    KASAN_AND_SETLOC(SBLBase.HokenDefined.ID_SUUJI_SHUSHOKU, 0, 0L, ref suuji);
                    // KASAN_AND_SETLOC may leave suuji without a record, so the label is set only
                    // when one now exists.
                    if (HOKEN_EXIST(suuji))
                    {
                        SET_SUUJI_SHUSHOKU(suuji, SBLBase.HokenDefined.TANNI_JIKOKU, "通院・在宅精神療法開始日(初診の日)");
                    }
                    // REC() is read again so the later search and scoring use its value after
                    // KASAN_AND_SETLOC, not the one read before it.
                    current_rec = REC();
                }
            }



            // 報告書日レコードを取得する
            bool bYes36FlagMatch = false;
            // In Hoken7Mode this also finds a record inserted just above. Outside that mode only
            // an existing record counts. With no record, bYes36FlagMatch stays false.
            // CHECK_KIKANNAI must return exactly 1 to set it true.
            Int32 nHouKokushoHiHokenIndex = SBL_SEARCH_1_BY_CODE(current_rec, SBLBase.HokenDefined.ID_SUUJI_SHUSHOKU, 0, -1, 6, 0, 0, 0, 0, SBLBase.HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0);
            
            // 項目数修飾の存在チェック 6が報告書日のIDになります
            if (HOKEN_EXIST(nHouKokushoHiHokenIndex))
            {
                // 36ヶ月以内かどうか
                if (CHECK_KIKANNAI(SBLBase.HokenDefined.R_36MONTH, nHouKokushoHiHokenIndex) == 1)
                {
                    // はい
                    bYes36FlagMatch = true;
                }
            }

            // 医療機関区分ごとにフラグ状態を設定する
            Int32 nFlag;
            // Any value other than HALGO_BYOUIN is treated as a clinic. For example, a clinic
            // whose record falls outside the period, or has no record at all, gets flag 4.
            if (SBLBase.HokenDefined.BYOUIN_OR_SHINRYOU == SBLBase.HokenDefined.HALGO_BYOUIN)
            {
                // 病院
                if (bYes36FlagMatch == true)
                {
                    // ① 病院 かつ 36月はい対象 = 1
                    nFlag = 1;
                }
                else
                {
                    // ② 病院 かつ 36月いいえ = 2
                    nFlag = 2;
                }
            }
            else
            {
                // 診療所
                if (bYes36FlagMatch == true)
                {
                    // ③ 診療所 かつ 36月はい対象 = 3
                    nFlag = 3;
                }
                else
                {
                    // ④ 診療所 かつ 36月いいえ = 4
                    nFlag = 4;
                }
            }

            // nFlag goes in as GETTEN_CODE's third argument, together with the record's SHOCHI_ID3
            // and SHOCHI_NCODE. The result is cast to int for SBL_SANTEI.
            var ny = (int)GETTEN_CODE(hoken[current_rec].SHOCHI_ID3(), hoken[current_rec].SHOCHI_NCODE(), nFlag, 0);    // 点数を取得

            // 点数計算を行う
            // 第３引数は、子ロジック時にのみ指定してください。それ以外では、GetChildLogic()をセットしてください。
            SBL_SANTEI(current_rec, current_rec, logic, ny, 1);

            // 枝番確定は必ずナンバーに引き渡す前にかならず実行してください
            SET_HOKEN_SEQ2(current_rec, nFlag);
        }
    }
}
