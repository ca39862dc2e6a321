/*
 * Computes this logic's points for the current record and then applies several add-ons. The points
 * start from MASTER_TEN. They switch to GETTEN_LOC's value when the search for 981 finds a record.
 * SBL_NYUIN_GENGAKU and three reduction calls then adjust them in turn, and the result goes to
 * SBL_SANTEI. The add-on calls sit in a HOKEN_IF/HOKEN_END_IF pair keyed on cm_Gaihaku's result.
 * Because HOKEN_IF is an ordinary method call, C# itself runs every statement between it and
 * HOKEN_END_IF.
 */
using System;

namespace SBLogic
{
    /// <summary>
    ///  【18586】　救急医療管理加算
    ///  　関連箇所と同様対応
    /// </summary> 

    public class SBL18586HP_HKS202406 : SBLBase.SBLBaseHP_HKS202406, SBLBase.ISBLogicHP
    {
        /// <summary>
        /// There is one entry, so GetLogicsHP yields a one-element list.
        /// </summary>
        private string[] MyLogic = { "0-18586" };          // 必ず修正してください
        /// <summary>
        /// Empty, so ReadPast returns a zero-length array.
        /// </summary>
        private string[] MyReadPast = { };                        // 必ず修正してください
        private Int16 MySBPhase = SBLBase.HokenDefined.SBPHASE_DEFAULT; // SBPHASE_DEFAULT以外必ず修正してください 他は通常は修正しないでください


        /// <summary>
        /// コンストラクタ
        /// </summary>
        public SBL18586HP_HKS202406()
        {
        }

        /// <summary>
        /// SBPhase
        /// </summary>
        /// <param></param>
        /// <returns name="SBPhase">フェーズ</returns>
        public override Int16 SBPhase()
        {
            // Returns SBPHASE_DEFAULT, as set on the field.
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
            uint logic = GetChildLogic();

            // マスタ点数を取得
            int s10 = MASTER_TEN(current_rec);
            int b10 = s10;
            
            // Only whether this index exists matters. The index itself is not used again.
            int nkasan_ari_hoken_index = SBL_SEARCH_1_BY_LC(current_rec, 981u, 4, 0, 0, 0, 0, 0, 0, 0, 0, 0); // 加算対象存在チェック
            if (HOKEN_EXIST(nkasan_ari_hoken_index))
            {
                // The location value replaces the master value in s10 but not in b10.
                s10 = (int)GETTEN_LOC(current_rec, 1, 0);     // 部位ありの場合は、部位の点数
            }

            // 入院減額処理
            SBL_NYUIN_GENGAKU(current_rec,
                ref s10,
                SBLBase.HokenDefined.TRUE,
                SBLBase.HokenDefined.TRUE,
                SBLBase.HokenDefined.FALSE,
                SBLBase.HokenDefined.FALSE
                );
            // SET_NUM is reached as a plain call, not inside a C# if. Any gating on
            // SBL_NYUIN_GAIHAKU and on the b10/s10 difference comes from HOKEN_IF.
            HOKEN_IF(SBLBase.HokenDefined.GS.SBL_NYUIN_GAIHAKU == 1 && (b10 != s10));
            SET_NUM(ref b10, s10);
            HOKEN_END_IF();

            // 減算処理
            cm_H14TokuteiNyuinGensan(current_rec, ref s10);
            // The fourth argument is a by-value copy of s10 taken before the call, after the
            // previous reduction has already changed it.
            cm_H14TokuteiNyuinRyouTouGensan(current_rec, HO_FLAG(), ref s10, s10);
            // b10 is passed here as the comparison base, either the pre-reduction value or
            // whatever SET_NUM left in it.
            H30_NYUUIN_GENSAN(current_rec, HO_FLAG(), ref s10, b10);



            // レコードのハンドルを設定する
            SET_ALGO_HOKEN_LOC(GET_HOKEN_REC(current_rec));

            // 点数をセットする
            SBL_SANTEI(current_rec, current_rec, logic, s10, 1);



            //---- 外泊
            HOKEN_IF(!(cm_Gaihaku(current_rec, logic, HO_FLAG(), s10)));
            {
                // 臨床研修加算
                cm_RinShouKenshuu_Kasan(current_rec, logic, HO_FLAG());

                // 離島加算
                cm_Ritou_Kasan(current_rec, logic, HO_FLAG());

                // 医療安全対策実施加算
                cm_IryouAnzzenTaisakuJisshi_kasan(current_rec, logic, HO_FLAG());

                // 二類感染症患者療養加算
                cm_NiruiKansenshouKanjaRyouyou_Kasan_new(current_rec, logic, HO_FLAG());
            }
            // Closes the block opened on cm_Gaihaku's negated result. The four add-on calls use
            // the same record, logic and HO_FLAG().
            HOKEN_END_IF();
        }
    }
}
