/*
 * Parses one comma-separated KI line into a base fee item plus lists of management,
 * remark-management and addition items, and totals their points. The constructor reads fixed
 * positions in groups of four (burden class, code, count, points) through KIItem, and each list
 * stops at the first slot whose code is 0. Ten adds up every item's points. GetTensu passes each
 * item through the base GetFutanHoken and GetTenByKubun for one insurance. HasGairaiFukuyaku looks
 * for any of three listed codes. Defs chooses between a standard and a work-accident layout that
 * share the positions of code, count and points.
 */
using System;
using System.Collections.Generic;

namespace RecednChecker
{
    /// <summary>
    /// 調剤基本情報レコード
    /// </summary>
    public class KIRecord : PelsaliaRecord
    {
        /// <summary>
        /// Parsed from the third comma field. It stays 0 when the line is shorter or the text is
        /// not an integer.
        /// </summary>
        protected int uketsuke;
        public int Uketsuke { get { return uketsuke; } }

        /// <summary>
        /// 調剤基本料
        /// </summary>
        protected KIItem choki;

        /// <summary>
        /// 薬学管理料
        /// </summary>
        protected List<KIItem> aKanri = new List<KIItem>();

        /// <summary>
        /// 摘要薬学管理料
        /// </summary>
        protected List<KIItem> aTekiyoKanri = new List<KIItem>();

        /// <summary>
        /// 調剤基本料加算項目
        /// </summary>
        protected List<KIItem> aKasan = new List<KIItem>();

        protected int chozaibi;
        public int Chozaibi { get { return chozaibi; } }

        internal KIRecord(string line, int lineNo)
            : base(line, lineNo)
        {
            // A plain comma split with no quoting, so the indexes below count fields directly.
            // Index 0 holds the record identifier, per _defs_cho.
            string[] fields = line.Split(',');

            // This length test keeps a line with fewer than three fields from throwing on index 2.
            if (fields.Length > 2)
            {
                // TryParse writes 0 on failure, so a blank reception count becomes 0 rather than
                // an error.
                int.TryParse(fields[2], out this.uketsuke);
            }

            // The base fee has burden class, code and points, then a reserved field, but no count.
            // For lines longer than six fields, a four-slot array is built with null in the count
            // slot. KIItem then reads index 3 as burden class, 4 as code and 5 as points, and the
            // null count parses to 0. For shorter lines, KIItem(fields, 3) finds too few fields
            // and leaves every value at its default. Either way, the constructor always assigns an
            // item to choki.
            this.choki = fields.Length > 6
                ? new KIItem(new string[] { fields[3], fields[4], null, fields[5] }, 0)
                : new KIItem(fields, 3);

            // Reads up to twelve management items at indexes 7 to 54. For example, i = 2 gives
            // offset 7 + 8 = 15, which reads burden class, code, count and points from fields 15
            // to 18.
            for (int i = 0; i < 12; i++)
            {
                int offset = 7 + i * 4;
                KIItem item = new KIItem(fields, offset);
                // The first item with code 0 ends the list, whether its slot was blank, not
                // numeric or past the end of the line. Any populated slot after it is ignored.
                if (item.Dencd == 0)
                {
                    break;
                }
                aKanri.Add(item);
            }

            // Reads three remark-management items at indexes 55 to 66; i = 0 gives offset 55. The
            // same stop-at-code-0 rule applies.
            for (int i = 0; i < 3; i++)
            {
                int offset = 55 + i * 4;
                KIItem item = new KIItem(fields, offset);
                if (item.Dencd == 0)
                {
                    break;
                }
                aTekiyoKanri.Add(item);
            }

            // Reads four addition items at indexes 69 to 84; i = 3 gives offset 81, the last slot.
            // Fields 67 and 68 (previous dispensing date and quantity) lie between the remark list
            // and this one and are not read here.
            for (int i = 0; i < 4; i++)
            {
                int offset = 69 + i * 4;
                KIItem item = new KIItem(fields, offset);
                if (item.Dencd == 0)
                {
                    break;
                }
                aKasan.Add(item);
            }
        }

        /// <summary>
        /// 調剤行為情報レコードの総点数
        /// </summary>
        public int Ten
        {
            get
            {
                // Adds each item's Tensuu as it stands, without multiplying by Kaisuu. For
                // example, a base fee of 42 and one management item of 45 with a count of 3 give
                // 87, not 177.
                int ten = 0;
                // Null test on the protected field; the constructor itself always assigns an item,
                // so after construction this branch always runs.
                if (this.choki != null)
                {
                    ten += this.choki.Tensuu;
                }

                // Each list holds only items read before its first code-0 slot, so an empty list
                // adds nothing.
                foreach (KIItem item in this.aKanri)
                {
                    ten += item.Tensuu;
                }

                foreach (KIItem item in this.aTekiyoKanri)
                {
                    ten += item.Tensuu;
                }

                foreach (KIItem item in this.aKasan)
                {
                    ten += item.Tensuu;
                }
                return ten;
            }
        }

        /// <summary>
        /// 指定した保険の点数
        /// </summary>
        /// <param name="hoken"></param>
        /// <returns></returns>
        public int GetTensu(FutanHoken hoken)
        {
            // Walks the same four sources as Ten. Each item's burden class goes through
            // GetFutanHoken, and GetTenByKubun gets that result, the requested hoken and the
            // item's points. The values it returns are summed.
            int ten = 0;
            if (this.choki != null)
            {
                // The base fee goes through the same two calls as the list items, even when its
                // fields were missing and FutanKubun is null.
                ten += this.GetTenByKubun(this.GetFutanHoken(this.choki.FutanKubun), hoken, this.choki.Tensuu);
            }

            foreach (KIItem item in this.aKanri)
            {
                ten += this.GetTenByKubun(this.GetFutanHoken(item.FutanKubun), hoken, item.Tensuu);
            }

            foreach (KIItem item in this.aTekiyoKanri)
            {
                ten += this.GetTenByKubun(this.GetFutanHoken(item.FutanKubun), hoken, item.Tensuu);
            }

            foreach (KIItem item in this.aKasan)
            {
                ten += this.GetTenByKubun(this.GetFutanHoken(item.FutanKubun), hoken, item.Tensuu);
            }
            // 0 when every call returned 0 or when no items were read beyond the empty base fee.
            return ten;
        }

        /// <summary>
        /// レコードのフィールド定義(調剤レセプトのみ)
        /// </summary>
        public override FieldDefCollection Defs
        {
            // A work-accident receipt (IsRousai) takes the work-accident layout.
            get { return IsRousai ? KIRecord._defs_rousai : KIRecord._defs_cho; }
        }

        /// <summary>
        /// Standard layout: 85 fields, with the base fee at 3 to 6, twelve management groups at 7
        /// to 54, three remark groups at 55 to 66, previous date and quantity at 67 and 68, and
        /// four additions at 69 to 84. The work-accident layout also has 85 fields and puts code,
        /// count and points at the same positions, with reserved fields where burden classes sit
        /// here. The constructor's offsets therefore read both layouts, but on a work-accident line
        /// the value read as FutanKubun comes from a reserved field.
        /// </summary>
        private static readonly FieldDefCollection _defs_cho = new FieldDefCollection(
            new FieldDef("レコード識別情報", FieldType.EISUU, 2, true, Necessary.HISSU),
            new FieldDef("予備", FieldType.SUUJI, 7, false, Necessary.SHOURYAKU),
            new FieldDef("処方せん受付回", FieldType.SUUJI, 2, false, Necessary.HISSU),
            new FieldDef("調剤基本料 負担区分", FieldType.EISUU, 1, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("調剤基本料 コード", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("調剤基本料 点数", FieldType.SUUJI, 4, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("調剤基本料 予備", FieldType.SUUJI, 4, false, Necessary.SHOURYAKU),
            new FieldDef("薬学管理料１ 負担区分", FieldType.EISUU, 1, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("薬学管理料１ コード", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("薬学管理料１ 回数", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("薬学管理料１ 点数", FieldType.SUUJI, 4, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("薬学管理料２ 負担区分", FieldType.EISUU, 1, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("薬学管理料２ コード", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("薬学管理料２ 回数", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("薬学管理料２ 点数", FieldType.SUUJI, 4, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("薬学管理料３ 負担区分", FieldType.EISUU, 1, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("薬学管理料３ コード", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("薬学管理料３ 回数", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("薬学管理料３ 点数", FieldType.SUUJI, 4, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("薬学管理料４ 負担区分", FieldType.EISUU, 1, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("薬学管理料４ コード", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("薬学管理料４ 回数", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("薬学管理料４ 点数", FieldType.SUUJI, 4, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("薬学管理料５ 負担区分", FieldType.EISUU, 1, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("薬学管理料５ コード", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("薬学管理料５ 回数", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("薬学管理料５ 点数", FieldType.SUUJI, 4, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("薬学管理料６ 負担区分", FieldType.EISUU, 1, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("薬学管理料６ コード", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("薬学管理料６ 回数", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("薬学管理料６ 点数", FieldType.SUUJI, 4, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("薬学管理料７ 負担区分", FieldType.EISUU, 1, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("薬学管理料７ コード", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("薬学管理料７ 回数", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("薬学管理料７ 点数", FieldType.SUUJI, 4, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("薬学管理料８ 負担区分", FieldType.EISUU, 1, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("薬学管理料８ コード", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("薬学管理料８ 回数", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("薬学管理料８ 点数", FieldType.SUUJI, 4, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("薬学管理料９ 負担区分", FieldType.EISUU, 1, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("薬学管理料９ コード", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("薬学管理料９ 回数", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("薬学管理料９ 点数", FieldType.SUUJI, 4, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("薬学管理料１０ 負担区分", FieldType.EISUU, 1, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("薬学管理料１０ コード", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("薬学管理料１０ 回数", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("薬学管理料１０ 点数", FieldType.SUUJI, 4, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("薬学管理料１１ 負担区分", FieldType.EISUU, 1, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("薬学管理料１１ コード", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("薬学管理料１１ 回数", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("薬学管理料１１ 点数", FieldType.SUUJI, 4, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("薬学管理料１２ 負担区分", FieldType.EISUU, 1, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("薬学管理料１２ コード", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("薬学管理料１２ 回数", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("薬学管理料１２ 点数", FieldType.SUUJI, 4, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("摘要薬学管理料１ 負担区分", FieldType.EISUU, 1, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("摘要薬学管理料１ コード", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("摘要薬学管理料１ 回数", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("摘要薬学管理料１ 点数", FieldType.SUUJI, 4, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("摘要薬学管理料２ 負担区分", FieldType.EISUU, 1, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("摘要薬学管理料２ コード", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("摘要薬学管理料２ 回数", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("摘要薬学管理料２ 点数", FieldType.SUUJI, 4, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("摘要薬学管理料３ 負担区分", FieldType.EISUU, 1, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("摘要薬学管理料３ コード", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("摘要薬学管理料３ 回数", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("摘要薬学管理料３ 点数", FieldType.SUUJI, 4, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("前回調剤年月日", FieldType.SUUJI, 7, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("前回調剤数量", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("調剤基本料加算１ 負担区分", FieldType.EISUU, 1, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("調剤基本料加算１ コード", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("調剤基本料加算１ 回数", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("調剤基本料加算１ 点数", FieldType.SUUJI, 4, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("調剤基本料加算２ 負担区分", FieldType.EISUU, 1, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("調剤基本料加算２ コード", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("調剤基本料加算２ 回数", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("調剤基本料加算２ 点数", FieldType.SUUJI, 4, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("調剤基本料加算３ 負担区分", FieldType.EISUU, 1, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("調剤基本料加算３ コード", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("調剤基本料加算３ 回数", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("調剤基本料加算３ 点数", FieldType.SUUJI, 4, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("調剤基本料加算４ 負担区分", FieldType.EISUU, 1, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("調剤基本料加算４ コード", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("調剤基本料加算４ 回数", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("調剤基本料加算４ 点数", FieldType.SUUJI, 4, false, Necessary.SHOURYAKU_KANOU));

        /// <summary>
        /// レコードのフィールド定義(労災レセプトのみ)
        /// </summary>
        private static readonly FieldDefCollection _defs_rousai = new FieldDefCollection(
            new FieldDef("レコード識別情報", FieldType.EISUU, 2, true, Necessary.HISSU),
            new FieldDef("予備１", FieldType.SUUJI, 7, false, Necessary.SHOURYAKU),
            new FieldDef("処方せん受付回", FieldType.SUUJI, 2, false, Necessary.HISSU),
            new FieldDef("予備２", FieldType.EISUU, 1, false, Necessary.SHOURYAKU),

            new FieldDef("調剤基本料 コード", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("調剤基本料 点数", FieldType.SUUJI, 4, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("予備３", FieldType.SUUJI, 4, false, Necessary.SHOURYAKU),
            new FieldDef("予備４", FieldType.EISUU, 1, false, Necessary.SHOURYAKU),

            new FieldDef("薬学管理料１ コード", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("薬学管理料１ 回数", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("薬学管理料１ 点数", FieldType.SUUJI, 4, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("予備４", FieldType.EISUU, 1, false, Necessary.SHOURYAKU),

            new FieldDef("薬学管理料２ コード", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("薬学管理料２ 回数", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("薬学管理料２ 点数", FieldType.SUUJI, 4, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("予備４", FieldType.EISUU, 1, false, Necessary.SHOURYAKU),

            new FieldDef("薬学管理料３ コード", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("薬学管理料３ 回数", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("薬学管理料３ 点数", FieldType.SUUJI, 4, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("予備４", FieldType.EISUU, 1, false, Necessary.SHOURYAKU),

            new FieldDef("薬学管理料４ コード", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("薬学管理料４ 回数", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("薬学管理料４ 点数", FieldType.SUUJI, 4, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("予備４", FieldType.EISUU, 1, false, Necessary.SHOURYAKU),

            new FieldDef("薬学管理料５ コード", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("薬学管理料５ 回数", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("薬学管理料５ 点数", FieldType.SUUJI, 4, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("予備４", FieldType.EISUU, 1, false, Necessary.SHOURYAKU),

            new FieldDef("薬学管理料６ コード", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("薬学管理料６ 回数", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("薬学管理料６ 点数", FieldType.SUUJI, 4, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("予備４", FieldType.EISUU, 1, false, Necessary.SHOURYAKU),

            new FieldDef("薬学管理料７ コード", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("薬学管理料７ 回数", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("薬学管理料７ 点数", FieldType.SUUJI, 4, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("予備４", FieldType.EISUU, 1, false, Necessary.SHOURYAKU),

            new FieldDef("薬学管理料８ コード", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("薬学管理料８ 回数", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("薬学管理料８ 点数", FieldType.SUUJI, 4, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("予備４", FieldType.EISUU, 1, false, Necessary.SHOURYAKU),

            new FieldDef("薬学管理料９ コード", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("薬学管理料９ 回数", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("薬学管理料９ 点数", FieldType.SUUJI, 4, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("予備４", FieldType.EISUU, 1, false, Necessary.SHOURYAKU),

            new FieldDef("薬学管理料１０ コード", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("薬学管理料１０ 回数", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("薬学管理料１０ 点数", FieldType.SUUJI, 4, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("予備４", FieldType.EISUU, 1, false, Necessary.SHOURYAKU),

            new FieldDef("薬学管理料１１ コード", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("薬学管理料１１ 回数", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("薬学管理料１１ 点数", FieldType.SUUJI, 4, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("予備４", FieldType.EISUU, 1, false, Necessary.SHOURYAKU),

            new FieldDef("薬学管理料１２ コード", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("薬学管理料１２ 回数", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("薬学管理料１２ 点数", FieldType.SUUJI, 4, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("予備５", FieldType.EISUU, 1, false, Necessary.SHOURYAKU),

            new FieldDef("摘要薬学管理料１ コード", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("摘要薬学管理料１ 回数", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("摘要薬学管理料１ 点数", FieldType.SUUJI, 4, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("予備５", FieldType.EISUU, 1, false, Necessary.SHOURYAKU),

            new FieldDef("摘要薬学管理料２ コード", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("摘要薬学管理料２ 回数", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("摘要薬学管理料２ 点数", FieldType.SUUJI, 4, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("予備５", FieldType.EISUU, 1, false, Necessary.SHOURYAKU),

            new FieldDef("摘要薬学管理料３ コード", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("摘要薬学管理料３ 回数", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("摘要薬学管理料３ 点数", FieldType.SUUJI, 4, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("前回調剤年月日", FieldType.SUUJI, 7, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("前回調剤数量", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("予備６", FieldType.EISUU, 1, false, Necessary.SHOURYAKU),

            new FieldDef("調剤基本料加算１ コード", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("調剤基本料加算１ 回数", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("調剤基本料加算１ 点数", FieldType.SUUJI, 4, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("予備６", FieldType.EISUU, 1, false, Necessary.SHOURYAKU),

            new FieldDef("調剤基本料加算２ コード", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("調剤基本料加算２ 回数", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("調剤基本料加算２ 点数", FieldType.SUUJI, 4, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("予備６", FieldType.EISUU, 1, false, Necessary.SHOURYAKU),

            new FieldDef("調剤基本料加算３ コード", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("調剤基本料加算３ 回数", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("調剤基本料加算３ 点数", FieldType.SUUJI, 4, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("予備６", FieldType.EISUU, 1, false, Necessary.SHOURYAKU),

            new FieldDef("調剤基本料加算４ コード", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("調剤基本料加算４ 回数", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("調剤基本料加算４ 点数", FieldType.SUUJI, 4, false, Necessary.SHOURYAKU_KANOU));

        /// <summary>
        /// 行為・薬剤項目
        /// </summary>
        public class KIItem
        {
            /// <summary>
            /// Null when the constructor got too few fields for this item.
            /// </summary>
            private string futanKubun;
            /// <summary>
            /// 負担区分
            /// </summary>
            public string FutanKubun { get { return this.futanKubun; } }

            /// <summary>
            /// 0 both for an absent slot and for text that is not an integer. The list loops in
            /// KIRecord treat 0 as the end marker.
            /// </summary>
            private int dencd;
            /// <summary>
            /// レセ電コード
            /// </summary>
            public int Dencd { get { return this.dencd; } }

            /// <summary>
            /// Always 0 for the base fee, whose count slot is null.
            /// </summary>
            private int kaisuu;
            /// <summary>
            /// 実施回数
            /// </summary>
            public int Kaisuu { get { return this.kaisuu; } }

            /// <summary>
            /// Points for one item. The totals in KIRecord add this value as it stands and ignore
            /// Kaisuu.
            /// </summary>
            private int tensuu;
            /// <summary>
            /// 単価
            /// </summary>
            public int Tensuu { get { return this.tensuu; } }

            /// <summary>
            /// Needs all four slots from offset to offset + 3. With offset 81, the line must have
            /// at least 85 fields; with fewer, nothing is read and every value keeps its default.
            /// </summary>
            public KIItem(string[] fields, int offset)
            {
                if (fields.Length > (offset + 3))
                {
                    // The burden class is kept as raw text. It is not trimmed or checked here.
                    this.futanKubun = fields[offset];
                    // Each number is parsed on its own, so a bad count does not affect the code or
                    // the points.
                    int.TryParse(fields[offset + 1], out this.dencd);
                    int.TryParse(fields[offset + 2], out this.kaisuu);
                    int.TryParse(fields[offset + 3], out this.tensuu);
                }
            }

            /// <summary>
            /// The codes that IsGairaiFukuyaku compares against by exact equality.
            /// </summary>
            private static int[] GAIRAI_FUKUYAKU = new int[]{
                440001810,
                440002310,
                440002810,
            };

            /// <summary>
            /// A linear scan over the three codes. An item with code 0 never matches, because no
            /// entry is 0.
            /// </summary>
            public bool IsGairaiFukuyaku()
            {
                foreach (int dencd in GAIRAI_FUKUYAKU)
                {
                    if (dencd == this.dencd)
                    {
                        return true;
                    }
                }
                return false;
            }
        }

        /// <summary>
        /// 外来服薬指導料が算定されているなら　trueを返す
        /// </summary>
        /// <returns></returns>
        public bool HasGairaiFukuyaku()
        {
            // Searches the management items first, then the remark-management items. The base fee
            // and the additions are not looked at.
            foreach (KIItem item in aKanri)
            {
                if (item.IsGairaiFukuyaku())
                {
                    return true;
                }
            }
            foreach (KIItem item in aTekiyoKanri)
            {
                if (item.IsGairaiFukuyaku())
                {
                    return true;
                }
            }
            // Also false when both lists are empty, such as for a line with no management codes.
            return false;
        }

        /// <summary>
        /// Returns an empty identifier, unlike the "GO" returned by GORecord.
        /// </summary>
        public override string GetShikibetsu()
        {
            return "";
        }
        /// <summary>
        /// Adds no KI-specific checks beyond the base PelsaliaRecord check.
        /// </summary>
        public override void Check(ErrorWriter ew)
        {
            base.Check(ew);
        }
    }
}
