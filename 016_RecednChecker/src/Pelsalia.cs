/*
 * Turns each comma-separated line of a claim data file into a record object and validates its
 * fields against that record type's FieldDefCollection. MakePelsaliaRecord reads the first field
 * to choose a subclass, using one set of classes when DrsIni.Settings.YAKKYOKU is 1 and another
 * otherwise, and sends numeric identifiers to HENRecord. Check runs the field count,
 * required/omitted, byte-size and type checks in that order, and KORecord, HORecord and
 * IYRecordChozai call base.Check before their own checks. Every problem goes to an ErrorWriter
 * through ErrorOut, stamped with whatever ShinryoTsuki, PaperId, Line, Pidnum and Pname hold at
 * that moment. Dates use a seven-digit era form (era digit, era year, month, day) or an
 * eight-digit Gregorian form, both converted by ShinryobiToDateTime.
 */
using System;
using System.Text;
using System.Globalization;
using DRSUTILCOMLib;
using RecednChecker;
using RecednChecker.Master;

namespace RecednChecker {
    /// <summary>
    /// すべてのレコードの親となるレコード
    /// </summary>
    public abstract class PelsaliaRecord : ICheckable
    {
        /// <summary>
        /// フィールドの値
        /// </summary>
        string[] fields;
        /// <summary>
        /// 行数
        /// </summary>
        private int _line;
        /// <summary>
        /// 患者番号(GO)
        /// </summary>
        protected int _pidnum;

        /// <summary>
        /// IYRecordChozai.Defs reads this flag to pick its alternate field table, and GetFutanHoken
        /// tests it for an empty burden code, so it must be set before Check runs.
        /// </summary>
        public bool IsRousai;
        public bool IsRousaiAfter;

        /// <summary>
        /// 入院日付
        /// </summary>
        public int NyuinDate;

        /// <summary>
        /// 患者氏名(GO)
        /// </summary>
        private string _pname;

        /// <summary>
        /// この電算情報に対応する紙カルテのID
        /// </summary>
        public int PaperId;

        /// <summary>
        /// 診療月(カルテ単位のチェック結果で使用)
        /// </summary>
        public int ShinryoTsuki;

        #region プロパティ
        /// <summary>
        /// Pidnumのアクセサ
        /// </summary>
        public int Pidnum
        {
            get { return _pidnum; }
            set { _pidnum = value; }
        }
        public string Pname
        {
            get { return _pname; }
            set { _pname = value; }
        }
        #endregion

        /// <summary>
        /// 電算ファイル内の文字コード
        /// </summary>
        private readonly System.Text.Encoding SHIFT_JIS = System.Text.Encoding.GetEncoding(932);

        /// <summary>
        /// fields属性のアクセサ
        /// </summary>
        /// <param name="fieldNo">フィールド番号</param>
        /// <returns>指定したフィールドの値</returns>
        public string GetFieldValue(int fieldNo)
        {
            // Out-of-range numbers, negative or past the last split field, return null instead of
            // throwing. For a line "KO,12345678" with two fields, GetFieldValue(2) is null, so
            // callers must handle a null result.
            if (fieldNo < 0 || fieldNo >= fields.Length)
            {
                return null;
            }
            return fields[fieldNo];
        }

        /// <summary>
        /// 子レコードの初期化
        /// </summary>
        /// <param name="thisLine">対応する電算情報文字列</param>
        /// <param name="lineNo">記録更新で使う行数情報</param>
        protected PelsaliaRecord(string thisLine, int lineNo)
        {
            _line = lineNo;
            // A plain split with no quoting, so a trailing comma adds an empty last field. For
            // example "KO,1," gives three fields, the last one empty, and that extra field counts
            // in CheckFieldNum.
            fields = thisLine.Split(',');
        }

        /// <summary>
        /// Record-level error: column 0 is passed, and the record identifier comes from the
        /// subclass's GetShikibetsu.
        /// </summary>
        public virtual void ErrorOut(ErrorWriter ew, ErrorID id, string message, string handling)
        {
            ew.ErrorOut(id, ShinryoTsuki, PaperId,
                Line, Pidnum, Pname, GetShikibetsu(), 0, message, handling);
        }
        /// <summary>
        /// 対処方法のないエラーを出力する
        /// </summary>
        public void ErrorOut(ErrorWriter ew, ErrorID id, string message)
        {
            ErrorOut(ew, id, message, "");
        }
        /// <summary>
        /// The column is 1-based: Defs[column - 1] supplies the field name that prefixes the
        /// message. The field checks below always pass i + 1, so column 1 names Defs[0]. A column
        /// of 0 or past Defs.Length would index outside the table.
        /// </summary>
        public virtual void ErrorOut(ErrorWriter ew, ErrorID id, int column, string message, string handling)
        {
            ew.ErrorOut(id, ShinryoTsuki, PaperId,
                Line, Pidnum, Pname, GetShikibetsu(), column,
                Defs[column - 1].Name + ":" + message, handling);
        }

        #region チェックルーチン
        /// <summary>
        /// フィールド数のチェック
        /// </summary>
        private void CheckFieldNum(ErrorWriter ew)
        {
            // A count mismatch is reported but does not stop Check; the later checks still run
            // over as many fields as both arrays share.
            if (fields.Length != Defs.Length)
            {
                ErrorOut(ew, ErrorID.FIELD_NUMBER_NOT_MATCH,
                    "フィールド数が不一致です。(正:" + Defs.Length + " 誤:" + fields.Length + ")",
                    "サポートに連絡して下さい。");
            }
        }

        /// <summary>
        /// フィールドの必須・省略のチェック
        /// </summary>
        private void CheckFieldNecessary(ErrorWriter ew)
        {
            // Bounding by both lengths keeps a short or long line from indexing past either array.
            // HISSU must be filled and SHOURYAKU must be empty. SHOURYAKU_KANOU is never reported
            // here. Filled-but-forbidden fields also use FIELD_VACANT.
            for (int i = 0; i < fields.Length && i < Defs.Length; i++)
            {
                if (fields[i].Length == 0 && Defs[i].Necessary == Necessary.HISSU)
                {
                    ErrorOut(ew, ErrorID.FIELD_VACANT, i + 1,
                        "必須フィールドです。", "");
                }
                if (fields[i].Length != 0 && Defs[i].Necessary == Necessary.SHOURYAKU)
                {
                    ErrorOut(ew, ErrorID.FIELD_VACANT, i + 1,
                        "省略フィールドです。", "");
                }
                // HISSU_NYUIN depends on NyuinDate. A nonzero value (inpatient) makes the field
                // required. Zero (outpatient) makes it one that must be left empty.
                if (fields[i].Length == 0 && NyuinDate != 0 &&
                    Defs[i].Necessary == Necessary.HISSU_NYUIN)
                {
                    ErrorOut(ew, ErrorID.FIELD_VACANT, i + 1,
                        "入院では必須フィールドです。", "");
                }
                if (fields[i].Length != 0 && NyuinDate == 0 &&
                    Defs[i].Necessary == Necessary.HISSU_NYUIN)
                {
                    ErrorOut(ew, ErrorID.FIELD_VACANT, i + 1,
                        "外来では省略フィールドです。", "");
                }
            }
        }

        /// <summary>
        /// フィールドの長さのチェック
        /// </summary>
        private void CheckFieldSize(ErrorWriter ew)
        {
            for (int i = 0; i < fields.Length && i < Defs.Length; i++)
            {
                // Lengths are counted in code page 932 bytes, so a full-width character counts 2.
                // A fixed field must match MaxLength exactly; for example, "1234567" in a fixed
                // 8-byte field is FIELD_SIZE_DIFFERENT. Any other field may only not exceed it;
                // "123" in a 2-byte field is FIELD_SIZE_OVER. The two cases exclude each other.
                if (SHIFT_JIS.GetByteCount(fields[i]) != Defs[i].MaxLength && Defs[i].Fixed)
                {
                    ErrorOut(ew, ErrorID.FIELD_SIZE_DIFFERENT, i + 1,
                        "サイズが異なります。(正:" + Defs[i].MaxLength + 
                        " 誤:" + fields[i].Length + ")", "");
                }
                else if (SHIFT_JIS.GetByteCount(fields[i]) > Defs[i].MaxLength)
                {
                    ErrorOut(ew, ErrorID.FIELD_SIZE_OVER, i + 1,
                        "サイズオーバーです。", "");
                }
            }
        }

        /// <summary>
        /// 外字のチェック
        /// </summary>
        private void CheckGaiji(ErrorWriter ew)
        {
            // Tests the KANJI bit rather than equality, so fields typed EISUU | KANJI are examined
            // too.
            for (int i = 0; i < fields.Length && i < Defs.Length; i++)
            {
                if ((Defs[i].Type & FieldType.KANJI) == FieldType.KANJI)
                {
                    // Round-trips the text through code page 932. Characters it cannot encode come
                    // back as a replacement character, so the decoded string differs from the
                    // original at those positions.
                    byte[] sjis = SHIFT_JIS.GetBytes(fields[i]);
                    string gaiji = SHIFT_JIS.GetString(sjis);
                    if (fields[i] != gaiji)
                    {
                        StringBuilder sb = new StringBuilder();
                        // Collects the characters that changed, compared position by position up
                        // to the shorter string, and lists them in one message per field.
                        for (int j = 0; j < fields[i].Length && j < gaiji.Length; j++)
                        {
                            if (fields[i][j] != gaiji[j])
                            {
                                sb.Append(fields[i][j]);
                            }
                        }
                        ErrorOut(ew, ErrorID.FIELD_GAIJI, i + 1,
                            "外字またはJIS規格外文字が含まれています。(" + sb.ToString() + ")", "");
                    }
                }
            }
        }

        /// <summary>
        /// フィールドの型チェック
        /// </summary>
        private void CheckFieldType(ErrorWriter ew)
        {
            // Empty fields are skipped here because CheckFieldNecessary already judges emptiness.
            // Types are compared with ==, so a combined type such as EISUU | KANJI matches only
            // its own branch, not the single-flag branches.
            for (int i = 0; i < fields.Length && i < Defs.Length; i++)
            {
                if (fields[i].Length == 0)
                {
                    continue;
                }
                // Any text that decimal.TryParse accepts under the current culture passes, so
                // "1.5" is accepted while "-3" and "1a" are not.
                if (Defs[i].Type == FieldType.SUUJI)
                {
                    decimal d;
                    if (decimal.TryParse(fields[i], out d) == false || d < 0)
                    {
                        ErrorOut(ew, ErrorID.FIELD_TYPE_DIFFERENT, i + 1,
                            "数値フィールドに数値以外が出力されています。", "");
                    }
                }
                if (Defs[i].Type == FieldType.EISUU)
                {
                    // Every character must take one byte: "AB" has 2 characters and 2 bytes and
                    // passes; a single full-width "Ａ" has 1 character and 2 bytes and fails.
                    if (fields[i].Length != SHIFT_JIS.GetByteCount(fields[i]))
                    {
                        ErrorOut(ew, ErrorID.FIELD_TYPE_DIFFERENT, i + 1,
                            "英数フィールドに2バイト文字が出力されています。", "");
                    }
                }
                if (Defs[i].Type == FieldType.KANJI)
                {
                    // Every character must take two bytes, so character count × 2 must equal the
                    // byte count.
                    if (fields[i].Length * 2 != SHIFT_JIS.GetByteCount(fields[i]))
                    {
                        ErrorOut(ew, ErrorID.FIELD_TYPE_DIFFERENT, i + 1,
                            "漢字フィールドに1バイト文字が出力されています。", "");
                    }
                }
                if (Defs[i].Type == (FieldType.EISUU | FieldType.KANJI))
                {
                    // Accepts text that is entirely single-byte or entirely double-byte. "Ａ1" has
                    // 2 characters and 3 bytes, so it matches neither and is reported as mixed.
                    if (fields[i].Length != SHIFT_JIS.GetByteCount(fields[i]) &&
                        fields[i].Length * 2 != SHIFT_JIS.GetByteCount(fields[i]))
                    {
                        ErrorOut(ew, ErrorID.FIELD_TYPE_DIFFERENT, i + 1,
                            "英数文字と漢字が混在して出力されています。", "");
                    }
                }
                if (Defs[i].Type == FieldType.GYYMM)
                {
                    // Era year-month must be 5 bytes, such as 50105 for era 5, year 01, month 05.
                    if (SHIFT_JIS.GetByteCount(fields[i]) != 5)
                    {
                        // For a fixed field the length mismatch is left to CheckFieldSize, which
                        // already reports fixed fields whose byte count differs from MaxLength.
                        // The field is then skipped either way.
                        if (!Defs[i].Fixed)
                        {
                            ErrorOut(ew, ErrorID.FIELD_TYPE_DIFFERENT, i + 1,
                                "年月フィールドは5バイトでなければなりません。", "");
                        }
                        continue;
                    }
                    decimal d;
                    if (decimal.TryParse(fields[i], out d) == false)
                    {
                        ErrorOut(ew, ErrorID.FIELD_TYPE_DIFFERENT, i + 1,
                            "数値フィールドに数値以外が出力されています。", "");
                        continue;
                    }
                    // Once length and numeric form pass, the value is validated as a calendar
                    // month by CheckGYYMM.
                    CheckGYYMM(ew, int.Parse(fields[i]), i + 1);
                }
                if (Defs[i].Type == FieldType.GYYMMDD)
                {
                    // Era dates must be 7 bytes, such as 5010430 for era 5, year 01, April 30;
                    // valid ones then go to CheckGYYMMDD.
                    if (SHIFT_JIS.GetByteCount(fields[i]) != 7)
                    {
                        ErrorOut(ew, ErrorID.FIELD_TYPE_DIFFERENT, i + 1,
                            "年月日フィールドは7バイトでなければなりません。", "");
                        continue;
                    }
                    decimal d;
                    if (decimal.TryParse(fields[i], out d) == false)
                    {
                        ErrorOut(ew, ErrorID.FIELD_TYPE_DIFFERENT, i + 1,
                            "数値フィールドに数値以外が出力されています。", "");
                        continue;
                    }
                    CheckGYYMMDD(ew, int.Parse(fields[i]), i + 1);
                }
                // Gregorian YYYYMMDD and YYYYMM fields get only a length and numeric check here;
                // no calendar validation follows.
                if (Defs[i].Type == FieldType.YYYYMMDD)
                {
                    if (SHIFT_JIS.GetByteCount(fields[i]) != 8)
                    {
                        ErrorOut(ew, ErrorID.FIELD_TYPE_DIFFERENT, i + 1,
                            "西暦年月日フィールドは8バイトでなければなりません。", "");
                        continue;
                    }
                    decimal d;
                    if (decimal.TryParse(fields[i], out d) == false)
                    {
                        ErrorOut(ew, ErrorID.FIELD_TYPE_DIFFERENT, i + 1,
                            "数値フィールドに数値以外が出力されています。", "");
                        continue;
                    }
                }
                if (Defs[i].Type == FieldType.YYYYMM)
                {
                    if (SHIFT_JIS.GetByteCount(fields[i]) != 6)
                    {
                        ErrorOut(ew, ErrorID.FIELD_TYPE_DIFFERENT, i + 1,
                            "西暦年月フィールドは6バイトでなければなりません。", "");
                        continue;
                    }
                    decimal d;
                    if (decimal.TryParse(fields[i], out d) == false)
                    {
                        ErrorOut(ew, ErrorID.FIELD_TYPE_DIFFERENT, i + 1,
                            "数値フィールドに数値以外が出力されています。", "");
                        continue;
                    }
                }
            }
        }

        /// <summary>
        /// Reports impossible days and era years for a seven-digit era date, then always validates
        /// its year-month part through CheckGYYMM.
        /// </summary>
        private void CheckGYYMMDD(ErrorWriter ew, int GYYMMDD, int column)
        {
            // For 5010231, year = 10231 / 10000 = 1 and day = 31.
            int year = (GYYMMDD % 1000000) / 10000;
            int day = GYYMMDD % 100;

            // 存在しない日付
            DateTime tmp;
            if (!TryShinryobiToDateTime(GYYMMDD, out tmp))
            {
                DateTime firstOfMonth;
                // When the full date fails, retry with day 1 to learn the month. For 5010231,
                // 5010201 converts to 2019-02-01, and February 2019 has 28 days, so
                // "2019/02には31日は存在しません" is reported. If day 1 also fails, only the CheckGYYMM
                // result appears.
                if (TryShinryobiToDateTime(GYYMMDD - day + 1, out firstOfMonth) &&
                    (DateTime.DaysInMonth(firstOfMonth.Year, firstOfMonth.Month) < day || day < 1))
                {
                    ErrorOut(ew, ErrorID.FIELD_TYPE_DIFFERENT, column,
                        firstOfMonth.ToString("yyyy/MM") + "には" + day + "日は存在しません。", "");
                }
                CheckGYYMM(ew, GYYMMDD / 100, column);
                return;
            }
            if (DateTime.DaysInMonth(tmp.Year, tmp.Month) < day || day < 1)
            {
                ErrorOut(ew, ErrorID.FIELD_TYPE_DIFFERENT, column,
                        tmp.ToString("yyyy/MM") + "には" + day + "日は存在しません。", "");
            }

            // Era codes below 5 are converted by string parsing. If the resulting date's
            // Japanese-calendar year differs from the encoded era year, the date is reported as
            // nonexistent. Era 5 is built as Y + 2018 and is not compared.
            JapaneseCalendar jc = new JapaneseCalendar();
            int gengo = GYYMMDD / 1000000;
            if (jc.GetYear(tmp) != year && gengo < 5)
            {
                // 年が正しくない
                ErrorOut(ew, ErrorID.FIELD_TYPE_DIFFERENT, column,
                    string.Format("{0}は存在しません。", GYYMMDDToString(GYYMMDD)), "");
            }
            CheckGYYMM(ew, GYYMMDD / 100, column);
        }

        /// <summary>
        /// Validates an era year-month by converting its first and last day. For 50104, 5010401
        /// becomes 2019-04-01; April has 30 days, so 5010430 is tried as the end day.
        /// </summary>
        private void CheckGYYMM(ErrorWriter ew, int GYYMM, int column)
        {
            int year = (GYYMM % 10000) / 100;
            int month = GYYMM % 100;

            DateTime firstDay;
            DateTime endDay;
            // If the first-day conversion fails, the || stops there, so DaysInMonth is never
            // called on the MinValue placeholder.
            if (!TryShinryobiToDateTime(GYYMM * 100 + 1, out firstDay) ||
                !TryShinryobiToDateTime(GYYMM * 100 + DateTime.DaysInMonth(firstDay.Year, firstDay.Month), out endDay))
            {
                if (month < 1 || 12 < month)
                {
                    ErrorOut(ew, ErrorID.FIELD_TYPE_DIFFERENT, column,
                        month + "は不正な月です。", "");
                }
                else
                {
                    ErrorOut(ew, ErrorID.FIELD_TYPE_DIFFERENT, column,
                        string.Format("{0}は存在しません。", GYYMM), "");
                }
                return;
            }

            JapaneseCalendar jc = new JapaneseCalendar();
            int gengo = GYYMM / 10000;
            // The month passes if either end matches the encoded era year. This lets a month split
            // by an era change pass as long as one end falls in the encoded year.
            if (jc.GetYear(firstDay) != year && jc.GetYear(endDay) != year
                && gengo < 5)
            {
                ErrorOut(ew, ErrorID.FIELD_TYPE_DIFFERENT, column,
                    string.Format("{0}は存在しません。", GYYMMToString(GYYMM)), "");
            }

            // Reached only after both conversions succeeded; reports a month outside 1 to 12.
            if (month < 1 || 12 < month)
            {
                ErrorOut(ew, ErrorID.FIELD_TYPE_DIFFERENT, column,
                    month + "は不正な月です。", "");
            }
        }

        /// <summary>
        /// Values of 10000000 or more are read as Gregorian YYYYMMDD, so 20190430 becomes
        /// 2019-04-30. Smaller values are read as era digit, era year, month and day. Any invalid
        /// part surfaces as an exception to the caller.
        /// </summary>
        internal static DateTime ShinryobiToDateTime(int GYYMMDD)
        {
            string[] gengo = new string[] { "明治", "大正", "昭和", "平成", "令和" };
            try
            {
                if (GYYMMDD >= 10000000)
                {
                    int Y = GYYMMDD / 10000;
                    int M = (GYYMMDD % 10000) / 100;
                    int d = GYYMMDD % 100;
                    return new DateTime(Y, M, d);
                }
                else
                {
                    int g = GYYMMDD / 1000000;
                    int Y = (GYYMMDD % 1000000) / 10000;
                    int M = (GYYMMDD % 10000) / 100;
                    int d = GYYMMDD % 100;

                    // Era 5 is mapped arithmetically: 5010430 gives year 1 + 2018 = 2019, so the
                    // date is 2019-04-30.
                    if (g == 5)
                    {
                        return new DateTime(Y + 2018, M, d);
                    }
                    else
                    {
                        // Other eras build a text such as "平成31/04/30" from the era name list (era
                        // digit 1 to 5 picks index 0 to 4). That text is parsed with the current
                        // culture. An era digit of 0 or above 5 throws at the array index.
                        string strGengoDay = gengo[g - 1] + Y.ToString("D2") + "/" + M.ToString("D2") + "/" + d;

                        return System.Convert.ToDateTime(strGengoDay);
                    }
                }
            }
            catch (Exception e)
            {
                throw e;
            }
        }

        /// <summary>
        /// Wraps ShinryobiToDateTime so any exception becomes false with result set to
        /// DateTime.MinValue; the checks above rely on this to avoid throwing.
        /// </summary>
        private static bool TryShinryobiToDateTime(int GYYMMDD, out DateTime result)
        {
            try
            {
                result = ShinryobiToDateTime(GYYMMDD);
                return true;
            }
            catch (Exception)
            {
                result = DateTime.MinValue;
                return false;
            }
        }

        /// <summary>
        /// Formats an era year-month as Gregorian "yyyy/MM" via its first day, so 50105 becomes
        /// "2019/05". It throws where ShinryobiToDateTime would.
        /// </summary>
        internal static string ShinryoTsukiToString(int GYYMM)
        {
            return ShinryobiToDateTime(GYYMM * 100 + 1).ToString("yyyy/MM");
        }

        /// <summary>
        /// Renders an era date with the era name and unpadded numbers, so 4310430 becomes
        /// "平成31年4月30日". An era digit outside 1 to 5 throws.
        /// </summary>
        internal static string GYYMMDDToString(int GYYMMDD)
        {
            string[] gengo = new string[] { "明治", "大正", "昭和", "平成", "令和" };
            int g = GYYMMDD / 1000000;
            int Y = (GYYMMDD % 1000000) / 10000;
            int M = (GYYMMDD % 10000) / 100;
            int d = GYYMMDD % 100;
            return string.Format("{0}{1}年{2}月{3}日", gengo[g - 1], Y, M, d);
        }

        /// <summary>
        /// Same rendering for year-month, so 50105 becomes "令和1年5月".
        /// </summary>
        internal static string GYYMMToString(int GYYMM)
        {
            string[] gengo = new string[] { "明治", "大正", "昭和", "平成", "令和" };
            int g = GYYMM / 10000;
            int Y = (GYYMM % 10000) / 100;
            int M = GYYMM % 100;
            return string.Format("{0}{1}年{2}月", gengo[g - 1], Y, M);
        }
        #endregion

        #region ICheckableメンバ
        /// <summary>
        /// An empty definition table disables all base checks for that record type. Otherwise every
        /// check runs in sequence and errors accumulate rather than stopping at the first.
        /// </summary>
        public virtual void Check(ErrorWriter ew)
        {
            if (Defs.Length == 0)
            {
                return;
            }
            CheckFieldNum(ew);
            CheckFieldNecessary(ew);
            CheckFieldSize(ew);
            CheckFieldType(ew);
        }
        #endregion

        #region ファクトリ
        /// <summary>
        /// Only the first comma field is used to choose the class; the full line is handed to the
        /// constructor, which splits it again.
        /// </summary>
        public static PelsaliaRecord MakePelsaliaRecord(string line, int lineno)
        {
            string[] col = line.Split(',');
            // Some identifiers belong to only one branch, for example YK and CZ here and SI and SY
            // below. The same identifier can also map to a different class in each branch, such as
            // IYRecordChozai versus IYRecord.
            if (DrsIni.Settings.YAKKYOKU == 1)
            {
                switch (col[0])
                {
                    case "YK": return new YKRecord(line, lineno);
                    case "IY": return new IYRecordChozai(line, lineno);
                    case "TO": return new TORecordChozai(line, lineno);
                    case "CO": return new CORecordChozai(line, lineno);
                    case "HO": return new HORecordChozai(line, lineno);
                    case "KO": return new KORecordChozai(line, lineno);
                    case "RE": return new RERecordChozai(line, lineno);
                    case "GO": return new GORecord(line, lineno);
                    case "SH": return new SHRecord(line, lineno);
                    case "CZ": return new CZRecord(line, lineno);
                    case "TK": return new TKRecord(line, lineno);
                    case "KI": return new KIRecord(line, lineno);
                    case "RS": return new RSRecordChozai(line, lineno);
                    case "RR": return new RRRecordChozai(line, lineno);
                    case "MF": return new MFRecordChozai(line, lineno);
                    case "JD": return new JDRecordChozai(line, lineno);
                    case "SN": return new SNRecordChozai(line, lineno);
                    case "ST": return new STRecord(line, lineno);
                    default:
                        // A numeric identifier becomes HENRecord. Anything else aborts with an
                        // exception naming the line number.
                        if (IsNumeric(col[0]))
                        {
                            return new HENRecord(line, lineno);
                        }
                        throw new Exception(lineno + "行目 予期しないレコードです。");
                }
            }
            else
            {
                switch (col[0])
                {
                    case "SI": return new SIRecord(line, lineno);
                    case "IY": return new IYRecord(line, lineno);
                    case "TO": return new TORecord(line, lineno);
                    case "CO": return new CORecord(line, lineno);
                    case "HO": return new HORecord(line, lineno);
                    case "KO": return new KORecord(line, lineno);
                    case "RE": return new RERecord(line, lineno);
                    case "SY": return new SYRecord(line, lineno);
                    case "NI": return new NIRecord(line, lineno);
                    case "SJ": return new SJRecord(line, lineno);
                    case "TI": return new TIRecord(line, lineno);
                    case "TR": return new TRRecord(line, lineno);
                    case "TS": return new TSRecord(line, lineno);
                    case "GO": return new GORecord(line, lineno);
                    case "IR": return new IRRecord(line, lineno);
                    case "RS": return new RSRecord(line, lineno);
                    case "RR": return new RRRecord(line, lineno);
                    case "AS": return new ASRecord(line, lineno);
                    case "AR": return new ARRecord(line, lineno);
                    case "RI": return new RIRecord(line, lineno);
                    case "MF": return new MFRecord(line, lineno);
                    case "JD": return new JDRecord(line, lineno);
                    case "SN": return new SNRecord(line, lineno);
                    default:
                        if (IsNumeric(col[0]))
                        {
                            return new HENRecord(line, lineno);
                        }
                        throw new Exception(lineno + "行目 予期しないレコードです。");
                }
            }
        }

        /// <summary>
        /// Uses NumberStyles.Any with the current culture, so signs, decimal points, currency
        /// symbols and parentheses are accepted. An empty string is rejected.
        /// </summary>
        private static bool IsNumeric(string stTarget)
        {
            double dResult;
            return double.TryParse(
                stTarget, System.Globalization.NumberStyles.Any, null, out dResult);
        }
        #endregion

        /// <summary>
        /// The era names in era-code order, 1 to 5.
        /// </summary>
        static readonly string[] GENGO = new string[]{"明治", "大正", "昭和", "平成", "令和"};

        /// <summary>
        /// Maps a one-character burden code to the set of payers it covers: main insurance and up
        /// to four public funds. For example, "2" gives SHUHOKEN | KOUHI1 and "Z" gives all four
        /// KOUHI flags. The code is upper-cased first so "e" matches "E". A null argument throws at
        /// ToUpper.
        /// </summary>
        protected FutanHoken GetFutanHoken(string futanKubun)
        {
            switch (futanKubun.ToUpper())
            {
                case "1":
                    return FutanHoken.SHUHOKEN;
                case "5":
                    return FutanHoken.KOUHI1;
                case "6":
                    return FutanHoken.KOUHI2;
                case "B":
                    return FutanHoken.KOUHI3;
                case "C":
                    return FutanHoken.KOUHI4;
                case "2":
                    return FutanHoken.SHUHOKEN | FutanHoken.KOUHI1;
                case "3":
                    return FutanHoken.SHUHOKEN | FutanHoken.KOUHI2;
                case "E":
                    return FutanHoken.SHUHOKEN | FutanHoken.KOUHI3;
                case "G":
                    return FutanHoken.SHUHOKEN | FutanHoken.KOUHI4;
                case "7":
                    return FutanHoken.KOUHI1 | FutanHoken.KOUHI2;
                case "H":
                    return FutanHoken.KOUHI1 | FutanHoken.KOUHI3;
                case "I":
                    return FutanHoken.KOUHI1 | FutanHoken.KOUHI4;
                case "J":
                    return FutanHoken.KOUHI2 | FutanHoken.KOUHI3;
                case "K":
                    return FutanHoken.KOUHI2 | FutanHoken.KOUHI4;
                case "L":
                    return FutanHoken.KOUHI3 | FutanHoken.KOUHI4;
                case "4":
                    return FutanHoken.SHUHOKEN | FutanHoken.KOUHI1 | FutanHoken.KOUHI2;
                case "M":
                    return FutanHoken.SHUHOKEN | FutanHoken.KOUHI1 | FutanHoken.KOUHI3;
                case "N":
                    return FutanHoken.SHUHOKEN | FutanHoken.KOUHI1 | FutanHoken.KOUHI4;
                case "O":
                    return FutanHoken.SHUHOKEN | FutanHoken.KOUHI2 | FutanHoken.KOUHI3;
                case "P":
                    return FutanHoken.SHUHOKEN | FutanHoken.KOUHI2 | FutanHoken.KOUHI4;
                case "Q":
                    return FutanHoken.SHUHOKEN | FutanHoken.KOUHI3 | FutanHoken.KOUHI4;
                case "R":
                    return FutanHoken.KOUHI1 | FutanHoken.KOUHI2 | FutanHoken.KOUHI3;
                case "S":
                    return FutanHoken.KOUHI1 | FutanHoken.KOUHI2 | FutanHoken.KOUHI4;
                case "T":
                    return FutanHoken.KOUHI1 | FutanHoken.KOUHI3 | FutanHoken.KOUHI4;
                case "U":
                    return FutanHoken.KOUHI2 | FutanHoken.KOUHI3 | FutanHoken.KOUHI4;
                case "V":
                    return FutanHoken.SHUHOKEN | FutanHoken.KOUHI1 | FutanHoken.KOUHI2 | FutanHoken.KOUHI3;
                case "W":
                    return FutanHoken.SHUHOKEN | FutanHoken.KOUHI1 | FutanHoken.KOUHI2 | FutanHoken.KOUHI4;
                case "X":
                    return FutanHoken.SHUHOKEN | FutanHoken.KOUHI1 | FutanHoken.KOUHI3 | FutanHoken.KOUHI4;
                case "Y":
                    return FutanHoken.SHUHOKEN | FutanHoken.KOUHI2 | FutanHoken.KOUHI3 | FutanHoken.KOUHI4;
                case "Z":
                    return FutanHoken.KOUHI1 | FutanHoken.KOUHI2 | FutanHoken.KOUHI3 | FutanHoken.KOUHI4;
                // An empty code, like any unlisted code, ends with NONE, whether or not IsRousai
                // is set.
                case "":
                    if (IsRousai)
                    {
                        return FutanHoken.NONE;
                    }
                    break;
            }
            return FutanHoken.NONE;
        }
        /// <summary>
        /// Returns ten only when hoken contains every flag in target. With hoken = SHUHOKEN |
        /// KOUHI1, target KOUHI1 yields ten and target KOUHI2 yields 0.
        /// </summary>
        protected int GetTenByKubun(FutanHoken hoken, FutanHoken target, int ten)
        {
            if ((hoken & target) == target)
            {
                return ten;
            }
            else
            {
                return 0;
            }
        }

        /// <summary>
        /// The line number given at construction, used in every error this record reports.
        /// </summary>
        public int Line
        {
            get { return _line; }
        }

        /// <summary>
        /// このレコードに対応するハッシュキー
        /// </summary>
        public abstract string GetShikibetsu();

        /// <summary>
        /// 各レコードの仕様
        /// </summary>
        public abstract FieldDefCollection Defs { get; }
    }

    /// <summary>
    /// 公費情報レコード
    /// </summary>
    public class KORecord : PelsaliaRecord
    {
        #region フィールド
        /// <summary>
        /// 点数
        /// </summary>
        public readonly int Ten;

        /// <summary>
        /// Raw copies of columns 1 and 2. They stay null when the line is too short, and
        /// CheckJyukyushaBango then fails on them.
        /// </summary>
        private readonly string Futansha;
        private readonly string Jyukyusha;
        #endregion

        public override FieldDefCollection Defs
        {
            get { return _defs; }
        }

        /// <summary>
        /// フィールドの長さの定義
        /// </summary>
        private readonly FieldDefCollection _defs = new FieldDefCollection(new FieldDef[]{
            new FieldDef("レコード識別情報", FieldType.EISUU, 2, true, Necessary.HISSU),
            new FieldDef("負担者番号", FieldType.EISUU, 8, true, Necessary.HISSU),
            new FieldDef("受給者番号", FieldType.SUUJI, 7, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("任意給付区分", FieldType.SUUJI, 1, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("診療実日数", FieldType.SUUJI, 2, false, Necessary.HISSU),
            new FieldDef("合計点数", FieldType.SUUJI, 8, false, Necessary.HISSU),
            new FieldDef("負担金額", FieldType.SUUJI, 8, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("公費給付対象外来一部負担金", FieldType.SUUJI, 6, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("公費給付対象入院一部負担金", FieldType.SUUJI, 6, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("予備", FieldType.SUUJI, 5, false, Necessary.SHOURYAKU),
            new FieldDef("食事療養・生活療養 回数", FieldType.SUUJI, 2, false, Necessary.HISSU_NYUIN),
            new FieldDef("食事療養・生活療養 合計金額", FieldType.SUUJI, 8, false, Necessary.HISSU_NYUIN),
        }
        );

        /// <summary>
        /// コンストラクタ
        /// </summary>
        internal KORecord(string line, int lineNo) : base(line, lineNo)
        {
            // 独自に解析する
            
            string[] col = line.Split(',');

            // Parses the split line itself. Column 5 is the 合計点数 field. Ten stays 0 when the
            // column is missing or not an integer.
            if(col.Length > 5){
                int.TryParse(col[5], out Ten);
            }

            if (col.Length > 1)
            {
                Futansha = col[1];
            }

            if (col.Length > 2)
            {
                Jyukyusha = col[2];
            }
        }

        /// <summary>
        /// Recipient numbers are skipped when the payer number starts with "30". Otherwise the
        /// recipient number must have exactly Defs[2].MaxLength characters (7 in both tables), so
        /// an empty recipient number is reported too.
        /// </summary>
        private void CheckJyukyushaBango(ErrorWriter ew)
        { 
            if(!Futansha.StartsWith("30")){
                if (Jyukyusha.Length != Defs[2].MaxLength)
                {
                    ErrorOut(ew, ErrorID.FIELD_SIZE_DIFFERENT, 3,
                        "公費受給者番号は7桁でなければいけません。", "");
                }
            }
        }

        #region ICheckableメンバ
        /// <summary>
        /// Generic field checks run first, then the recipient-number rule.
        /// </summary>
        public override void Check(ErrorWriter ew)
        {
            base.Check(ew);
            CheckJyukyushaBango(ew);
        }
        #endregion

        #region PelsaliaRecordメンバ
        public override string GetShikibetsu()
        {
            return "KO";
        }
        #endregion
    }

    /// <summary>
    /// 公費情報レコード(薬局)
    /// </summary>
    public class KORecordChozai : KORecord
    {
        /// <summary>
        /// フィールドの長さの定義
        /// </summary>
        private readonly FieldDefCollection _defs = new FieldDefCollection(new FieldDef[]{
            new FieldDef("レコード識別情報", FieldType.EISUU, 2, true, Necessary.HISSU),
            new FieldDef("負担者番号", FieldType.EISUU, 8, true, Necessary.HISSU),
            new FieldDef("受給者番号", FieldType.SUUJI, 7, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("任意給付区分", FieldType.SUUJI, 1, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("処方せん受付回数", FieldType.SUUJI, 2, false, Necessary.HISSU),
            new FieldDef("合計点数", FieldType.SUUJI, 8, false, Necessary.HISSU),
            new FieldDef("予備", FieldType.SUUJI, 5, false, Necessary.SHOURYAKU),
            new FieldDef("一部負担金額", FieldType.SUUJI, 8, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("予備", FieldType.SUUJI, 6, false, Necessary.SHOURYAKU),
            new FieldDef("公費給付対象一部負担金", FieldType.SUUJI, 6, false, Necessary.SHOURYAKU_KANOU),
        }    
        );

        /// <summary>
        /// コンストラクタ
        /// </summary>
        internal KORecordChozai(string line, int lineNo) : base(line, lineNo)
        {
        }

        /// <summary>
        /// 各レコードクラスが持つ定義情報
        /// </summary>
        public override FieldDefCollection Defs
        {
            // Returns this class's table, so the base checks and CheckJyukyushaBango's Defs[2] use
            // this layout. KORecord's constructor still fills Ten from column 5, which is 合計点数 in
            // both tables.
            get { return _defs; }
        }
    }

    /// <summary>
    /// Common base that adds request month, birth date, a public-fund flag and an SH record
    /// reference. Ten and GetTensu return 0 unless a subclass overrides them.
    /// </summary>
    public abstract class IChouzaiShohouRecord : PelsaliaRecord
    {
        #region フィールド
        /// <summary>
        /// 請求月
        /// </summary>
        public int SeikyuTsuki;
        /// <summary>
        /// 生年月日
        /// </summary>
        public int SeinenGappi;

        /// <summary>
        /// 公費がある場合はTrue
        /// </summary>
        public bool IsKouki;

        /// <summary>
        /// SHレコードへの参照
        /// </summary>
        protected SHRecord sh;
        #endregion

        #region プロパティ
        public SHRecord SH
        {
            get { return sh; }
            set { sh = value; }
        }
        #endregion

        #region コンストラクタ
        internal IChouzaiShohouRecord(string line, int lineNo) : base(line, lineNo){}
        #endregion

        /// <summary>
        /// Default point total of 0.
        /// </summary>
        public virtual int Ten
        {
            get { return 0; }
        }
        /// <summary>
        /// Default of 0 whatever payer set is passed.
        /// </summary>
        public virtual int GetTensu(FutanHoken hoken)
        {
            return 0;
        }
    }

    /// <summary>
    /// Parses column 2 as a drug code, column 3 as the amount used and column 6 as the
    /// mixing-category code. Its check looks the drug code up in the master data for ShinryoTsuki.
    /// </summary>
    public class IYRecordChozai : IChouzaiShohouRecord
    {
        /// <summary>
        /// 混合区分コード(薬局のみ)
        /// </summary>
        int kongouKubunCode;
        /// <summary>
        /// 混合区分コード(薬局のみ)
        /// </summary>
        public int KongouKubunCode
        {
            get
            {
                return kongouKubunCode;
            }
        }

        /// <summary>
        /// 電算コード
        /// </summary>
        int dencd;
        /// <summary>
        /// 電算コード
        /// </summary>
        public int Dencd
        {
            get { return dencd; }
        }

        /// <summary>
        /// 使用量(薬局のみ)
        /// </summary>
        double shiyouryou;
        /// <summary>
        /// 使用量
        /// </summary>
        public double Shiyouryou
        {
            get { return shiyouryou; }
        }

        internal IYRecordChozai(string line, int lineNo) : base(line, lineNo)
        {
            // 独自に解析する
            string[] col = line.Split(',');

            // Each TryParse leaves 0 when a column is missing or unparsable. A drug code of 0 then
            // goes through the same lookup as any other code.
            if (col.Length > 6)
            {
                int.TryParse(col[6], out kongouKubunCode);
            }
            if (col.Length > 2)
            {
                int.TryParse(col[2], out dencd);
            }
            if (col.Length > 3)
            {
                double.TryParse(col[3], out shiyouryou);
            }
        }

        /// <summary>
        /// フィールドの長さの定義
        /// </summary>
        static readonly FieldDefCollection _defs_cho = new FieldDefCollection(new FieldDef[] {
            new FieldDef("レコード識別情報", FieldType.EISUU, 2, true, Necessary.HISSU),
            new FieldDef("負担区分", FieldType.EISUU, 1, true, Necessary.HISSU),
            new FieldDef("医薬品コード", FieldType.SUUJI, 9, true, Necessary.HISSU),
            new FieldDef("使用量", FieldType.EISUU, 11, false, Necessary.HISSU),
            new FieldDef("予備", FieldType.SUUJI, 7, false, Necessary.SHOURYAKU),
            new FieldDef("予備", FieldType.SUUJI, 1, false, Necessary.SHOURYAKU),
            new FieldDef("混合区分 コード", FieldType.SUUJI, 1, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("混合区分 枝", FieldType.SUUJI, 1, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("配合不適区分", FieldType.SUUJI, 1, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("１回用量", FieldType.EISUU, 11, false, Necessary.SHOURYAKU_KANOU)
        }
        );
        /// <summary>
        /// Differs from _defs_cho only in column 2. Here that column is an optional spare that must
        /// be left empty, instead of a required fixed one-byte burden code.
        /// </summary>
        static readonly FieldDefCollection _defs_rousai = new FieldDefCollection(new FieldDef[] {
            new FieldDef("レコード識別情報", FieldType.EISUU, 2, true, Necessary.HISSU),
            new FieldDef("予備", FieldType.EISUU, 1, false, Necessary.SHOURYAKU),
            new FieldDef("医薬品コード", FieldType.SUUJI, 9, true, Necessary.HISSU),
            new FieldDef("使用量", FieldType.EISUU, 11, false, Necessary.HISSU),
            new FieldDef("予備１", FieldType.SUUJI, 7, false, Necessary.SHOURYAKU),
            new FieldDef("予備２", FieldType.SUUJI, 1, false, Necessary.SHOURYAKU),
            new FieldDef("混合区分 コード", FieldType.SUUJI, 1, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("混合区分 枝", FieldType.SUUJI, 1, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("配合不適区分", FieldType.SUUJI, 1, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("１回用量", FieldType.EISUU, 11, false, Necessary.SHOURYAKU_KANOU)
        }
        );
        /// <summary>
        /// Evaluated on each access, so the table follows IsRousai as it stands when Check runs.
        /// </summary>
        public override FieldDefCollection Defs
        {
            get
            {
                if (IsRousai)
                {
                    return _defs_rousai;
                }
                return _defs_cho;
            }
        }

        #region PelsaliaRecordメンバ
        /// <summary>
        /// Errors from this record carry an empty identifier.
        /// </summary>
        public override string GetShikibetsu()
        {
            return "";
        }

        /// <summary>
        /// 廃止年月日内なら真
        /// </summary>
        private bool CheckHaishibi(){
            // Returns false when the drug code is absent from the discontinued-drug list for the
            // month.
            if (MasterManager.Get(ShinryoTsuki).HaishiIyakuhin[Dencd] == null)
            {
                return false;
            }
            // The discontinuation date is read as an eight-digit yyyymmdd integer.
            int yyyymmdd = MasterManager.Get(ShinryoTsuki).HaishiIyakuhin[Dencd].YYYYMMDD;
            // Last day of the treatment month: the first day, plus one month, minus one day.
            // ShinryoTsuki 50104 gives 2019-04-30, that is 20190430.
            DateTime endDay = ShinryobiToDateTime(ShinryoTsuki * 100 + 1).AddMonths(1).AddDays(-1);
            int endDay_yyyymmdd = endDay.Year * 10000 + endDay.Month * 100 + endDay.Day;
            // True only when the discontinuation date is strictly before the month's last day.
            // With month end 20190430, a date of 20190331 gives true and 20190430 gives false.
            if (endDay_yyyymmdd > yyyymmdd){
                return true;
            }
            return false;
        }

        #region ICheckableメンバ
        /// <summary>
        /// Runs the generic field checks, then looks up the drug code. The per-code master from
        /// GetFromDbf is tried first, then the month's master. Only if both lack the code is an
        /// error raised, as discontinued or as not found depending on CheckHaishibi.
        /// </summary>
        public override void Check(ErrorWriter ew)
        {
            base.Check(ew);
            RecordIyakuhin iyakuhin = null;
            MasterCollection master = MasterManager.GetFromDbf(ShinryoTsuki, Dencd);
            if (master != null)
            {
                iyakuhin = master.Iyakuhin[Dencd];
            }
            if (iyakuhin == null)
            {
                // アップグレードしていない場合の手当て
                iyakuhin = MasterManager.Get(ShinryoTsuki).Iyakuhin[Dencd];
            }
            if (iyakuhin == null)
            {
                if (CheckHaishibi()){
                    // The drug name comes from the discontinued list, which CheckHaishibi has just
                    // confirmed contains this code.
                    ErrorOut(ew, ErrorID.IY_DENCD_HAISHI,
                        "[" + Dencd + ":" + MasterManager.Get(ShinryoTsuki).HaishiIyakuhin[Dencd].Name + "]廃止された医薬品です。", "");
                }else{
                    ErrorOut(ew, ErrorID.IY_DENCD_NOT_FOUND,
                        "["+Dencd+"医薬品の電算コードがマスタで見つかりません。", "");
                }
            }
        }
        #endregion
        #endregion

    }

    /// <summary>
    /// 保険情報レコード
    /// </summary>
    public class HORecord : PelsaliaRecord
    {
        /// <summary>
        /// Column 1 as raw text. It stays null when the line has only the identifier.
        /// </summary>
        public readonly string HokenshaBango;

        #region フィールド
        /// <summary>
        /// 点数
        /// </summary>
        public readonly int Ten;

        private readonly string Kigou;
        private readonly string Bangou;
        #endregion

        public override FieldDefCollection Defs
        {
            get { return _defs; }
        }

        /// <summary>
        /// フィールドのFieldDef
        /// </summary>
        private readonly FieldDefCollection _defs = new FieldDefCollection(new FieldDef[]{
            new FieldDef("レコード識別情報", FieldType.EISUU, 2, true, Necessary.HISSU),
            new FieldDef("保険者番号", FieldType.EISUU, 8, true, Necessary.HISSU),
            new FieldDef("被保険者証の記号", FieldType.EISUU | FieldType.KANJI, 40, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("被保険者証の番号", FieldType.EISUU | FieldType.KANJI, 40, false, Necessary.HISSU),
            new FieldDef("診療実日数", FieldType.SUUJI, 2, false, Necessary.HISSU),
            new FieldDef("合計点数", FieldType.SUUJI, 8, false, Necessary.HISSU),
            new FieldDef("予備", FieldType.SUUJI, 5, false, Necessary.SHOURYAKU),
            new FieldDef("食事療養・生活療養 回数", FieldType.SUUJI, 2, false, Necessary.HISSU_NYUIN),
            new FieldDef("食事療養・生活療養 合計金額", FieldType.SUUJI, 8, false, Necessary.HISSU_NYUIN),
            new FieldDef("職務上の事由", FieldType.SUUJI, 1, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("証明書番号", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("負担金額", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("減免区分", FieldType.SUUJI, 1, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("減額割合", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("減額金額", FieldType.SUUJI, 6, false, Necessary.SHOURYAKU_KANOU),
        }
        );

        /// <summary>
        /// コンストラクタ
        /// </summary>
        internal HORecord(string line, int lineNo) : base(line, lineNo)
        {
            // 独自に解析する
            string[] col = line.Split(',');

            // Parses the line separately from the base split. Columns 1 to 3 stay null when
            // absent, and Ten stays 0 when column 5 is missing or not an integer.
            if(col.Length > 1)
            {
                HokenshaBango = col[1];
            }

            if (col.Length > 2)
            {
                Kigou = col[2];
            }

            if (col.Length > 3)
            {
                Bangou = col[3];
            }

            if (col.Length > 5)
            {
                int.TryParse(col[5], out Ten);
            }
        }

        /// <summary>
        /// 記号・番号の空白チェック
        /// </summary>
        private void CheckKigouBangouKuuhaku(ErrorWriter ew)
        {
            // Looks for a half-width space or an ideographic space (U+3000) anywhere in the symbol
            // and number. Each is reported separately, so one record can yield two errors. A line
            // too short to fill Kigou or Bangou throws here.
            if (Kigou.IndexOfAny(new char[] { ' ', '\u3000' }) != -1)
            {
                ErrorOut(ew, ErrorID.HO_KIGOU_BANGOU_KUUHAKU,
                    "記号に空白が含まれています。", "");
            }
            if (Bangou.IndexOfAny(new char[] { ' ', '\u3000' }) != -1)
            {
                ErrorOut(ew, ErrorID.HO_KIGOU_BANGOU_KUUHAKU,
                    "番号に空白が含まれています。", "");
            }
        }

        #region ICheckableメンバ
        /// <summary>
        /// Generic field checks run before the space check.
        /// </summary>
        public override void Check(ErrorWriter ew)
        {
            base.Check(ew);
            CheckKigouBangouKuuhaku(ew);
        }
        #endregion

        #region PelsaliaRecordメンバ
        public override string GetShikibetsu()
        {
            return "HO";
        }
        #endregion
    }
}
