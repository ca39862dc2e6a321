//レセの入扱
namespace RecednChecker
{
    public class RecdnInfoMSG
    {
        #region エラーリソース


        /// <summary>
        /// Shown when drs.ini cannot be read; like every message here it is a static, non-readonly
        /// string, so any code may read or reassign it.
        /// </summary>
        public static string recdnInfo_CheckUKE_0 = "drs.iniが正しく読み込めませんでした。";
        /*Works
        * SRK_1
        */
        //必須チェック
        public static string recdnInfo_NoHissu_0 = "必須項目が入力されていません。";

        //最大バイト数チェック
        public static string recdnInfo_OverByte_0 = "最大バイト数を超えたデータが入力されています。";

        /*Works
        * CHK_3
        */
        public static string recdnInfo_checkTenPos_1 = "「点数」及び「回数」が必要ですが、記録されていません。";
        /// <summary>
        /// Point and count are present but must be recorded separately per record type.
        /// </summary>
        public static string recdnInfo_checkTenPos_2 = "「点数」及び「回数」が記録されていますが、レコード識別毎に記録してください。";
        /// <summary>
        /// Same text as recdnInfo_isCorrectRelation_1: the computer code has been abolished.
        /// </summary>
        public static string recdnInfo_checkTenPos_3 = "電算コードは既に廃止されています。";
        /// <summary>
        /// The computer code is not found in the master.
        /// </summary>
        public static string recdnInfo_checkTenPos_4 = "電算コードがマスタに存在しません。";

        /*Works
        * CHK_13
        */

        public static string recdnInfo_checkCOPos_0 = "コメントレコードの位置が正しくありません";

        /*Works
        * CHK_2
        */
        public static string recdnInfo_isCorrectRelation_1 = "電算コードは既に廃止されています。";
        /// <summary>
        /// The add-on code differs from that of the add-on item just before it.
        /// </summary>
        public static string recdnInfo_isCorrectRelation_2 = "直前の注加算項目と異なる注加算コードを持っています。";
        /// <summary>
        /// Add-on sequence numbers are out of ascending or alphabetical order.
        /// </summary>
        public static string recdnInfo_isCorrectRelation_3 = "注加算通番が昇順、アルファベット順になっていません。";
        /// <summary>
        /// The preceding procedure's computer code is not a valid procedure master entry.
        /// </summary>
        public static string recdnInfo_isCorrectRelation_4 = "直前の診療行為の電算コードが有効な診療行為マスタ項目として存在していません。";
        /// <summary>
        /// An add-on item carries its own treatment identification code and points.
        /// </summary>
        public static string recdnInfo_isCorrectRelation_5 = "加算項目にも関わらず単独で診療識別コードと点数が出力されています";
        /*Works
        * CHK_005
        */
        public static string recdnInfo_CheckKihonTenPos_1 = "診療識別が11～14の場合,診療行為の一連の中でも基本項目毎に合計点数を出力する必要があります。";
        /// <summary>
        /// Counterpart of _1 for point identification 4, the prefectural purchase price: totals are
        /// still required per basic item.
        /// </summary>
        public static string recdnInfo_CheckKihonTenPos_2 = "点数識別「4.都道府県購入価格」の診療行為の一連の中でも基本項目毎に合計点数を出力する必要があります。";

        /*Works
        * calc_001
        */
        public static string recdnInfo_CheckTenTotal_0 = "一連の診療行為の中に合計点数とマスタからの計算点数が一致しないものがあります。";
        /*Works
        * drge_003
        */
        public static string recdnInfo_CheckNyuuin_0 = "入外適用区分が不適切です。";
        /*Works
        * drge_004
        */
        public static string recdnInfo_CheckTanni_1 = "特定機材単位コードが入力されていません。";
        /// <summary>
        /// A unit code is set where it should have been omitted.
        /// </summary>
        public static string recdnInfo_CheckTanni_2 = "単位コードが設定されているのに単位コードが省略されていません。";
        /// <summary>
        /// Amount kind 5, a percentage add-on, requires the unit code to be omitted.
        /// </summary>
        public static string recdnInfo_CheckTanni_3 = "金額種別が「５：％加算」の特定機材であるのに単位コードが省略されていません。";

        /*Works
        * drge_005
        */
        public static string recdnInfo_CheckTanka_1 = "単価が入力されていません。";
        /// <summary>
        /// Unit price levels for this check: oxygen price missing, over the limit, not matching the
        /// master, or not needed.
        /// </summary>
        public static string recdnInfo_CheckTanka_2 = "酸素の単価が入力されていません。";
        public static string recdnInfo_CheckTanka_3 = "指定の上限を超えた単価が入力されています。";
        public static string recdnInfo_CheckTanka_4 = "マスタの単価と出力されている単価が一致しません。";
        public static string recdnInfo_CheckTanka_5 = "必要のない単価が入力されています。";

        /*Works
        * drge_006
        */
        public static string recdnInfo_CheckKingakuSyubetu_1 = "使用量が入力されていません。";
        /// <summary>
        /// Pairs with _1: _1 flags a missing usage amount, this one an unneeded one.
        /// </summary>
        public static string recdnInfo_CheckKingakuSyubetu_2 = "必要の無い使用量が入力されています。";
        /*Works
        * drge_007
        */
        public static string recdnInfo_CheckByoinShinryo_0 = "病院・診療所区分が不適切です。";
        /*Works
        * drge_009
        */
        public static string recdnInfo_CheckByoinShurui_0 = "不適切な地域加算があります。";
        /*Works
        * drge_010
        */
        public static string recdnInfo_CheckKizami_1 = "きざみ値計算対象の電算コードにも関わらず数量データが入力されていません。";
        /// <summary>
        /// Quantity is at or below the lower limit minus the step, so no points can be computed.
        /// </summary>
        public static string recdnInfo_CheckKizami_2 = "数量データが(下限値-きざみ値)の以下になっていて点数算定できません";
        /// <summary>
        /// Quantity is not a whole multiple of the step.
        /// </summary>
        public static string recdnInfo_CheckKizami_3 = "数量データがきざみ値の整数倍になっていません。";
        /// <summary>
        /// The step-based calculation result is wrong.
        /// </summary>
        public static string recdnInfo_CheckKizami_4 = "きざみ値計算が正しく行われていません。";
        /// <summary>
        /// A quantity is given for a code that is not step-calculated.
        /// </summary>
        public static string recdnInfo_CheckKizami_5 = "きざみ値計算対象ではない電算コードに、数量データが入力されています。";
        /*Works
        * drge_011
        */
        public static string recdnInfo_CheckHoukatu_0 = "包括対象検査の点数算出方法に沿った点数ではありません。";
        /*Works
        * drge_013
        */
        public static string recdnInfo_CheckKoukikourei_0 = "後期高齢者医療区分が不適切です。";
        /*Works
         * drge_014
         */

        public static string recdnInfo_CheckJikankasan_0 = "時間加算区分が不適切です。";
        /*Works
         * drge_016
         */
        public static string recdnInfo_CheckNyuuyouji_0 = "処置乳幼児加算区分が不適切です。";
        /*Works
         * drge_017
         */
        public static string recdnInfo_CheckTeisyussei_0 = "極低出生体重児加算区分が不適切です。";
        /*Works
         * drge_018
         */
        public static string recdnInfo_CheckGairai_0 = "外来管理加算区分が不適切です。";
        /*Works
         * drge_019
         */
        public static string recdnInfo_CheckEUS_0 = "超音波内視鏡加算区分が不適切です。";
        /*Works
         * drge_020
         */
        public static string recdnInfo_CheckUAS_0 = "超音波凝固切開装置等加算区分が不適切です。";
        /*Works
         * drge_021
         */
        public static string recdnInfo_CheckGazouKasan_0 = "画像等手術支援加算が不適切です。";
        /*Works
        * drge_022
        */
        public static string recdnInfo_CheckTimes_1 = "回数が上限回数を超えており、事務点検にて確認されます。";
        /// <summary>
        /// Milder than _1: the excess count is capped automatically instead of going to clerical
        /// inspection.
        /// </summary>
        public static string recdnInfo_CheckTimes_2 = "回数が上限回数を超えていますが、自動的に上限回数で算定されます。";
        /*Works
         * drge_023
         */
        public static string recdnInfo_CheckTuusoku_0 = "算定可能な診療行為がないのに、通則年齢加算が記録されています。";
        /*Works
         * drge_024
         */
        public static string recdnInfo_CheckGensan_0 = "入院基本料等減算対象識別が不適切です。";
        /*Works
         * drge_025
         */
        public static string recdnInfo_CheckSCEPkasan_0 = "脊髄誘発電位測定加算区分が不適切です。";
        /*Works
         * drge_026
         */
        public static string recdnInfo_CheckWithNDkasan_0 = "頸部郭清術併施加算区分が不適切です。";
        /*Works
         * drge_027
         */
        public static string recdnInfo_CheckJidouHougou_0 = "自動縫合器加算区分が不適切です。";
        /*Works
         * drge_028
         */
        public static string recdnInfo_CheckJidouHungou_0 = "自動吻合器加算区分が不適切です。";
        /*Works
         * drge_029
         */
        public static string recdnInfo_CheckTankiTaizai_0 = "短期滞在手術基本料を算定する手術が算定されていません。";
        /*Works
         * drge_030
         */
        public static string recdnInfo_CheckTeigen_0 = "逓減規定のない検査等に逓減の項目が存在します。";
        /*Works
         * drge_031
         */
        public static string recdnInfo_CheckAge_0 = "患者の年齢が上限・下限年齢におさまっていません。";
        /*Works
         * drge_032
         */
        public static string recdnInfo_CheckNenreiKasan_0 = "年齢加算上下限に患者年齢が収まっていません";
        /*Works
         * drge-033
         */
        public static string recdnInfo_CheckKijun_0 = "基準適合識別が不適切です。";
        /*Works
         * drge-034
         */
        public static string recdnInfo_CheckHoukatuRelation_0 = "被包括項目が算定されています。";
        /*Works
         * drge-035
         */
        public static string recdnInfo_CheckSanteijoken_0 = "指定の算定条件を超える診療行為です。";
        /*Works
        * batsu_004
        */
        public static string recdnInfo_Checkhaihandouji_1 = "背反条件が不適切です、この診療行為は一連行為中の次の診療行為に含まれます。";
        /// <summary>
        /// _1 means the procedure is absorbed by the next one in the series; this one means the two
        /// cannot be billed together.
        /// </summary>
        public static string recdnInfo_Checkhaihandouji_2 = "背反条件が不適切です、この診療行為は次の診療行為と同時に算定できません。";
        /*Works
         * batsu_005
         */
        public static string recdnInfo_Checkhaihanmonth_1 = "背反条件が不適切です、この診療行為は同じ月の次の診療行為に含まれます。";
        /// <summary>
        /// Same-month versions of the two conflict messages above.
        /// </summary>
        public static string recdnInfo_Checkhaihanmonth_2 = "背反条件が不適切です、この診療行為は同じ月の次の診療行為と同時に算定できません。";

        /*Works
        * batsu_013
        */
        public static string recdnInfo_CheckCheckNyuinkihon_1 = "一連の行為の中で加算識別番号が同一の加算項目が併算定されています。";
        /// <summary>
        /// Add-on items with differing inpatient basic fee identifiers appear in one series.
        /// </summary>
        public static string recdnInfo_CheckCheckNyuinkihon_2 = "一連の行為の中に入院基本料識別の異なる加算項目が算定されています。";

        #endregion

        #region MSGBOXの特値




        //アプリケーションログ
        public void setcurrentMSG(string CHKRESULT, string SyousaiMSG)
        {
            // Replaces, rather than appends to, any earlier message.
            currentMSG = CHKRESULT;
            // The detail is joined with no separator, for example "NG" and "x" give "NGx".
            if (SyousaiMSG != "")
            {
                currentMSG += SyousaiMSG;
            }
        }

        //アプリケーションログ
        public void setcurrentMSG(string chkresult)
        {
            // Overwrites with the result alone, discarding any earlier detail.
            currentMSG = chkresult;
        }


        //アプリケーションログ用
        public string getCurrentMSG()
        {

            // Returns the last value set, or an empty string before any setter runs; unlike the
            // static messages this value belongs to each instance.
            return currentMSG;
        }

        //アプリケーションログ
        private string currentMSG = "";

        #endregion

    }
}
