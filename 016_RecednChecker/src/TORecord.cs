/*
 * Parses one comma-separated special-material line into typed fields and checks it against the
 * material master. The constructor fills the fields with TryParse, so missing or unreadable
 * columns stay 0. Defs chooses one of three 48-field layouts from IsRousai and the stored billing
 * month. Check runs the base checks, resolves the master entry into the master field, and only
 * then runs the four item checks, all of which read that field. Both ErrorOut overloads prefix
 * each message with the code and, once it is found, the master name.
 */
using System;
using RecednChecker.Master;

namespace RecednChecker {
    #region 特材使用器材レコード
    /// <summary>
    /// 特材使用器材情報レコード
    /// </summary>
    public class TORecord : ITekiyoRecord {
        /// <summary>
        /// IsRousai is tested first, so those records use the rousai layout whatever the month.
        /// Otherwise a seikyuTsuki of 42404 or less selects the older layout. Because seikyuTsuki
        /// stays 0 until the SeikyuTsuki setter runs, an unset month also selects the older layout.
        /// </summary>
        public override FieldDefCollection Defs {
            get {
                if (IsRousai) { return _defs_rousai; }
                // Example: 42404 selects _defs_ika_201004 and 42405 selects _defs_ika_201204.
                if (seikyuTsuki <= 42404) {
                    return _defs_ika_201004;
                }
                return _defs_ika_201204;
            }
        }
        /// <summary>
        /// Returns the value parsed once from the third column in the constructor.
        /// </summary>
        public override FutanHoken FutanKubun { get { return _FutanKubun; } }
        /// <summary>
        /// Seventeen item fields followed by 31 per-day fields give 48 definitions, matching the 48
        /// columns the constructor needs before it reads the day values. These collections are
        /// instance fields, so every record builds its own copies.
        /// </summary>
        private readonly FieldDefCollection _defs_ika_201204 = new FieldDefCollection(new FieldDef[]{
					new FieldDef("レコード識別情報",FieldType.EISUU,2,true,Necessary.HISSU),
					new FieldDef("診療識別",FieldType.SUUJI,2,false,Necessary.SHOURYAKU_KANOU),
					new FieldDef("負担区分",FieldType.EISUU,1,true,Necessary.HISSU),
					new FieldDef("特定器材コード",FieldType.SUUJI,9,true,Necessary.HISSU),
					new FieldDef("使用量",FieldType.EISUU,9,false,Necessary.SHOURYAKU_KANOU),
					new FieldDef("点数",FieldType.SUUJI,7,false,Necessary.SHOURYAKU_KANOU),
					new FieldDef("回数",FieldType.SUUJI,3,false,Necessary.HISSU),
					new FieldDef("単位コード",FieldType.SUUJI,3,false,Necessary.SHOURYAKU_KANOU),
					new FieldDef("単価",FieldType.EISUU,11,false,Necessary.SHOURYAKU_KANOU),
					new FieldDef("特定器材名称",FieldType.KANJI,40,false,Necessary.SHOURYAKU_KANOU),
					new FieldDef("商品名及び規格又はサイズ",FieldType.KANJI,300,false,Necessary.SHOURYAKU_KANOU),
					new FieldDef("コメント１ コード",FieldType.SUUJI,9,false,Necessary.SHOURYAKU_KANOU),
					new FieldDef("コメント１ 文字データ",FieldType.KANJI,100,false,Necessary.SHOURYAKU_KANOU),
					new FieldDef("コメント２ コード",FieldType.SUUJI,9,false,Necessary.SHOURYAKU_KANOU),
					new FieldDef("コメント２ 文字データ",FieldType.KANJI,100,false,Necessary.SHOURYAKU_KANOU),
					new FieldDef("コメント３ コード",FieldType.SUUJI,9,false,Necessary.SHOURYAKU_KANOU),
					new FieldDef("コメント３ 文字データ",FieldType.KANJI,100,false,Necessary.SHOURYAKU_KANOU),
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
				});
        /// <summary>
        /// Same as _defs_ika_201204 except that 回数 is SHOURYAKU_KANOU here rather than HISSU.
        /// </summary>
        private readonly FieldDefCollection _defs_ika_201004 = new FieldDefCollection(new FieldDef[]{
					new FieldDef("レコード識別情報",FieldType.EISUU,2,true,Necessary.HISSU),
					new FieldDef("診療識別",FieldType.SUUJI,2,false,Necessary.SHOURYAKU_KANOU),
					new FieldDef("負担区分",FieldType.EISUU,1,true,Necessary.HISSU),
					new FieldDef("特定器材コード",FieldType.SUUJI,9,true,Necessary.HISSU),
					new FieldDef("使用量",FieldType.EISUU,9,false,Necessary.SHOURYAKU_KANOU),
					new FieldDef("点数",FieldType.SUUJI,7,false,Necessary.SHOURYAKU_KANOU),
					new FieldDef("回数",FieldType.SUUJI,3,false,Necessary.SHOURYAKU_KANOU),
					new FieldDef("単位コード",FieldType.SUUJI,3,false,Necessary.SHOURYAKU_KANOU),
					new FieldDef("単価",FieldType.EISUU,11,false,Necessary.SHOURYAKU_KANOU),
					new FieldDef("特定器材名称",FieldType.KANJI,40,false,Necessary.SHOURYAKU_KANOU),
					new FieldDef("商品名及び規格又はサイズ",FieldType.KANJI,300,false,Necessary.SHOURYAKU_KANOU),
					new FieldDef("コメント１ コード",FieldType.SUUJI,9,false,Necessary.SHOURYAKU_KANOU),
					new FieldDef("コメント１ 文字データ",FieldType.KANJI,100,false,Necessary.SHOURYAKU_KANOU),
					new FieldDef("コメント２ コード",FieldType.SUUJI,9,false,Necessary.SHOURYAKU_KANOU),
					new FieldDef("コメント２ 文字データ",FieldType.KANJI,100,false,Necessary.SHOURYAKU_KANOU),
					new FieldDef("コメント３ コード",FieldType.SUUJI,9,false,Necessary.SHOURYAKU_KANOU),
					new FieldDef("コメント３ 文字データ",FieldType.KANJI,100,false,Necessary.SHOURYAKU_KANOU),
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
				});
        /// <summary>
        /// Differs from _defs_ika_201204 only in the third field, which is 予備 (not fixed,
        /// SHOURYAKU) instead of 負担区分. The constructor still parses that column through
        /// GetFutanHoken for rousai records.
        /// </summary>
        private readonly FieldDefCollection _defs_rousai = new FieldDefCollection(new FieldDef[]{
					new FieldDef("レコード識別情報",FieldType.EISUU,2,true,Necessary.HISSU),
					new FieldDef("診療識別",FieldType.SUUJI,2,false,Necessary.SHOURYAKU_KANOU),
					new FieldDef("予備",FieldType.EISUU,1,false,Necessary.SHOURYAKU),
					new FieldDef("特定器材コード",FieldType.SUUJI,9,true,Necessary.HISSU),
					new FieldDef("使用量",FieldType.EISUU,9,false,Necessary.SHOURYAKU_KANOU),
					new FieldDef("点数",FieldType.SUUJI,7,false,Necessary.SHOURYAKU_KANOU),
					new FieldDef("回数",FieldType.SUUJI,3,false,Necessary.HISSU),
					new FieldDef("単位コード",FieldType.SUUJI,3,false,Necessary.SHOURYAKU_KANOU),
					new FieldDef("単価",FieldType.EISUU,11,false,Necessary.SHOURYAKU_KANOU),
					new FieldDef("特定器材名称",FieldType.KANJI,40,false,Necessary.SHOURYAKU_KANOU),
					new FieldDef("商品名及び規格又はサイズ",FieldType.KANJI,300,false,Necessary.SHOURYAKU_KANOU),
					new FieldDef("コメント１ コード",FieldType.SUUJI,9,false,Necessary.SHOURYAKU_KANOU),
					new FieldDef("コメント１ 文字データ",FieldType.KANJI,100,false,Necessary.SHOURYAKU_KANOU),
					new FieldDef("コメント２ コード",FieldType.SUUJI,9,false,Necessary.SHOURYAKU_KANOU),
					new FieldDef("コメント２ 文字データ",FieldType.KANJI,100,false,Necessary.SHOURYAKU_KANOU),
					new FieldDef("コメント３ コード",FieldType.SUUJI,9,false,Necessary.SHOURYAKU_KANOU),
					new FieldDef("コメント３ 文字データ",FieldType.KANJI,100,false,Necessary.SHOURYAKU_KANOU),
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
				});

        /// <summary>
        /// The constructor sets these fields, except seikyuTsuki and seinenGappi, which only their
        /// property setters assign.
        /// </summary>
        int shinryoShikibetsu; int seikyuTsuki; int seinenGappi; int dencd; int ten;
        /// <summary>
        /// The santeibi array always has 31 slots, index 0 for day 1, and stays all zero unless the
        /// line has at least 48 columns. master stays null until Check resolves it.
        /// </summary>
        int kaisuu; private int[] santeibi = new int[31]; RecednChecker.Master.RecordTokuteiKizai master;
        /// <summary>
        /// _FutanKubun is readonly, so only the constructor can assign it.
        /// </summary>
        int TanniCode; double Tanka; double Shiyouryou; readonly FutanHoken _FutanKubun;
        /// <summary>
        /// Column 0 holds the record identifier and is not parsed here. Each later column is read
        /// only when the split array is long enough, so a short line leaves the remaining fields at
        /// 0.
        /// </summary>
        internal TORecord(string line, int lineNo) : base(line, lineNo) {
            string[] rec = line.Split(',');
            if (rec.Length > 1) {
                //	医科は「Z」で始めるように仕様が決まっているようですが、ほとんどのレセコンでは1～99の2桁数字でOKです。
                //	国保連合会でも「Z」は見ずに、それ以外だけを見ています。
                if (rec[1].StartsWith("Z")) {
                    // Replace removes every "Z" in the value, not just a leading one. For example,
                    // "Z40" becomes "40" and parses to 40.
                    rec[1] = rec[1].Replace("Z", "");
                }
                // A value that does not parse leaves the field at 0 rather than throwing.
                int.TryParse(rec[1], out shinryoShikibetsu);
            }
            if (rec.Length > 2) { _FutanKubun = GetFutanHoken(rec[2]); }
            if (rec.Length > 3) { int.TryParse(rec[3], out dencd); }
            // A usage amount that fails to parse stays 0, which CheckShiyouryou later reports as
            // not output.
            if (rec.Length > 4) { double.TryParse(rec[4], out Shiyouryou); }
            if (rec.Length > 5) { int.TryParse(rec[5], out ten); }
            if (rec.Length > 6) { int.TryParse(rec[6], out kaisuu); }
            if (rec.Length > 7) { int.TryParse(rec[7], out TanniCode); }
            if (rec.Length > 8) { double.TryParse(rec[8], out Tanka); }
            // Day values are read only when all 48 columns are present, taken from indexes 17 to
            // 47. A line with 47 columns leaves every day at 0, even if some day columns are
            // present.
            if (rec.Length > 47) {
                for (int i = 0; i < 31; i++) {
                    int.TryParse(rec[i + 17], out santeibi[i]);
                }
            }
        }
        public override int ShinryoShikibetsu { get { return shinryoShikibetsu; } }
        public override void Check(ErrorWriter ew) {
            base.Check(ew);
            // The lookup order is: first the collection from GetFromDbf, used only when it is a
            // MasterCollection, then the collection from MasterManager.Get as a fallback.
            if (RecednChecker.Master.MasterManager.GetFromDbf(ShinryoTsuki, Dencd) is RecednChecker.Master.MasterCollection passedMaster)
                master = passedMaster.TokuteiKizai[Dencd];
            // The fallback runs when the first source gave no collection or no entry for the code.
            if (master == null)
                master = RecednChecker.Master.MasterManager.Get(ShinryoTsuki).TokuteiKizai[Dencd];
            // Returning here keeps the four checks from running, since each of them dereferences
            // master.
            if (master == null) {
                ErrorOut(ew, ErrorID.IY_DENCD_NOT_FOUND, "医薬品の電算コードがマスタで見つかりません。", ""); return;
            }
            // Each check reports on its own, so one record can produce several errors.
            CheckKeikaNangappi(ew); CheckTanniCode(ew); CheckTanka(ew); CheckShiyouryou(ew);
        }
        void CheckKeikaNangappi(ErrorWriter ew) {
            // The expiry value is read as YYYYMMDD. The values "00000000", "" and "0" mean it has
            // none, and the check is skipped.
            string netsuki = master.KeikaSochiNengappi;
            if (netsuki == "00000000" || netsuki == "" || netsuki == "0") { return; }
            // A non-empty value shorter than 8 characters makes Substring throw, and non-digit
            // characters make int.Parse throw.
            DateTime tmpNengappi = new DateTime(
                int.Parse(netsuki.Substring(0, 4)),
                int.Parse(netsuki.Substring(4, 2)),
                int.Parse(netsuki.Substring(6, 2)));
            // ShinryoTsuki*100+1 appends day 01 to the month value before conversion.
            DateTime shinryoNengetsu = PelsaliaRecord.ShinryobiToDateTime(ShinryoTsuki * 100 + 1);
            // If the conversion yields April 1, this gives April 30. An expiry of April 15 is
            // earlier than that and triggers the error, while an expiry of April 30 or later does
            // not.
            shinryoNengetsu = shinryoNengetsu.AddMonths(1).AddDays(-1);// その月の月末日
            if (tmpNengappi < shinryoNengetsu) { ErrorOut(ew, ErrorID.TO_KEIKANENGETU, "診療月がこの特定器材コードの経過年月日(" + netsuki + ")を超えていますので請求できません", ""); }
        }
        /// <summary>
        /// Master kinds 1, 2 and 4 fail only when both the master's unit code and the record's unit
        /// code are 0, so a master code of 0 with a record code of 3 passes. Other kinds, apart
        /// from 5, are not checked.
        /// </summary>
        void CheckTanniCode(ErrorWriter ew) {
            if (master.KingakuShubetsu == 1 || master.KingakuShubetsu == 2 || master.KingakuShubetsu == 4) {
                if (master.TanniCode == 0 && TanniCode == 0) { ErrorOut(ew, ErrorID.TO_TANNI_CODE_ZERO, "単位コードが出力されていません。", ""); }
            }
            // Master kind 5 requires the record's unit code to be 0.
            if (master.KingakuShubetsu == 5) {
                if (TanniCode != 0) { ErrorOut(ew, ErrorID.TO_TANNI_CODE_NOT_ZERO, "金額種別が「５：％加算」であるのに単位コードが出力されています。", ""); }
            }
        }
        /// <summary>
        /// Master kind 2 needs any non-zero unit price and is not compared with the master amount.
        /// Kinds other than 1 and 2 are not checked.
        /// </summary>
        void CheckTanka(ErrorWriter ew) {
            if (master.KingakuShubetsu == 2) {
                if (Tanka == 0) { ErrorOut(ew, ErrorID.TO_TANKA_ZERO, "金額種別が「２：購入価格」であるのに単価が出力されていません。", ""); }
                return;
            }
            if (master.KingakuShubetsu == 1) {
                // The eight listed codes are checked only for a missing price and for exceeding
                // master.Kingaku, so any price from above 0 up to Kingaku passes.
                if (Dencd == 739200000 || Dencd == 739210000 || Dencd == 739220000 || Dencd == 739230000
                    || Dencd == 739240000 || Dencd == 739250000 || Dencd == 739260000 || Dencd == 739270000) {
                    if (Tanka == 0) { ErrorOut(ew, ErrorID.TO_SANSO_TANKA_ZERO, "酸素の単価が出力されていません。", ""); }
                    if (Tanka > master.Kingaku) {
                        ErrorOut(ew, ErrorID.TO_SANSO_TANKA_OVER, "指定の上限を超えた単価が出力されています。", ""); return;
                    }
                } else {
                    // For other kind-1 codes a price of 0 is accepted. Any other value must equal
                    // master.Kingaku exactly: with Kingaku 100, prices of 0 and 100 pass, while 95
                    // reports (正:100 誤:95).
                    if (Tanka != 0 && Tanka != master.Kingaku) {
                        ErrorOut(ew, ErrorID.TO_TANKA_DIFFERENT, "単価がマスタと一致しません。(正:" + master.Kingaku + " 誤:" + Tanka + ")", ""); return;
                    }
                }
            }
        }
        /// <summary>
        /// Master kinds 1, 2, 4 and 9 need a non-zero usage amount. Kind 5 needs it to be 0. All
        /// other kinds are not checked.
        /// </summary>
        void CheckShiyouryou(ErrorWriter ew) {
            if (master.KingakuShubetsu == 1 || master.KingakuShubetsu == 2 || master.KingakuShubetsu == 4 || master.KingakuShubetsu == 9) {
                if (Shiyouryou == 0) { ErrorOut(ew, ErrorID.TO_SHIYOURYOU_ZERO, "使用量が出力されていません。", ""); }
            } else if (master.KingakuShubetsu == 5) {
                if (Shiyouryou != 0) { ErrorOut(ew, ErrorID.TO_SHIYOURYOU_NOT_ZERO, "使用量が出力されています。", ""); }
            }
        }
        /// <summary>
        /// Column 0 is passed to the writer. The message becomes "[code]message" before master is
        /// resolved and "[code:name]message" after.
        /// </summary>
        public override void ErrorOut(ErrorWriter ew, ErrorID id, string message, string handling) {
            if (master == null) {
                ew.ErrorOut(id, ShinryoTsuki, PaperId, Line, Pidnum, Pname, GetShikibetsu(), 0, "[" + Dencd + "]" + message, handling);
            } else {
                ew.ErrorOut(id, ShinryoTsuki, PaperId, Line, Pidnum, Pname, GetShikibetsu(), 0, "[" + Dencd + ":" + master.Name + "]" + message, handling);
            }
        }
        /// <summary>
        /// column is 1-based: column 4 reads Defs[3], which is 特定器材コード in all three layouts. Column
        /// 0, or a column past 48, throws an index exception. The field name comes from the layout
        /// Defs selects at the time of the call.
        /// </summary>
        public override void ErrorOut(ErrorWriter ew, ErrorID id, int column, string message, string handling) {
            if (master == null) {
                ew.ErrorOut(id, ShinryoTsuki, PaperId, Line, Pidnum, Pname, GetShikibetsu(), column, "[" + Dencd + "]" + Defs[column - 1].Name + ":" + message, handling);
            } else {
                ew.ErrorOut(id, ShinryoTsuki, PaperId, Line, Pidnum, Pname, GetShikibetsu(), column, "[" + Dencd + ":" + master.Name + "]" + Defs[column - 1].Name + ":" + message, handling);
            }
        }
        /// <summary>
        /// This identifier is passed with every error this record writes.
        /// </summary>
        public override string GetShikibetsu() { return "TO"; }
        /// <summary>
        /// Set the month before Defs is read, because Defs picks the layout from this value.
        /// </summary>
        public override int SeikyuTsuki { set { seikyuTsuki = value; } get { return seikyuTsuki; } }
        public override int Dencd { get { return dencd; } }
        public override int Ten { get { return ten; } }
        public override int Kaisuu { get { return kaisuu; } }
        /// <summary>
        /// Returns the record's own array, so changes made by a caller change the record's day
        /// values.
        /// </summary>
        public override int[] Santeibi { get { return santeibi; } }
        /// <summary>
        /// The constructor never parses this value; only the setter assigns it.
        /// </summary>
        public override int SeinenGappi { get { return seinenGappi; } set { seinenGappi = value; } }
    }
    #endregion
}
