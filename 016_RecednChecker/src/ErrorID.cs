/*
 * Lists every error and warning code the checker can report, each as a named ErrorID with an
 * explicit integer and a Japanese comment giving its meaning. Values 1 to 66 run without gaps and
 * are mostly grouped by the record prefix in the name, such as SHOHO, TO, IY, SI and TEKIYO. Codes
 * whose comments carry the （歯） mark relate to dental receipts. A second range starting at 1001
 * holds the pharmacy and long-term dispensing checks.
 */
namespace RecednChecker
{
    //エラーコード設計指示書 記載エラーは入っていません
    public enum ErrorID
    {
        /// <summary>
        /// No member has the value 0, so default(ErrorID) or an unset field holds a number that
        /// matches no name here. Because every number is written out, reordering members never
        /// renumbers them.
        /// </summary>
        FIELD_NUMBER_NOT_MATCH = 1,     //項目数不一致
        FIELD_VACANT = 2,               //必須項目未入力
        FIELD_SIZE_DIFFERENT = 3,       //固定長項目の項目サイズエラー
        FIELD_SIZE_OVER = 4,            //非固定長の項目サイズエラー
        SHOHO_KASAN_BEFORE_KIHON = 5,   //基本調剤行為より調剤包装加算が先に出てきた
        SHOHO_KASAN_TUUBAN_MACHIGAI = 6,//基本調剤行為と調剤包装加算の通し番号違い
        SHOHO_KASAN_DIFFERENT_CODE = 7, //基本調剤行為と調剤包装加算の種別エラー
        SHOHO_KASAN_CHUU_AFTER_TSUUSOKU = 8,   //基本調剤行為と調剤包装加算が分かれない
        SHOHO_KIHONTENPOS = 9,          //必須基本調剤行為がない（処方調剤行為がない）、および特に長期調剤のないような場合
        SHOHO_TEN_TOTAL_NOT_EXIST = 10, //点数欄も金額欄もどちらにも値が入っていない明細があった場合
        KIZAMI_IS_ZERO = 11,            //刻みが0
        KIZAMI_UNDER_KAGEN = 12,        //刻みが限界値未満エラー
        SHOHO_TEN_TOTAL_DIFFERENT = 13, //調剤合計点数とレコード数合計値が不一致
        SHOHO_TEN_TOTAL_BOTH_TEN_AND_KINGAKU = 14,  //点数欄と金額欄の両方に値がはいっている明細があった場合
        SI_NYUGAI_NYUIN_SENYO = 15,     //傷病名：入院外専用
        SI_NYUGAI_GAIRAI_SENYO = 16,     //傷病名：外来専用
        TO_TANNI_CODE_ZERO = 17,        //単位コード0
        TO_TANNI_CODE_NOT_ZERO = 18,    //単位コード0以外
        TO_TANKA_ZERO = 19,             //単価ゼロ
        TO_SANSO_TANKA_ZERO = 20,       //酸素吸入単価ゼロ
        TO_SANSO_TANKA_OVER = 21,       //酸素吸入単価限度超過
        TO_TANKA_DIFFERENT = 22,        //単価レコード不一致
        TO_SHIYOURYOU_ZERO = 23,        //投与量ゼロ
        TO_SHIYOURYOU_NOT_ZERO = 24,        //投与量ゼロ以外
        IY_SHIYOURYOU_ZERO = 25,        //使用量ゼロ
        IY_SHIYOURYOU_NOT_ZERO = 26,        //使用量ゼロ以外
        SI_KIZAMI_ZERO = 27,            //傷病名刻みゼロ
        SI_KIZAMI_NOT_ZERO = 28,            //傷病名刻みゼロ以外
        SI_KOUKI = 29,                  //傷病名公費エラー
        SHOHO_JIKANKASAN_KUBUN = 30,    //基本・時間加算区分不整合
        SHOHO_KASAN_KUBUN_DIFFERENT = 31,   //基本・調剤包装加算区分不整合
        SI_JOUGEN_OVER_WARNING = 32,    //傷病名上限値超過警告
        SI_JOUGEN_OVER_ERROR = 33,      //傷病名上限値超過エラー
        SI_AGE_ERROR = 34,              //傷病名年齢エラー
        FIELD_TYPE_DIFFERENT = 35,      //固定長項目の項目タイプ相違
        TEKIYO_SANTEIBI_NOT_ZERO = 36,              //摘要欄省略エラー：算定日がゼロ以外
        TEKIYO_SANTEIBI_ZERO = 37,                  //摘要欄省略エラー：算定日ゼロ
        TEKIYO_SANTEIBI_YOKO_DIFFERENT = 38,        //摘要欄算定日不整合（よこ）実施されていない明細の摘要欄に登録
        TEKIYO_SANTEIBI_TATE_DIFFERENT = 39,        //摘要欄算定日不整合（たて）算定日に摘要欄登録なし
        TEKIYO_KAISUU_NOT_ZERO = 40,    //摘要欄省略エラー：回数がゼロ以外
        TEKIYO_KAISUU_ZERO = 41,        //摘要欄省略エラー：回数ゼロ
        HO_GOUKEI_TENSU_DIFFERENT = 42, //包括診療行為集計エラー（点数）
        KO_GOUKEI_TENSU_DIFFERENT = 43, //出来高合計点数とレコード数合計値が不一致
        RR_GOUKEI_TENSU_DIFFERENT = 44, //出来高点数エラー
        RR_GOUKEI_KINGAKU_DIFFERENT = 45, //出来高金額エラー
        RE_NAME_NO_SPACE = 46,           //レセプト全般：請求書名称がスペースで始まっていない
        FIELD_GAIJI = 47,               //外字警告
        SI_DENCD_HAISHI = 48,           //傷病名廃止コード
        SI_DENCD_NOT_FOUND = 49,        //傷病名名称マスター不存在
        IY_DENCD_HAISHI = 50,           //医薬品名廃止コード
        IY_DENCD_NOT_FOUND = 51,        //医薬品名名称マスター不存在
        TO_DENCD_HAISHI = 52,           //特定器材名廃止コード
        TO_DENCD_NOT_FOUND = 53,        //特定器材名称マスター不存在
        SY_DENCD_HAISHI = 54,           //傷病名（C）記載傷病名廃止コード
        SY_DENCD_NOT_FOUND = 55,        //傷病名（C）記載傷病名名称マスター不存在
        HO_KIGOU_BANGOU_KUUHAKU = 56,   //保険者番号の記号および番号が未記入
        UNEXCEPETED_EXCEPTION = 57,     //予期しないエラー
        RECEIPT_NOT_EXIST = 58,         //途中でレセプトレコードがなくなってしまった
        SY_NOT_EXIST = 59,              //（歯）傷病名（C）レコードが存在しない

        /// <summary>
        /// Codes 60 to 66 form the dental group, marked （歯） in their comments.
        /// </summary>
        RE_IS_KARI_RECEIPT = 60,        //（歯）レセプト全般：該当レセプトが仮
        SHOHO_HEIMA_TENSU_DIFFERENT = 61,   //（歯）薬剤情報・併用加算点数

        SI_SHINRYOSHIKIBETSU_DIFFERENT = 62,    //（歯）傷病名診療識別照会

        TO_KEIKANENGETU = 63,   //（歯）特定器材:保存年月とレセ全般の診療年月不一致

        SHOHOU_KIHONKOUMOKU_IS_NOT_KIHONKOUMOKU = 64,
        AR_GOUKEI_KINGAKU_DIFFERENT = 65,       //（歯）固定報酬合計：レセ全般集計レコード:合計金額とレコード数の合計不一致

        SI_MITEIGI_HOUKATUID = 66,   //（歯）（C）レコード：名称未定義、かつ包括ＩＤ="HH"

        /// <summary>
        /// Numbering jumps here from 66 to 1001, leaving 67 to 1000 unused. A new code for the
        /// first group takes 67, and a new code for this group takes the next free number after the
        /// current highest.
        /// </summary>
        SH_AND_KI_NOT_EXIST = 1001, //処方レコードのセットが絶対条件
        RE_NOT_MATCH_HOKEN_NUM = 1002,  //レセプト全般を保健医療機関が不一致
        IY_AND_TO_NOT_EXIST = 1003, //医薬品&特定器材が1レセプト内にない

        //長期調剤
        SH_TOKUBETSU_SHIJI_NULL = 1004, //特別指示がNULL
        /// <summary>
        /// Codes 1004 to 1012 fall under the 長期調剤 heading above. From 1013 on, the codes have no
        /// heading.
        /// </summary>
        SH_YOUHOU_NOT_EXIST = 1005, //用法無し（外用、内服）
        CZ_SANTEI_SAKI_DIFFERENT = 1006,   //算定先Dが、算定先A,B,Cと不一致
        CZ_SANTEI_KUBUN_4_EXCEPT_NAIFUKU = 1007,   //算定区分が「4：調剤料及び調剤後の薬剤料」のもので、内服系以外
        CZ_KONGOU_KUBUN_NOT_EXIST = 1008,   //混合区分が一行でも存在し、混合場所が未記入
        CZ_JIKA_KEIRYO_AND_ZAIKEI_DIFFERENT = 1009, //自家製剤加算を算定しているのに剤型が不一致
        CZ_YAKUZAIRYO_DIFFERENT = 1010,     //処方医薬品レコードの単位薬剤料の合計と合致せず
        CZ_NAIFUKUIGAI_SUURYO_UPPER2 = 1011,  //内服薬以外で数量が２以上
        CZ_CHOZAIBI_DIFFERENT = 1012,       //長期調剤（Ａ）もしくは（Ｂ）の調剤年月・交付年月日が、処方箋交付年月日と不一致
        RE_IRYOUKIKANMEISHO = 1013, //医療機関名称不一致
        RE_IRYOUKIKANJUSHO = 1014,  //医療機関住所一致

        SH_TANIYAKUZAIRYO_DIFFERENT = 1015, //単位薬剤料レコード不一致

        /// <summary>
        /// This is the highest value in use, so the next code in this range would be 1017.
        /// </summary>
        SI_NOT_EXIST_HISSU_SENTAKUCOMMENT = 1016, //薬局のみ項目で（C）レコードが存在しないときの必須選択　2023年10月追加
    }
}
