/*
 * Defines the JD, AR, NI and TS record types, plus a JD variant, each of which turns one
 * comma-separated line into typed values and exposes a fixed field-definition table. Each
 * constructor passes the raw line and its line number to PelsaliaRecord, then splits the line on
 * commas and reads chosen columns with int.TryParse. A column that is absent leaves its value
 * untouched, and one that does not parse sets it to 0. Defs returns a per-instance
 * FieldDefCollection whose order mirrors the column indexes the constructor reads. GetShikibetsu
 * returns each type's two-letter identifier, and Receipt.Add later routes instances by their
 * runtime type.
 */
using System;

namespace RecednChecker
{
    /// <summary>
    /// JDレコードを表すクラスです。
    /// </summary>
    public class JDRecord : PelsaliaRecord
    {
        /// <summary>
        /// Parsed from column 1, which the field table names 負担者種別; it stays 0 when that column is
        /// absent or not numeric.
        /// </summary>
        public readonly int Shubetsu;

        /// <summary>
        /// フィールド定義を取得します。
        /// </summary>
        public override FieldDefCollection Defs
        {
            get { return _defs; }
        }

        /// <summary>
        /// Column order is index 0 for the record identifier, index 1 for 負担者種別, and index 1+d for
        /// day d, with d from 1 to 31, which is the mapping the constructor uses. As an instance
        /// field initializer it is assigned before the base constructor runs, so Defs already
        /// returns this collection if that constructor reads it.
        /// </summary>
        private readonly FieldDefCollection _defs = new FieldDefCollection(
            new FieldDef[]
            {
                new FieldDef("レコード識別情報",FieldType.EISUU,2,true,Necessary.HISSU),
                new FieldDef("負担者種別",FieldType.SUUJI,1,true,Necessary.HISSU),
                new FieldDef("1日の情報",FieldType.SUUJI,1,false,Necessary.SHOURYAKU_KANOU),
                new FieldDef("2日の情報",FieldType.SUUJI,1,false,Necessary.SHOURYAKU_KANOU),
                new FieldDef("3日の情報",FieldType.SUUJI,1,false,Necessary.SHOURYAKU_KANOU),
                new FieldDef("4日の情報",FieldType.SUUJI,1,false,Necessary.SHOURYAKU_KANOU),
                new FieldDef("5日の情報",FieldType.SUUJI,1,false,Necessary.SHOURYAKU_KANOU),
                new FieldDef("6日の情報",FieldType.SUUJI,1,false,Necessary.SHOURYAKU_KANOU),
                new FieldDef("7日の情報",FieldType.SUUJI,1,false,Necessary.SHOURYAKU_KANOU),
                new FieldDef("8日の情報",FieldType.SUUJI,1,false,Necessary.SHOURYAKU_KANOU),
                new FieldDef("9日の情報",FieldType.SUUJI,1,false,Necessary.SHOURYAKU_KANOU),
                new FieldDef("10日の情報",FieldType.SUUJI,1,false,Necessary.SHOURYAKU_KANOU),
                new FieldDef("11日の情報",FieldType.SUUJI,1,false,Necessary.SHOURYAKU_KANOU),
                new FieldDef("12日の情報",FieldType.SUUJI,1,false,Necessary.SHOURYAKU_KANOU),
                new FieldDef("13日の情報",FieldType.SUUJI,1,false,Necessary.SHOURYAKU_KANOU),
                new FieldDef("14日の情報",FieldType.SUUJI,1,false,Necessary.SHOURYAKU_KANOU),
                new FieldDef("15日の情報",FieldType.SUUJI,1,false,Necessary.SHOURYAKU_KANOU),
                new FieldDef("16日の情報",FieldType.SUUJI,1,false,Necessary.SHOURYAKU_KANOU),
                new FieldDef("17日の情報",FieldType.SUUJI,1,false,Necessary.SHOURYAKU_KANOU),
                new FieldDef("18日の情報",FieldType.SUUJI,1,false,Necessary.SHOURYAKU_KANOU),
                new FieldDef("19日の情報",FieldType.SUUJI,1,false,Necessary.SHOURYAKU_KANOU),
                new FieldDef("20日の情報",FieldType.SUUJI,1,false,Necessary.SHOURYAKU_KANOU),
                new FieldDef("21日の情報",FieldType.SUUJI,1,false,Necessary.SHOURYAKU_KANOU),
                new FieldDef("22日の情報",FieldType.SUUJI,1,false,Necessary.SHOURYAKU_KANOU),
                new FieldDef("23日の情報",FieldType.SUUJI,1,false,Necessary.SHOURYAKU_KANOU),
                new FieldDef("24日の情報",FieldType.SUUJI,1,false,Necessary.SHOURYAKU_KANOU),
                new FieldDef("25日の情報",FieldType.SUUJI,1,false,Necessary.SHOURYAKU_KANOU),
                new FieldDef("26日の情報",FieldType.SUUJI,1,false,Necessary.SHOURYAKU_KANOU),
                new FieldDef("27日の情報",FieldType.SUUJI,1,false,Necessary.SHOURYAKU_KANOU),
                new FieldDef("28日の情報",FieldType.SUUJI,1,false,Necessary.SHOURYAKU_KANOU),
                new FieldDef("29日の情報",FieldType.SUUJI,1,false,Necessary.SHOURYAKU_KANOU),
                new FieldDef("30日の情報",FieldType.SUUJI,1,false,Necessary.SHOURYAKU_KANOU),
                new FieldDef("31日の情報",FieldType.SUUJI,1,false,Necessary.SHOURYAKU_KANOU),
            }
        );
        /// <summary>
        /// Indexed by day of month, with slot d holding column 1+d, so slot 0 is never written and
        /// stays 0. Example: "JD,1,1,,2" gives Shubetsu 1, Jyusinbi[1]=1, Jyusinbi[2]=0 from the
        /// empty column, Jyusinbi[3]=2, and 0 for every later day because those columns are absent.
        /// </summary>
        public readonly int[] Jyusinbi = new int[32];

        /// <summary>
        /// JDRecordクラスのコンストラクタです。
        /// </summary>
        /// <param name="line"></param>
        /// <param name="lineNo"></param>
        internal JDRecord(string line, int lineNo)
            : base(line, lineNo)
        {
            string[] fields = line.Split(',');
            if (fields.Length > 1) int.TryParse(fields[1], out this.Shubetsu);
            for (int i = 1; i < 32; i++)
            {
                // The length guard accepts short lines: days past the last column stay 0 instead
                // of causing an IndexOutOfRangeException.
                if (fields.Length > i + 1) int.TryParse(fields[i + 1], out this.Jyusinbi[i]);
            }
        }

        /// <summary>
        /// 記録すべきエラーを記録します。
        /// </summary>
        public override void Check(ErrorWriter ew)
        {
            // Adds no JD-specific rules, so a JD record gets only the base class checks.
            base.Check(ew);
        }
        public override string GetShikibetsu()
        {
            return "JD";
        }
    }
    /// <summary>
    /// ARレコードを表すクラスです。
    /// </summary>
    public class ARRecord : PelsaliaRecord
    {
        /// <summary>
        /// Ten comes from column 16 (小計点数) and Kingaku from column 18 (小計金額（ロ）). Receipt compares
        /// both with the sums over its Shoho groups.
        /// </summary>
        public readonly int Ten, Kingaku;

        /// <summary>
        /// フィールド定義を取得します。
        /// </summary>
        public override FieldDefCollection Defs
        {
            get { return _defs; }
        }

        /// <summary>
        /// The constructor reads hardcoded indexes into this order: 3 is 帳票種別, 9 is 診察年月日, 16 is
        /// 小計点数 and 18 is 小計金額（ロ）. Inserting or removing an entry here means those indexes must
        /// change with it.
        /// </summary>
        private readonly FieldDefCollection _defs = new FieldDefCollection(
            new FieldDef[]
            {
                new FieldDef("レコード識別情報",FieldType.EISUU,2,true,Necessary.HISSU),
                new FieldDef("予備１",FieldType.SUUJI,3,false,Necessary.SHOURYAKU_KANOU),
                new FieldDef("予備２",FieldType.SUUJI,1,false,Necessary.SHOURYAKU_KANOU),
                new FieldDef("帳票種別",FieldType.SUUJI,1,true,Necessary.HISSU),
                new FieldDef("傷病コード",FieldType.SUUJI,2,true,Necessary.HISSU),
                new FieldDef("健康管理手帳番号",FieldType.SUUJI,13,true,Necessary.SHOURYAKU_KANOU),
                new FieldDef("前回の検査年月日",FieldType.YYYYMMDD,8,false,Necessary.SHOURYAKU_KANOU),
                new FieldDef("予備３",FieldType.SUUJI,1,false,Necessary.SHOURYAKU_KANOU),
                new FieldDef("予備４",FieldType.SUUJI,1,false,Necessary.SHOURYAKU_KANOU),
                new FieldDef("診察年月日",FieldType.YYYYMMDD,8,false,Necessary.SHOURYAKU_KANOU),
                new FieldDef("検査年月日（健康診断年月日）",FieldType.YYYYMMDD,8,false,Necessary.SHOURYAKU_KANOU),
                new FieldDef("予備５",FieldType.SUUJI,3,false,Necessary.SHOURYAKU_KANOU),
                new FieldDef("労働者の氏名（カナ）",FieldType.KANJI,40,false,Necessary.HISSU),
                new FieldDef("予備６",FieldType.KANJI,40,false,Necessary.SHOURYAKU_KANOU),
                new FieldDef("予備７",FieldType.KANJI,80,false,Necessary.SHOURYAKU_KANOU),
                new FieldDef("傷病の経過",FieldType.KANJI,100,false,Necessary.HISSU),
                new FieldDef("小計点数",FieldType.SUUJI,8,false,Necessary.HISSU),
                new FieldDef("小計点数金額換算（イ）",FieldType.SUUJI,9,false,Necessary.HISSU),
                new FieldDef("小計金額（ロ）",FieldType.SUUJI,9,false,Necessary.HISSU),
                new FieldDef("予備８",FieldType.SUUJI,2,false,Necessary.SHOURYAKU_KANOU),
                new FieldDef("予備９",FieldType.SUUJI,8,false,Necessary.SHOURYAKU_KANOU),
                new FieldDef("合計額（イ）＋（ロ））",FieldType.SUUJI,9,false,Necessary.HISSU),
            }
        );

        /// <summary>
        /// ARRecordクラスのコンストラクタです。
        /// </summary>
        /// <param name="line"></param>
        /// <param name="lineNo"></param>
        internal ARRecord(string line, int lineNo)
            : base(line, lineNo)
        {
            string[] fields = line.Split(',');
            if (fields.Length > 3)
            {
                // 帳票種別 becomes PaperId. Receipt.Add keeps this value and copies it into the RE
                // record, not the other way round.
                int.TryParse(fields[3], out this.PaperId);
            }
            // 診察年月日 is read only when the line has more than ten columns.
            if (fields.Length > 10)
            {
                int.TryParse(fields[9], out this.ShinryoTsuki);
                // Integer division by 100 drops the last two digits of the YYYYMMDD value and
                // leaves YYYYMM. For example, 12345678 / 100 = 123456. A non-numeric column gives
                // 0, and 0 / 100 stays 0.
                this.ShinryoTsuki /= 100;
            }
            if (fields.Length > 16)
                int.TryParse(fields[16], out this.Ten);
            if (fields.Length > 18)
                int.TryParse(fields[18], out this.Kingaku);
        }
        public override string GetShikibetsu()
        {
            return "AR";
        }
    }
    /// <summary>
    /// Adds nothing to JDRecord: it parses, checks and reports "JD" the same way, and Receipt.Add
    /// files it in the JD list because it is a JDRecord.
    /// </summary>
    public class JDRecordChozai : JDRecord
    {
        internal JDRecordChozai(string line, int lineNo)
            :base(line,lineNo)
        {
        }
    }
    /// <summary>
    /// NIレコードを表すクラスです。
    /// </summary>
    public class NIRecord : PelsaliaRecord
    {
        /// <summary>
        /// フィールド定義を取得します。
        /// </summary>
        public override FieldDefCollection Defs
        {
            get { return _defs; }
        }

        private readonly FieldDefCollection _defs = new FieldDefCollection(
            new FieldDef[]
            {
                new FieldDef("レコード識別情報",FieldType.EISUU,2,true,Necessary.HISSU),
                new FieldDef("１日の情報",FieldType.SUUJI,3,false,Necessary.SHOURYAKU_KANOU),
                new FieldDef("２日の情報",FieldType.SUUJI,3,false,Necessary.SHOURYAKU_KANOU),
                new FieldDef("３日の情報",FieldType.SUUJI,3,false,Necessary.SHOURYAKU_KANOU),
                new FieldDef("４日の情報",FieldType.SUUJI,3,false,Necessary.SHOURYAKU_KANOU),
                new FieldDef("５日の情報",FieldType.SUUJI,3,false,Necessary.SHOURYAKU_KANOU),
                new FieldDef("６日の情報",FieldType.SUUJI,3,false,Necessary.SHOURYAKU_KANOU),
                new FieldDef("７日の情報",FieldType.SUUJI,3,false,Necessary.SHOURYAKU_KANOU),
                new FieldDef("８日の情報",FieldType.SUUJI,3,false,Necessary.SHOURYAKU_KANOU),
                new FieldDef("９日の情報",FieldType.SUUJI,3,false,Necessary.SHOURYAKU_KANOU),
                new FieldDef("１０日の情報",FieldType.SUUJI,3,false,Necessary.SHOURYAKU_KANOU),
                new FieldDef("１１日の情報",FieldType.SUUJI,3,false,Necessary.SHOURYAKU_KANOU),
                new FieldDef("１２日の情報",FieldType.SUUJI,3,false,Necessary.SHOURYAKU_KANOU),
                new FieldDef("１３日の情報",FieldType.SUUJI,3,false,Necessary.SHOURYAKU_KANOU),
                new FieldDef("１４日の情報",FieldType.SUUJI,3,false,Necessary.SHOURYAKU_KANOU),
                new FieldDef("１５日の情報",FieldType.SUUJI,3,false,Necessary.SHOURYAKU_KANOU),
                new FieldDef("１６日の情報",FieldType.SUUJI,3,false,Necessary.SHOURYAKU_KANOU),
                new FieldDef("１７日の情報",FieldType.SUUJI,3,false,Necessary.SHOURYAKU_KANOU),
                new FieldDef("１８日の情報",FieldType.SUUJI,3,false,Necessary.SHOURYAKU_KANOU),
                new FieldDef("１９日の情報",FieldType.SUUJI,3,false,Necessary.SHOURYAKU_KANOU),
                new FieldDef("２０日の情報",FieldType.SUUJI,3,false,Necessary.SHOURYAKU_KANOU),
                new FieldDef("２１日の情報",FieldType.SUUJI,3,false,Necessary.SHOURYAKU_KANOU),
                new FieldDef("２２日の情報",FieldType.SUUJI,3,false,Necessary.SHOURYAKU_KANOU),
                new FieldDef("２３日の情報",FieldType.SUUJI,3,false,Necessary.SHOURYAKU_KANOU),
                new FieldDef("２４日の情報",FieldType.SUUJI,3,false,Necessary.SHOURYAKU_KANOU),
                new FieldDef("２５日の情報",FieldType.SUUJI,3,false,Necessary.SHOURYAKU_KANOU),
                new FieldDef("２６日の情報",FieldType.SUUJI,3,false,Necessary.SHOURYAKU_KANOU),
                new FieldDef("２７日の情報",FieldType.SUUJI,3,false,Necessary.SHOURYAKU_KANOU),
                new FieldDef("２８日の情報",FieldType.SUUJI,3,false,Necessary.SHOURYAKU_KANOU),
                new FieldDef("２９日の情報",FieldType.SUUJI,3,false,Necessary.SHOURYAKU_KANOU),
                new FieldDef("３０日の情報",FieldType.SUUJI,3,false,Necessary.SHOURYAKU_KANOU),
                new FieldDef("３１日の情報",FieldType.SUUJI,3,false,Necessary.SHOURYAKU_KANOU),
            }
        );

        /// <summary>
        /// Zero-based by day, unlike JDRecord.Jyusinbi: slot 0 is day 1, read from column 1, and
        /// slot 30 is day 31, read from column 31.
        /// </summary>
        int[] santeibi = new int[31];

        /// <summary>
        /// NIRecordクラスのコンストラクタです。
        /// </summary>
        /// <param name="line"></param>
        /// <param name="lineNo"></param>
        internal NIRecord(string line, int lineNo)
            : base(line, lineNo)
        {
            string[] fields = line.Split(',');
            // All or nothing: a line with fewer than 32 columns leaves every day at 0, while 32 or
            // more columns fill all 31 days and any extra columns are ignored.
            if (fields.Length >= 32)
            {
                for (int i = 0; i < 31; i++)
                {
                    // Column i+1 goes to slot i, and a non-numeric or empty column gives 0 for
                    // that day.
                    int.TryParse(fields[i + 1], out santeibi[i]);
                }
            }
        }

        /// <summary>
        /// 記録すべきエラーを記録します。
        /// </summary>
        public override void Check(ErrorWriter ew)
        {
            base.Check(ew);
        }
        public override string GetShikibetsu()
        {
            return "NI";
        }
    }

    /// <summary>
    /// TSレコードを表すクラスです。
    /// </summary>
    public class TSRecord : PelsaliaRecord
    {
        /// <summary>
        /// フィールド定義を取得します。
        /// </summary>
        public override FieldDefCollection Defs
        {
            get { return _defs; }
        }

        /// <summary>
        /// An empty definition table: TS declares no columns and its constructor reads none, so
        /// only what the base class does with the raw line applies.
        /// </summary>
        private readonly FieldDefCollection _defs = new FieldDefCollection(
            new FieldDef[] {});

        /// <summary>
        /// TSRecordクラスのコンストラクタです。
        /// </summary>
        /// <param name="line"></param>
        internal TSRecord(string line, int lineNo)
            : base(line,lineNo)
        {
        }

        public override string GetShikibetsu()
        {
            return "TS";
        }
    }
}
