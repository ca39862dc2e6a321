/*
 * Parses one comma-separated CO record line and exposes its values through the overrides of
 * ITekiyoRecord. The constructor reads ShinryoShikibetsu, FutanKubun and the comment code from
 * fixed column positions, while Defs picks one of two field layouts according to IsRousai.
 * SeikyuTsuki and SeinenGappi are not read from the line and stay 0 until a caller sets them. Ten,
 * Kaisuu and Santeibi return fixed empty values, so the record carries no points, counts or day
 * marks.
 */
using System;
using RecednChecker.Master;

namespace RecednChecker
{
    public class CORecord : ITekiyoRecord
    {
        // フィールド定義
        private readonly int[] fMaxLen = new int[] { 2, 2, 1, 9, 76 };
        private readonly bool[] fNessesary = new bool[] { true, false, true, true, false };
        private readonly bool[] fFixed = new bool[] { true, false, true, true, false };
        private readonly string[] fName = new string[] { "レコード識別情報", "診療識別",
            "負担区分", "コメントコード", "文字データ" };

        /// <summary>
        /// Layout used when IsRousai is false; column 3 is the mandatory 負担区分.
        /// </summary>
        FieldDefCollection _defs_ika = new FieldDefCollection(new FieldDef[] {
            new FieldDef("レコード識別情報",FieldType.EISUU,2,true,Necessary.HISSU),
            new FieldDef("診療識別",FieldType.SUUJI,2,false,Necessary.SHOURYAKU_KANOU),
            new FieldDef("負担区分",FieldType.EISUU,1,true,Necessary.HISSU),
            new FieldDef("コメントコード",FieldType.SUUJI,9,true,Necessary.HISSU),
            new FieldDef("文字データ",FieldType.KANJI,76,false,Necessary.SHOURYAKU_KANOU)
        });
        /// <summary>
        /// Layout used when IsRousai is true; column 3 becomes a SHOURYAKU reserve field, yet the
        /// constructor still passes that column to GetFutanHoken.
        /// </summary>
        FieldDefCollection _defs_rousai = new FieldDefCollection(new FieldDef[] {
            new FieldDef("レコード識別情報",FieldType.EISUU,2,true,Necessary.HISSU),
            new FieldDef("診療識別",FieldType.SUUJI,2,false,Necessary.SHOURYAKU_KANOU),
            new FieldDef("予備１",FieldType.EISUU,1,false,Necessary.SHOURYAKU),
            new FieldDef("コメントコード",FieldType.SUUJI,9,true,Necessary.HISSU),
            new FieldDef("文字データ",FieldType.KANJI,76,false,Necessary.SHOURYAKU_KANOU)
        });

        public override FieldDefCollection Defs
        {
            get { if (IsRousai) return _defs_rousai; return _defs_ika; }
        }

        #region レコードパラメータ
        int shinryoShikibetsu;
        int seikyuTsuki;
        int seinenGappi;
        int commentCode;

        public override int ShinryoShikibetsu
        {
            get { return shinryoShikibetsu; }
        }

        private readonly FutanHoken _FutanKubun;
        public override FutanHoken FutanKubun { get { return _FutanKubun; } }

        public override string GetShikibetsu()
        {
            return "CO";
        }

        #endregion

        #region レコードチェック
        /// <summary>
        /// Each column is read only if the split line reaches it, and TryParse leaves 0 for empty
        /// or non-numeric text. Column 0 holds the record identifier and is not stored.
        /// </summary>
        internal CORecord(string line, int lineno):base(line,lineno)
        {
            string[] flds = line.Split(',');
            if (flds.Length > 1)
                int.TryParse(flds[1], out shinryoShikibetsu);
            if (flds.Length > 2)
                _FutanKubun = GetFutanHoken(flds[2]);
            if (flds.Length > 3)
                int.TryParse(flds[3], out commentCode);
        }

        public override void ErrorOut(ErrorWriter ew, ErrorID id, int column, string message, string handling)
        {
            // The column argument is not forwarded; the writer always receives 0 as the column for
            // CO records.
            ew.ErrorOut(id, ShinryoTsuki, PaperId, Line, Pidnum, Pname, GetShikibetsu(), 0, message, handling);
        }
        public override void Check(ErrorWriter ew)
        {
            base.Check(ew);
        }

        #endregion

        #region 縦覧用
        public override int SeikyuTsuki
        {
            get
            {
                return seikyuTsuki;
            }
            set
            {
                seikyuTsuki = value;
            }
        }
        /// <summary>
        /// Exposes the comment code under the Dencd member shared with the other record types.
        /// </summary>
        public override int Dencd
        {
            get { return commentCode; }
        }
        public override int SeinenGappi
        {
            get
            {
                return seinenGappi;
            }

            set
            {
                seinenGappi = value;
            }
        }

        public override int Ten
        {
            get { return 0; }
        }

        public override int Kaisuu
        {
            get { return 0; }
        }

        public override int[] Santeibi
        {
            // A new empty array is returned on each call, so callers can loop over it without a
            // null test.
            get { return new int[0]; }
        }

        #endregion
    }

}
