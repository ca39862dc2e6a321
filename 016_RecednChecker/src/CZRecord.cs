/*
 * Splits one comma-separated CZ line into the values it needs and keeps up to ten addition triples
 * as CZKasan objects, all exposed through read-only properties. Defs picks one of three static
 * column layouts: the IsRousai flag first, then the billing month from
 * AllReceiptsChozai.SeikyuTsuki. Check runs the base checks and then four rules that compare this
 * line's values with members of sh. Each failure is reported with the 1-based item number of the
 * column at fault. Ten and GetTensu add up the index-13 points and the addition points; GetTensu
 * also passes each value's own burden class to GetTenByKubun.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Windows.Forms;
using System.Xml.Serialization;

namespace RecednChecker
{
    /// <summary>
    /// レセプトCZレコード
    /// </summary>
    public class CZRecord : IChouzaiShohouRecord
    {
        #region フィールド定義

        /// <summary>
        /// 算定区分
        /// </summary>
        private int santeiKubun;

        /// <summary>
        /// 算定先ＳＨシリアル番号
        /// </summary>
        private int santeisakiNo;

        /// <summary>
        /// 調剤数量
        /// </summary>
        private int chozaiSuuryo;

        /// <summary>
        /// 調剤点数
        /// </summary>
        private int chozaiTensuu;

        /// <summary>
        /// 調剤料負担区分
        /// </summary>
        private string chozaiFutanKubun;

        /// <summary>
        /// 処方せん受付回
        /// </summary>
        private int uketsuke;

        /// <summary>
        /// 調剤月日
        /// </summary>
        private int chozaibi;

        #region 公開プロパティ

        /// <summary>算定区分 <c>取得のみ</c></summary>
        public int SanteiKubun
        {
            get { return santeiKubun; }
        }

        /// <summary>算定先ＳＨシリアル番号 <c>取得のみ</c></summary>
        public int SanteisakiNo
        {
            get { return santeisakiNo; }
        }

        /// <summary>調剤数量 <c>取得のみ</c></summary>
        public int ChozaiSuuryo
        {
            get { return chozaiSuuryo; }
        }

        /// <summary>調剤点数 <c>取得のみ</c></summary>
        public int ChozaiTensuu
        {
            // Holds the 薬剤料 points read from index 13, not the 調剤料 points at index 10.
            get { return chozaiTensuu; }
        }

        /// <summary>調剤負担区分 <c>取得のみ</c></summary>
        public string ChozaiFutanKubun
        {
            // Null when the line has fewer than seven fields, because the constructor then never
            // assigns it.
            get { return chozaiFutanKubun; }
        }

        /// <summary>処方せん受付回 <c>取得のみ</c></summary>
        public int Uketsuke
        {
            get { return uketsuke; }
        }

        /// <summary>調剤月日 <c>取得のみ</c></summary>
        public int Chozaibi
        {
            get { return chozaibi; }
        }

        #endregion
        #endregion

        #region フィールド

        /// <summary>
        /// Addition rows in column order; the constructor stores at most ten and stops at the first
        /// slot whose code is 0.
        /// </summary>
        List<CZKasan> aKasan = new List<CZKasan>();

        #endregion

        #region 公開コンストラクタ
        /// <summary>
        /// CZレコードを初期化する
        /// </summary>
        /// <param name="line">レセプト登録レコードとして読み取った文字列</param>
        /// <param name="lineNo">このレコードが含まれていた行番号</param>
        internal CZRecord(string line, int lineNo) 
            : base(line, lineNo)
        {
            // ','で分割する
            string[] fields = line.Split(',');

            // Each column is read only when the split produced enough fields, so a short line
            // leaves later members at their defaults: 0 for the ints, null for the string.
            // int.TryParse also gives 0 for an empty or non-numeric column, so a stored 0 can't
            // tell a missing value from a written zero.
            if (fields.Length > 3)
            {
                // j=3：調剤月日
                int.TryParse(fields[3], out chozaibi);
            }

            if (fields.Length > 4)
            {
                // j=4：処方せん受付回
                int.TryParse(fields[4], out uketsuke);
            }

            if (fields.Length > 5)
            {
                // j=5：調剤数量
                int.TryParse(fields[5], out chozaiSuuryo);
            }

            // The burden class is kept as the raw column text and is later handed to GetFutanHoken
            // in GetTensu.
            if (fields.Length > 6)
            {
                // 11：調剤料 負担区分
                chozaiFutanKubun = fields[6];
            }

            if (fields.Length > 7)
            {
                // 12：調剤料 算定区分
                int.TryParse(fields[7], out santeiKubun);
            }

            // santeisakiNo matters to CheckSanteisaki only when santeiKubun is 2.
            if (fields.Length > 8)
            {
                // 13：調剤料 算定先Ｎｏ
                int.TryParse(fields[8], out santeisakiNo);
            }

            // Index 13 is the 薬剤料 点数 column in all three layouts. Indexes 9 to 12 are passed over,
            // so the 調剤料 code and points are not stored.
            if (fields.Length > 13)
            {
                // 19：薬剤料(調剤報酬明細書に記載）
                int.TryParse(fields[13], out chozaiTensuu);
            }

            // 加算行は最大10行まで読み取る
            for (int i = 1; i <= 10; i++)
            {
                // Slots are tried from 1 to 10, and the loop stops at the first one whose Dencd is
                // 0, whether that code column was empty, non-numeric or past the end of the line.
                // A slot written after an empty one is never read: with codes only in slots 1, 2
                // and 4, just two CZKasan objects are kept.
                CZKasan kasan = new CZKasan(fields, i);
                if (kasan.Dencd == 0)
                    break;
                aKasan.Add(kasan);
            }
        }
        #endregion

        #region 基本チェック関数

        /// <summary>フィールド定義 <c>取得のみ</c></summary>
        public override FieldDefCollection Defs
        {
            get {
                // The 労災 layout is chosen whatever the billing month. Otherwise the month,
                // compared as a yyyymm number, decides: 202203 gives _defs_cho, and 202204 or
                // later gives _defs_cho_202204.
                if (IsRousai)
                    return _defs_rousai;
                // 2022年4月請求分以降に適応。
                if (AllReceiptsChozai.SeikyuTsuki >= 202204)
                    return _defs_cho_202204;
                return _defs_cho; 
            }
        }

        /// <summary>
        /// このレコードから病名の識別を取得する
        /// </summary>
        /// <returns>このレコードに病名の主病・転帰を識別する識別があれば主病・転帰の識別またはパターン
        ///          このレコードに病名の有無を識別する識別があれば有無の識別またはパターン
        ///          このレコードに対象病名識別がなければ空文字列</returns>
        public override string GetShikibetsu()
        {
            // Always returns an empty string, the result the summary gives for a record with no 病名
            // identifier.
            return "";
        }
        #endregion

        #region 公開プロパティ
        /// <summary>加算行情報<c>取得のみ</c></summary>
        public CZKasan[] Kasan
        {
            // Each read returns a new array copied from the list, so callers can't add or remove
            // addition rows through it.
            get { return aKasan.ToArray(); }
        }
        #endregion

        #region チェック

        /// <summary>
        /// Applies only when santeiKubun is 2; then santeisakiNo must equal sh.ShohouNo. For
        /// example, santeisakiNo 3 with ShohouNo 3 passes and with ShohouNo 4 reports an error; any
        /// other santeiKubun skips the test.
        /// </summary>
        private void CheckSanteisaki(ErrorWriter ew)
        {
            // CZと自分を含むSHのシリアル番号が違っていたらエラー
            if (santeiKubun == 2 && sh.ShohouNo != santeisakiNo)
            {
                // The 9 is the item number of the 算定先 column, index 8 plus one; each rule in this
                // class passes the 1-based position of the column it blames.
                this.ErrorOut(ew, ErrorID.CZ_SANTEI_SAKI_DIFFERENT, 9,
                    "同一CZの算定区分（項目番号8）が「2」である場合、項目番号9の算定先Noは所属するSHと同じ番号でなければならない。", "");
            }
        }

        /// <summary>
        /// 算定区分がおかしい物を検出する
        /// </summary>
        /// <param name="ew">エラー出力先</param>
        private void CheckSanteiKubun(ErrorWriter ew)
        {
            // Fires only for santeiKubun 4 together with sh.IsNaifukuyaku false; santeiKubun 4
            // with IsNaifukuyaku true, or any other santeiKubun, passes. Item 8 is the 算定区分 column
            // at index 7.
            if (santeiKubun == 4 && !sh.IsNaifukuyaku)
            {
                this.ErrorOut(ew, ErrorID.CZ_SANTEI_KUBUN_4_EXCEPT_NAIFUKU, 8,
                    "剤型が内服薬以外のときには算定区分は「4」になってはいけない。", "");
            }
        }

        /// <summary>
        /// 薬剤料チェック
        /// </summary>
        /// <param name="ew">エラー出力先</param>
        private void CheckYakuzairyou(ErrorWriter ew)
        {
            // The expected points are sh.TanniYakuzairyo times the quantity, and they must match
            // chozaiTensuu exactly. For example, 12 × 7 = 84 passes when chozaiTensuu is 84 and
            // reports item 14 when it is 83. A quantity of 0, including one that failed to parse,
            // expects 0 points.
            int expected = sh.TanniYakuzairyo * chozaiSuuryo;

            if (expected != chozaiTensuu)
            {
                this.ErrorOut(ew, ErrorID.CZ_YAKUZAIRYO_DIFFERENT, 14,
                    "単位薬剤料*調剤数量の値が薬剤料と一致しない。", "");
            }
        }

        /// <summary>
        /// 内服薬以外を２つ以上調剤しているものを検出する
        /// </summary>
        /// <param name="ew">エラー出力先</param>
        private void CheckCyozaiSuuryo(ErrorWriter ew)
        {
            // Quantities of 2 or more are flagged only when sh.IsNaifukuyaku is false; 0 and 1
            // always pass, and any quantity passes when IsNaifukuyaku is true. Item 6 is the 調剤数量
            // column at index 5.
            if (!sh.IsNaifukuyaku && chozaiSuuryo > 1)
            {
                this.ErrorOut(ew, ErrorID.CZ_NAIFUKUIGAI_SUURYO_UPPER2, 6,
                    "内服薬以外で調剤数量が「2」以上を記録している。", "");
            }
        }

        /// <summary>
        /// 全チェック実施
        /// </summary>
        /// <param name="ew">エラー出力先</param>
        public override void Check(ErrorWriter ew)
        {
            // base.Check runs first, then the four rules in a fixed order. No rule stops the
            // others, so one line can write several errors; an exception thrown by one rule skips
            // the rules after it.
            base.Check(ew);
            CheckSanteisaki(ew);
            CheckSanteiKubun(ew);
            CheckYakuzairyou(ew);
            CheckCyozaiSuuryo(ew);
        }

        #endregion

        #region 点数/包括管理で使用する基本

        /// <summary>
        /// 算定行も含めた点数
        /// </summary>
        /// <returns>そのレコードに記載されているすべての点数の合計</returns>
        override public int Ten
        {
            get
            {
                // Adds the index-13 points and every stored addition without regard to burden
                // class: 84 with additions of 32 and 10 gives 126. Slots after the first zero code
                // count for nothing because they were never stored.
                int sum = chozaiTensuu;

                foreach (CZRecord.CZKasan k in aKasan)
                    sum += k.Ten;

                return sum;
            }
        }

        /// <summary>
        /// 指定された負担区分に対応する点数を算出する
        /// </summary>
        /// <param name="hoken">保険？公費？</param>
        /// <returns>算定行も含めた点数</returns>
        override public int GetTensu(FutanHoken hoken)
        {
            int ten = 0;

            // The main points and each addition are routed separately through GetTenByKubun. The
            // main value carries chozaiFutanKubun and each addition its own FutanKubun, each
            // mapped by GetFutanHoken, and the returned values for the requested hoken are summed.
            ten += GetTenByKubun(
                GetFutanHoken(this.chozaiFutanKubun),
                hoken, this.chozaiTensuu);

            foreach (CZRecord.CZKasan k in aKasan)
                ten += GetTenByKubun(
                    GetFutanHoken(k.FutanKubun),
                    hoken, k.Ten);

            return ten;
        }
        #endregion

        #region 構成定義
        #region 調剤
        /// <summary>
        /// Non-労災 layout before the 202204 billing month: 48 columns. There are 15 fixed ones, then
        /// ten addition triples (負担区分, コード, 点数) at indexes 15 to 44, then three trailing columns.
        /// The constructor's indexes 3 to 8 and 13, and CZKasan's offset of 12 + num × 3, follow
        /// this order.
        /// </summary>
        static readonly FieldDefCollection _defs_cho = new FieldDefCollection(new FieldDef[]
        {
            new FieldDef("レコード識別情報", FieldType.EISUU, 2, true, Necessary.HISSU), // 1
            new FieldDef("医師番号", FieldType.SUUJI, 2, true, Necessary.HISSU), // 1
            new FieldDef("処方月日", FieldType.SUUJI, 7, true, Necessary.HISSU), // 1
            new FieldDef("調剤月日", FieldType.SUUJI, 7, true, Necessary.HISSU), // 1
            new FieldDef("処方せん受付回", FieldType.SUUJI, 2, false, Necessary.HISSU), // 1
            new FieldDef("調剤数量", FieldType.SUUJI, 3, false, Necessary.HISSU), // 1
            new FieldDef("調剤料 負担区分", FieldType.EISUU, 1, true, Necessary.HISSU), // 1
            new FieldDef("調剤料 算定区分", FieldType.SUUJI, 1, true, Necessary.HISSU), // 1
            new FieldDef("調剤料 算定先Ｎｏ", FieldType.SUUJI, 2, true, Necessary.HISSU), // 1
            new FieldDef("調剤料 コード", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU), // 251
            new FieldDef("調剤料 点数", FieldType.SUUJI, 4, false, Necessary.SHOURYAKU_KANOU), // 10
            new FieldDef("分割調剤 分割区分", FieldType.SUUJI, 1, false, Necessary.SHOURYAKU_KANOU), // 9
            new FieldDef("分割調剤 前回までの数量", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU), // 651
            new FieldDef("薬剤料 点数", FieldType.SUUJI, 7, true, Necessary.HISSU), // 1,001
            new FieldDef("薬剤料 予備", FieldType.SUUJI, 7, false, Necessary.SHOURYAKU), // 1
            new FieldDef("加算料１ 負担区分", FieldType.EISUU, 1, false, Necessary.SHOURYAKU_KANOU), // 1
            new FieldDef("加算料１ コード", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU), // 351
            new FieldDef("加算料１ 点数", FieldType.SUUJI, 4, false, Necessary.SHOURYAKU_KANOU), // 1,501
            new FieldDef("加算料２ 負担区分", FieldType.EISUU, 1, false, Necessary.SHOURYAKU_KANOU), // 2
            new FieldDef("加算料２ コード", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU), // 351
            new FieldDef("加算料２ 点数", FieldType.SUUJI, 4, false, Necessary.SHOURYAKU_KANOU), // 1,501
            new FieldDef("加算料３ 負担区分", FieldType.EISUU, 1, false, Necessary.SHOURYAKU_KANOU), // 3
            new FieldDef("加算料３ コード", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU), // 351
            new FieldDef("加算料３ 点数", FieldType.SUUJI, 4, false, Necessary.SHOURYAKU_KANOU), // 1,501
            new FieldDef("加算料４ 負担区分", FieldType.EISUU, 1, false, Necessary.SHOURYAKU_KANOU), // 4
            new FieldDef("加算料４ コード", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU), // 351
            new FieldDef("加算料４ 点数", FieldType.SUUJI, 4, false, Necessary.SHOURYAKU_KANOU), // 1,501
            new FieldDef("加算料５ 負担区分", FieldType.EISUU, 1, false, Necessary.SHOURYAKU_KANOU), // 6
            new FieldDef("加算料５ コード", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU), // 351
            new FieldDef("加算料５ 点数", FieldType.SUUJI, 4, false, Necessary.SHOURYAKU_KANOU), // 1,501
            new FieldDef("加算料６ 負担区分", FieldType.EISUU, 1, false, Necessary.SHOURYAKU_KANOU), // 5
            new FieldDef("加算料６ コード", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU), // 351
            new FieldDef("加算料６ 点数", FieldType.SUUJI, 4, false, Necessary.SHOURYAKU_KANOU), // 1,501
            new FieldDef("加算料７ 負担区分", FieldType.EISUU, 1, false, Necessary.SHOURYAKU_KANOU), // 7
            new FieldDef("加算料７ コード", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU), // 351
            new FieldDef("加算料７ 点数", FieldType.SUUJI, 4, false, Necessary.SHOURYAKU_KANOU), // 1,501
            new FieldDef("加算料８ 負担区分", FieldType.EISUU, 1, false, Necessary.SHOURYAKU_KANOU), // 8
            new FieldDef("加算料８ コード", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU), // 351
            new FieldDef("加算料８ 点数", FieldType.SUUJI, 4, false, Necessary.SHOURYAKU_KANOU), // 1,501
            new FieldDef("加算料９ 負担区分", FieldType.EISUU, 1, false, Necessary.SHOURYAKU_KANOU), // 9
            new FieldDef("加算料９ コード", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU), // 351
            new FieldDef("加算料９ 点数", FieldType.SUUJI, 4, false, Necessary.SHOURYAKU_KANOU), // 1,501
            new FieldDef("加算料１０ 負担区分", FieldType.EISUU, 1, false, Necessary.SHOURYAKU_KANOU), // 10
            new FieldDef("加算料１０ コード", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU), // 351
            new FieldDef("加算料１０ 点数", FieldType.SUUJI, 4, false, Necessary.SHOURYAKU_KANOU), // 1,501
            new FieldDef("一包化日数", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU), // 7
            new FieldDef("分割調剤 分割調剤種類", FieldType.SUUJI, 1, false, Necessary.SHOURYAKU_KANOU), // 9
            new FieldDef("分割調剤 前回までの一包化日数", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU), // 657
        });

        /// <summary>
        /// Keeps the same first 48 columns as _defs_cho, then adds 13 more for 包括管理料等, 他医療機関受診,
        /// 外来服薬支援料2 and 調剤管理料 with its 時間外加算等 triple, 61 in all. The constructor reads none of the
        /// added columns.
        /// </summary>
        static readonly FieldDefCollection _defs_cho_202204 = new FieldDefCollection(new FieldDef[]
        {
            new FieldDef("レコード識別情報", FieldType.EISUU, 2, true, Necessary.HISSU), // 1
            new FieldDef("医師番号", FieldType.SUUJI, 2, true, Necessary.HISSU), // 1
            new FieldDef("処方月日", FieldType.SUUJI, 7, true, Necessary.HISSU), // 1
            new FieldDef("調剤月日", FieldType.SUUJI, 7, true, Necessary.HISSU), // 1
            new FieldDef("処方せん受付回", FieldType.SUUJI, 2, false, Necessary.HISSU), // 1
            new FieldDef("調剤数量", FieldType.SUUJI, 3, false, Necessary.HISSU), // 1
            new FieldDef("調剤料 負担区分", FieldType.EISUU, 1, true, Necessary.HISSU), // 1
            new FieldDef("調剤料 算定区分", FieldType.SUUJI, 1, true, Necessary.HISSU), // 1
            new FieldDef("調剤料 算定先Ｎｏ", FieldType.SUUJI, 2, true, Necessary.HISSU), // 1
            new FieldDef("調剤料 コード", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU), // 251
            new FieldDef("調剤料 点数", FieldType.SUUJI, 4, false, Necessary.SHOURYAKU_KANOU), // 10
            new FieldDef("分割調剤 分割区分", FieldType.SUUJI, 1, false, Necessary.SHOURYAKU_KANOU), // 9
            new FieldDef("分割調剤 前回までの数量", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU), // 651
            new FieldDef("薬剤料 点数", FieldType.SUUJI, 7, true, Necessary.HISSU), // 1,001
            new FieldDef("薬剤料 予備", FieldType.SUUJI, 7, false, Necessary.SHOURYAKU), // 1
            new FieldDef("加算料１ 負担区分", FieldType.EISUU, 1, false, Necessary.SHOURYAKU_KANOU), // 1
            new FieldDef("加算料１ コード", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU), // 351
            new FieldDef("加算料１ 点数", FieldType.SUUJI, 4, false, Necessary.SHOURYAKU_KANOU), // 1,501
            new FieldDef("加算料２ 負担区分", FieldType.EISUU, 1, false, Necessary.SHOURYAKU_KANOU), // 2
            new FieldDef("加算料２ コード", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU), // 351
            new FieldDef("加算料２ 点数", FieldType.SUUJI, 4, false, Necessary.SHOURYAKU_KANOU), // 1,501
            new FieldDef("加算料３ 負担区分", FieldType.EISUU, 1, false, Necessary.SHOURYAKU_KANOU), // 3
            new FieldDef("加算料３ コード", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU), // 351
            new FieldDef("加算料３ 点数", FieldType.SUUJI, 4, false, Necessary.SHOURYAKU_KANOU), // 1,501
            new FieldDef("加算料４ 負担区分", FieldType.EISUU, 1, false, Necessary.SHOURYAKU_KANOU), // 4
            new FieldDef("加算料４ コード", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU), // 351
            new FieldDef("加算料４ 点数", FieldType.SUUJI, 4, false, Necessary.SHOURYAKU_KANOU), // 1,501
            new FieldDef("加算料５ 負担区分", FieldType.EISUU, 1, false, Necessary.SHOURYAKU_KANOU), // 6
            new FieldDef("加算料５ コード", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU), // 351
            new FieldDef("加算料５ 点数", FieldType.SUUJI, 4, false, Necessary.SHOURYAKU_KANOU), // 1,501
            new FieldDef("加算料６ 負担区分", FieldType.EISUU, 1, false, Necessary.SHOURYAKU_KANOU), // 5
            new FieldDef("加算料６ コード", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU), // 351
            new FieldDef("加算料６ 点数", FieldType.SUUJI, 4, false, Necessary.SHOURYAKU_KANOU), // 1,501
            new FieldDef("加算料７ 負担区分", FieldType.EISUU, 1, false, Necessary.SHOURYAKU_KANOU), // 7
            new FieldDef("加算料７ コード", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU), // 351
            new FieldDef("加算料７ 点数", FieldType.SUUJI, 4, false, Necessary.SHOURYAKU_KANOU), // 1,501
            new FieldDef("加算料８ 負担区分", FieldType.EISUU, 1, false, Necessary.SHOURYAKU_KANOU), // 8
            new FieldDef("加算料８ コード", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU), // 351
            new FieldDef("加算料８ 点数", FieldType.SUUJI, 4, false, Necessary.SHOURYAKU_KANOU), // 1,501
            new FieldDef("加算料９ 負担区分", FieldType.EISUU, 1, false, Necessary.SHOURYAKU_KANOU), // 9
            new FieldDef("加算料９ コード", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU), // 351
            new FieldDef("加算料９ 点数", FieldType.SUUJI, 4, false, Necessary.SHOURYAKU_KANOU), // 1,501
            new FieldDef("加算料１０ 負担区分", FieldType.EISUU, 1, false, Necessary.SHOURYAKU_KANOU), // 10
            new FieldDef("加算料１０ コード", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU), // 351
            new FieldDef("加算料１０ 点数", FieldType.SUUJI, 4, false, Necessary.SHOURYAKU_KANOU), // 1,501
            new FieldDef("一包化日数", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU), // 7
            new FieldDef("分割調剤 分割調剤種類", FieldType.SUUJI, 1, false, Necessary.SHOURYAKU_KANOU), // 9
            new FieldDef("分割調剤 前回までの一包化日数", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU), // 657
            new FieldDef("包括管理料等", FieldType.SUUJI, 2, false, Necessary.SHOURYAKU_KANOU), // 658
            new FieldDef("他医療機関受診に係る処方箋受付", FieldType.SUUJI, 2, false, Necessary.SHOURYAKU_KANOU), // 660
            new FieldDef("外来服薬支援料2 負担区分", FieldType.EISUU, 1, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("外来服薬支援料2 コード", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("外来服薬支援料2 点数", FieldType.SUUJI, 4, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("調剤管理料 負担区分", FieldType.EISUU, 1, true, Necessary.SHOURYAKU_KANOU),
            new FieldDef("調剤管理料 算定区分", FieldType.SUUJI, 1, true, Necessary.SHOURYAKU_KANOU),
            new FieldDef("調剤管理料 算定先Ｎｏ", FieldType.SUUJI, 2, true, Necessary.SHOURYAKU_KANOU),
            new FieldDef("調剤管理料 コード", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("調剤管理料 点数", FieldType.SUUJI, 4, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("調剤管理料 時間外加算等 負担区分", FieldType.EISUU, 1, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("調剤管理料 時間外加算等 コード", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("調剤管理料 時間外加算等 点数", FieldType.SUUJI, 4, false, Necessary.SHOURYAKU_KANOU),
        });
        #endregion

        #region 労災
        /// <summary>
        /// Still 48 columns, but 予備 columns stand where the burden classes are: index 6 and the
        /// first column of every addition triple. CZKasan still reads that first column into
        /// FutanKubun, so on 労災 lines FutanKubun holds the 予備 column's text.
        /// </summary>
        static readonly FieldDefCollection _defs_rousai = new FieldDefCollection(new FieldDef[]
        {
            new FieldDef("レコード識別情報", FieldType.EISUU, 2, true, Necessary.HISSU), // 1
            new FieldDef("医師番号", FieldType.SUUJI, 2, true, Necessary.HISSU), // 1
            new FieldDef("処方月日", FieldType.SUUJI, 7, true, Necessary.HISSU), // 1
            new FieldDef("調剤月日", FieldType.SUUJI, 7, true, Necessary.HISSU), // 1
            new FieldDef("処方せん受付回", FieldType.SUUJI, 2, false, Necessary.HISSU), // 1
            new FieldDef("調剤数量", FieldType.SUUJI, 3, false, Necessary.HISSU), // 1
            new FieldDef("予備１", FieldType.EISUU, 1, false, Necessary.SHOURYAKU), // 1
            new FieldDef("調剤料 算定区分", FieldType.SUUJI, 1, true, Necessary.HISSU), // 1
            new FieldDef("調剤料 算定先Ｎｏ", FieldType.SUUJI, 2, true, Necessary.HISSU), // 1
            new FieldDef("調剤料 コード", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU), // 251
            new FieldDef("調剤料 点数", FieldType.SUUJI, 4, false, Necessary.SHOURYAKU_KANOU), // 10
            new FieldDef("分割調剤 分割区分", FieldType.SUUJI, 1, false, Necessary.SHOURYAKU_KANOU), // 9
            new FieldDef("分割調剤 前回までの数量", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU), // 651
            new FieldDef("薬剤料 点数", FieldType.SUUJI, 7, true, Necessary.HISSU), // 1,001
            new FieldDef("薬剤料 予備", FieldType.SUUJI, 7, false, Necessary.SHOURYAKU), // 1,001
            new FieldDef("予備３", FieldType.EISUU, 1, false, Necessary.SHOURYAKU), // 2
            new FieldDef("加算料１ コード", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU), // 52
            new FieldDef("加算料１ 点数", FieldType.SUUJI, 4, false, Necessary.SHOURYAKU_KANOU), // 1,002
            new FieldDef("予備３", FieldType.EISUU, 1, false, Necessary.SHOURYAKU), // 1,003
            new FieldDef("加算料２ コード", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU), // 52
            new FieldDef("加算料２ 点数", FieldType.SUUJI, 4, false, Necessary.SHOURYAKU_KANOU), // 1,002
            new FieldDef("予備３", FieldType.EISUU, 1, false, Necessary.SHOURYAKU), // 1,003
            new FieldDef("加算料３ コード", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU), // 52
            new FieldDef("加算料３ 点数", FieldType.SUUJI, 4, false, Necessary.SHOURYAKU_KANOU), // 1,002
            new FieldDef("予備３", FieldType.EISUU, 1, false, Necessary.SHOURYAKU), // 1,003
            new FieldDef("加算料４ コード", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU), // 52
            new FieldDef("加算料４ 点数", FieldType.SUUJI, 4, false, Necessary.SHOURYAKU_KANOU), // 1,002
            new FieldDef("予備３", FieldType.EISUU, 1, false, Necessary.SHOURYAKU), // 1,003
            new FieldDef("加算料５ コード", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU), // 52
            new FieldDef("加算料５ 点数", FieldType.SUUJI, 4, false, Necessary.SHOURYAKU_KANOU), // 1,002
            new FieldDef("予備３", FieldType.EISUU, 1, false, Necessary.SHOURYAKU), // 1,003
            new FieldDef("加算料６ コード", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU), // 52
            new FieldDef("加算料６ 点数", FieldType.SUUJI, 4, false, Necessary.SHOURYAKU_KANOU), // 1,002
            new FieldDef("予備３", FieldType.EISUU, 1, false, Necessary.SHOURYAKU), // 1,003
            new FieldDef("加算料７ コード", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU), // 52
            new FieldDef("加算料７ 点数", FieldType.SUUJI, 4, false, Necessary.SHOURYAKU_KANOU), // 1,002
            new FieldDef("予備３", FieldType.EISUU, 1, false, Necessary.SHOURYAKU), // 1,003
            new FieldDef("加算料８ コード", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU), // 52
            new FieldDef("加算料８ 点数", FieldType.SUUJI, 4, false, Necessary.SHOURYAKU_KANOU), // 1,002
            new FieldDef("予備３", FieldType.EISUU, 1, false, Necessary.SHOURYAKU), // 1,003
            new FieldDef("加算料９ コード", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU), // 52
            new FieldDef("加算料９ 点数", FieldType.SUUJI, 4, false, Necessary.SHOURYAKU_KANOU), // 1,002
            new FieldDef("予備３", FieldType.EISUU, 1, false, Necessary.SHOURYAKU), // 1,003
            new FieldDef("加算料１０ コード", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU), // 52
            new FieldDef("加算料１０ 点数", FieldType.SUUJI, 4, false, Necessary.SHOURYAKU_KANOU), // 1,002
            new FieldDef("一包化日数", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU), // 7
            new FieldDef("分割調剤 分割調剤種類", FieldType.SUUJI, 1, false, Necessary.SHOURYAKU_KANOU), // 9
            new FieldDef("分割調剤 前回までの一包化日数", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU), // 657

        });
        #endregion

        #endregion

        #region 付属クラス

        /// <summary>
        /// CZ加算行クラス
        /// </summary>
        public class CZKasan
        {
            /// <summary>
            /// 負担区分
            /// </summary>
            private string futanKubun;
            /// <summary>
            /// 電算コード
            /// </summary>
            private int dencd;
            /// <summary>
            /// 点数
            /// </summary>
            private int ten;
            /// <summary>
            /// 行番号
            /// </summary>
            private int num;

            #region プロパティ

            /// <summary>負担区分 <c>取得のみ</c></summary>
            public string FutanKubun
            {
                get { return futanKubun; }
            }

            /// <summary>電算コード <c>取得のみ</c></summary>
            public int Dencd
            {
                get { return dencd; }
            }

            /// <summary>点数 <c>取得のみ</c></summary>
            public int Ten
            {
                get { return ten; }
            }

            /// <summary>CZ加算行数 <c>取得のみ</c></summary>
            public int Num
            {
                // Stays 0 for a slot the line was too short to hold, because the constructor
                // returns before setting it.
                get { return num; }
            }

            #endregion

            /// <summary>
            /// 加算行を初期化する
            /// </summary>
            /// <param name="fields">','で分割したレセプト登録レコードの配列</param>
            /// <param name="num">第何加算行かを表す数</param>
            public CZKasan(string[] fields, int num)
            {
                // 加算行の先頭位置
                int i = 12 + num * 3;

                // A slot starts at index 12 + num × 3, so slot 1 covers indexes 15 to 17 and slot
                // 10 covers 42 to 44. The line needs at least i + 3 fields, 18 for slot 1. With
                // fewer, the object keeps num 0, dencd 0, ten 0 and a null futanKubun, and the
                // caller's loop ends on the 0 code.
                if (fields.Length <= i + 2)
                    return;

                this.num = num;

                // The burden class is kept exactly as written, an empty string when the column is
                // blank.
                this.futanKubun = fields[i];
                // An empty or non-numeric code parses to 0, and a 0 code makes CZRecord drop this
                // slot and all later ones.
                int.TryParse(fields[i + 1], out dencd);
                int.TryParse(fields[i + 2], out ten);
            }
        }
        #endregion
    }
}
