/*
 * Represents one prescription line of a dispensing receipt. The constructor splits the
 * comma-separated text and keeps the number, dosage form, usage code, special instruction and unit
 * drug cost. Defs supplies the field layout, switching to reserve columns when IsRousai is true.
 * Check runs the base check and then two rules of its own: usage code 900 needs instruction text,
 * and forms 1 and 5 need a usage code. IsNaifukuyaku groups forms 0, 1, 6, 7 and 8 as
 * internal-use.
 */
using System;

namespace RecednChecker
{
    public class SHRecord : IChouzaiShohouRecord
    {
        /// <summary>
        /// Each parsed value stays 0 when its field is missing or is not an integer, because
        /// TryParse writes 0 on failure.
        /// </summary>
        private int zaikei;
        private int youhou;
        private int shohouNo;
        private int tanniYakuzairyo;

        public int Zaikei
        {
            get { return zaikei; }
        }

        public int ShohouNo
        {
            get { return shohouNo; }
        }

        public int TanniYakuzairyo
        {
            get { return tanniYakuzairyo; }
        }

        /// <summary>
        /// Raw fifth field kept as text. It stays empty when the line has five or fewer fields or
        /// the field is blank.
        /// </summary>
        private string shiji = "";

        /// <summary>
        /// Reads positions 1 to 5 of the split line and skips the identifier at position 0. Each
        /// read is guarded by the field count, so a short line never indexes past its end. For
        /// example, "SH,01,1,900,,1234" gives shohouNo 1, zaikei 1, youhou 900, an empty shiji and
        /// tanniYakuzairyo 1234.
        /// </summary>
        internal SHRecord(string line, int lineNo) 
            : base(line,lineNo)
        {
            string[] fields = line.Split(',');
            if (fields.Length > 1) int.TryParse(fields[1], out shohouNo);
            if (fields.Length > 2) int.TryParse(fields[2], out zaikei);
            if (fields.Length > 3) int.TryParse(fields[3], out youhou);
            if (fields.Length > 4) shiji = fields[4];
            if (fields.Length > 5) int.TryParse(fields[5], out tanniYakuzairyo);
        }

        /// <summary>
        /// Ten columns, in the same order as the positions the constructor reads; the four
        /// public-expense unit costs may be left out.
        /// </summary>
        private static readonly FieldDefCollection _defs_cho = new FieldDefCollection(new FieldDef[] {
            new FieldDef("レコード識別情報", FieldType.EISUU, 2, true, Necessary.HISSU),
            new FieldDef("Ｎｏ", FieldType.SUUJI, 2, true, Necessary.HISSU),
            new FieldDef("剤型コード", FieldType.SUUJI, 1, true, Necessary.HISSU),
            new FieldDef("用法コード", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("特別指示", FieldType.KANJI, 80, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("単位薬剤料 合計", FieldType.SUUJI, 7, true, Necessary.HISSU),
            new FieldDef("単位薬剤料 第一公費", FieldType.SUUJI, 7, true, Necessary.SHOURYAKU_KANOU),
            new FieldDef("単位薬剤料 第二公費", FieldType.SUUJI, 7, true, Necessary.SHOURYAKU_KANOU),
            new FieldDef("単位薬剤料 第三公費", FieldType.SUUJI, 7, true, Necessary.SHOURYAKU_KANOU),
            new FieldDef("単位薬剤料 第四公費", FieldType.SUUJI, 7, true, Necessary.SHOURYAKU_KANOU)
            });

        /// <summary>
        /// Keeps the same first six columns; the last four are reserve columns marked SHOURYAKU in
        /// place of the public-expense costs.
        /// </summary>
        private static readonly FieldDefCollection _defs_rousai = new FieldDefCollection(new FieldDef[] {
            new FieldDef("レコード識別情報", FieldType.EISUU, 2, true, Necessary.HISSU),
            new FieldDef("Ｎｏ", FieldType.SUUJI, 2, true, Necessary.HISSU),
            new FieldDef("剤型コード", FieldType.SUUJI, 1, true, Necessary.HISSU),
            new FieldDef("用法コード", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("特別指示", FieldType.KANJI, 80, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("単位薬剤料 合計", FieldType.SUUJI, 7, true, Necessary.HISSU),
            new FieldDef("予備１", FieldType.SUUJI, 7, true, Necessary.SHOURYAKU),
            new FieldDef("予備２", FieldType.SUUJI, 7, true, Necessary.SHOURYAKU),
            new FieldDef("予備３", FieldType.SUUJI, 7, true, Necessary.SHOURYAKU),
            new FieldDef("予備４", FieldType.SUUJI, 7, true, Necessary.SHOURYAKU)
            });

        /// <summary>
        /// The layout is chosen on each call from IsRousai; both collections are static and shared
        /// by every SHRecord.
        /// </summary>
        public override FieldDefCollection Defs
        {
            get
            {
                if (IsRousai)
                {
                    return _defs_rousai;
                }
                else
                {
                    return _defs_cho;
                }
            }
        }

        public override string GetShikibetsu()
        {
            return "";
        }


        /// <summary>
        /// Zero also counts, so a record whose form field is blank or not a number is treated as
        /// internal-use.
        /// </summary>
        public bool IsNaifukuyaku
        {
            get
            {
                if (zaikei == 0 ||
                                zaikei == 1 ||
                                zaikei == 6 ||
                                zaikei == 7 ||
                                zaikei == 8)    //剤型が内服系のもの
                {
                    return true;
                }
                return false;
            }
        }

        /// <summary>
        /// Tests shiji against the empty string only, so an instruction of spaces is accepted.
        /// Column 5 is the special-instruction position in Defs.
        /// </summary>
        private void Check900(ErrorWriter ew)
        {
            //用法コードが「900」の場合、特別指示の部分にコメント入力が必須となる。
            if (youhou == 900 && shiji == "")
            {
                ErrorOut(ew, ErrorID.SH_AND_KI_NOT_EXIST, 5, "用法コードが「900」の場合、特別指示のカラムに文字列がなければならない。", "");                
            }
        }

        /// <summary>
        /// A usage code of 0 covers both a blank field and one that failed to parse. Column 4 is
        /// the usage-code position in Defs.
        /// </summary>
        private void CheckYouhou(ErrorWriter ew)
        {
            if (zaikei == 1 || zaikei == 5)
            {
                //剤型が1（内服）または5（外用）の場合、用法コードは空欄とできない。
                if (youhou == 0)
                {
                    ErrorOut(ew, ErrorID.SH_AND_KI_NOT_EXIST, 4, "剤型が「1」(内服)または「5」(外用)の場合、用法コードは存在しなければなりません。", "");
                }
            }
        }

        /// <summary>
        /// Base checks run first, then the usage-code 900 rule, then the form and usage rule. The
        /// last two report independently, so one record can yield both errors.
        /// </summary>
        public override void Check(ErrorWriter ew)
        {
            base.Check(ew);
            Check900(ew);
            CheckYouhou(ew);

        }

        /// <summary>
        /// This record contributes 0 points.
        /// </summary>
        public override int Ten { get { return 0; } }

    }
}
