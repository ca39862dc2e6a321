/*
 * Parses one comma-separated SI line into its item code, quantity, points, count, three comment
 * code and text pairs and 31 per-day values, then checks it against the item master for
 * ShinryoTsuki. Check runs base.Check, resolves the master entry into the master field, and either
 * reports a missing or abolished code and stops, or runs the abolition, Kizami, Kouki, NyuinDate,
 * upper-limit and age checks in turn. Both ErrorOut overloads read master to prefix messages with
 * the code and name. SeikyuTsuki and SeinenGappi come from setters, not from the line, and steer
 * Defs and the age check.
 */
using System;
using RecednChecker.Master;

namespace RecednChecker
{
    class SIRecord : ITekiyoRecord, ICloneable
    {
        // フィールド定義
        private readonly FieldDefCollection _defs_201204 = new FieldDefCollection(new FieldDef[] {
            new FieldDef("レコード識別情報",FieldType.EISUU,2,true,Necessary.HISSU),
            new FieldDef("診療識別",FieldType.SUUJI,2,false,Necessary.SHOURYAKU_KANOU),
            new FieldDef("負担区分",FieldType.EISUU,1,true,Necessary.HISSU),
            new FieldDef("診療行為コード",FieldType.SUUJI,9,true,Necessary.HISSU),
            new FieldDef("数量データ",FieldType.SUUJI,8,false,Necessary.SHOURYAKU_KANOU),
            new FieldDef("点数",FieldType.SUUJI,7,false,Necessary.SHOURYAKU_KANOU),
            new FieldDef("回数",FieldType.SUUJI,3,false,Necessary.HISSU),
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
            new FieldDef("３１日の情報",FieldType.SUUJI,3,false,Necessary.SHOURYAKU_KANOU)
        });
        /// <summary>
        /// Layout used when seikyuTsuki is at most 42404, which includes 0 when it was never set;
        /// it matches the other layout except that 回数 is SHOURYAKU_KANOU rather than HISSU. Both
        /// lists hold 44 columns, 13 fixed ones followed by one per day 1 to 31, so column n maps
        /// to Defs[n-1].
        /// </summary>
        private readonly FieldDefCollection _defs_201004 = new FieldDefCollection(new FieldDef[] {
            new FieldDef("レコード識別情報",FieldType.EISUU,2,true,Necessary.HISSU),
            new FieldDef("診療識別",FieldType.SUUJI,2,false,Necessary.SHOURYAKU_KANOU),
            new FieldDef("負担区分",FieldType.EISUU,1,true,Necessary.HISSU),
            new FieldDef("診療行為コード",FieldType.SUUJI,9,true,Necessary.HISSU),
            new FieldDef("数量データ",FieldType.SUUJI,8,false,Necessary.SHOURYAKU_KANOU),
            new FieldDef("点数",FieldType.SUUJI,7,false,Necessary.SHOURYAKU_KANOU),
            new FieldDef("回数",FieldType.SUUJI,3,false,Necessary.SHOURYAKU_KANOU),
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
            new FieldDef("３１日の情報",FieldType.SUUJI,3,false,Necessary.SHOURYAKU_KANOU)
        });
        public override FieldDefCollection Defs
        {
            get { if (seikyuTsuki <= 42404) return _defs_201004; return _defs_201204; }
        }

        #region レコードパラメータ
        int shinryoShikibetsu;
        int seikyuTsuki;
        int seinenGappi;
        int dencd;
        int ten;
        int kaisuu;
        protected int suuryo;
        /// <summary>
        /// Per-day values for days 1 to 31 at indexes 0 to 30; a nonzero entry marks that day for
        /// the abolition-date and age checks.
        /// </summary>
        int[] santeibi = new int[31];
        /// <summary>
        /// Three comment slots filled from columns 7, 9 and 11, with the matching text from 8, 10
        /// and 12; slots stay 0 and null when the line is too short.
        /// </summary>
        int[] commentCode = new int[3];
        string[] commentStr = new string[3];

        public override int ShinryoShikibetsu
        {
            get { return shinryoShikibetsu; }
        }

        private readonly FutanHoken _FutanKubun;
        public override FutanHoken FutanKubun { get { return _FutanKubun; } }

        public override string GetShikibetsu()
        {
            return "SI";
        }


        #endregion

        #region レコードチェック
        /// <summary>
        /// Columns 1 to 6 are each read only when the split line reaches them, and TryParse leaves
        /// 0 for empty or non-numeric text. Column 0, the record identifier, is not stored.
        /// </summary>
        internal SIRecord(string line, int lineNo): base(line,lineNo)
        {
            string[] flds = line.Split(',');
            if (flds.Length > 1)
                int.TryParse(flds[1], out shinryoShikibetsu);
            if (flds.Length > 2)
                _FutanKubun = GetFutanHoken(flds[2]);
            if (flds.Length > 3)
                int.TryParse(flds[3], out dencd);
            if (flds.Length > 4)
                int.TryParse(flds[4], out suuryo);
            if (flds.Length > 5)
                int.TryParse(flds[5], out ten);
            if (flds.Length > 6)
                int.TryParse(flds[6], out kaisuu);

            // The comment pairs sit at indexes 7 to 12 but are read only once at least 14 columns
            // exist, so a line with 8 to 13 columns leaves every comment slot empty.
            if (flds.Length > 13)
            {
                for (int i = 0; i < 3; i++)
                {
                    int.TryParse(flds[7 + i * 2], out commentCode[i]);
                    commentStr[i] = flds[8 + i * 2];
                }
            }
            // The day columns are read only when all 44 are present; index 13 + i fills
            // santeibi[i], so index 13 is day 1 and index 43 is day 31.
            if (flds.Length > 43)
            {
                for (int i = 0; i < 31; i++)
                {
                    int.TryParse(flds[13 + i], out santeibi[i]);
                }
            }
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
        public override int Dencd
        {
            get { return dencd; }
        }

        public override int Ten
        {
            get
            {
                return ten;
            }
        }

        public override int Kaisuu
        {
            get
            {
                return kaisuu;
            }
        }

        /// <summary>
        /// Returns the internal array itself, so changes made by a caller show up in this record
        /// and in any clone that shares it.
        /// </summary>
        public override int[] Santeibi
        {
            get
            {
                return santeibi;
            }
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

        public int Suuryo
        {
            get
            {
                return suuryo;
            }
        }

        /// <summary>
        /// Linear search over the three slots; because empty or unread slots hold 0,
        /// ExistCommentCode(0) returns true unless all three codes were filled.
        /// </summary>
        public bool ExistCommentCode(int dencd)
        {
            for (int i = 0; i < 3; i++)
            {
                if (dencd == commentCode[i])
                    return true;
            }
            return false;
        }
        #endregion

        #region 診療行為選択ダイアログ
        /// <summary>
        /// Reached only when no current master entry exists: looks Dencd up in HaishiShinryouKoui
        /// for ShinryoTsuki and returns true if any marked day falls after that entry's YYYYMMDD
        /// value. No entry, or no marked day, gives false.
        /// </summary>
        private bool CheckHaishibi()
        {
            if (MasterManager.Get(ShinryoTsuki).HaishiShinryouKoui[Dencd] == null)
                return false;
            int haiValue = MasterManager.Get(ShinryoTsuki).HaishiShinryouKoui[Dencd].YYYYMMDD;

            //check 診療行為レコードの算定日
            for (int i = 0; i < 31; i++)
            {
                if (Santeibi[i] != 0)
                {
                    // Day index i becomes ShinryoTsuki*100 + i + 1 for ShinryobiToDateTime, and
                    // the resulting date is packed as year*10000 + month*100 + day so integer
                    // comparison follows date order; month 5 day 3 contributes 503 to that sum.
                    DateTime day = PelsaliaRecord.ShinryobiToDateTime(ShinryoTsuki*100 + i+1 );
                    int dayValue = day.Year * 10000 + day.Month * 100 + day.Day;
                    //廃止年月日＜算定日
                    if (dayValue > haiValue)
                        return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Same day-by-day comparison as CheckHaishibi, but against HaishiNengappi of the resolved
        /// master entry; Check calls it only after master is non-null, and the lookup it repeats
        /// gives the same entry.
        /// </summary>
        private bool CheckHaishibiInRec()
        {
            {
                // The collection from GetFromDbf takes precedence and the monthly master is
                // consulted only while master is still null; when GetFromDbf returns null, master
                // keeps whatever it already held.
                MasterCollection master2Collection = MasterManager.GetFromDbf(ShinryoTsuki, Dencd);
                if (master2Collection != null)
                    master = master2Collection.ShinryouKoui[Dencd];
                if (master == null)
                    master = MasterManager.Get(ShinryoTsuki).ShinryouKoui[Dencd];
            }

            int haiValue = master.HaishiNengappi;

            //check 診療行為レコードの算定日
            for (int i = 0; i < 31; i++)
            {
                if (Santeibi[i] != 0)
                {
                    DateTime day = PelsaliaRecord.ShinryobiToDateTime(ShinryoTsuki * 100 + i + 1);
                    int dayValue = day.Year * 10000 + day.Month * 100 + day.Day;
                    //廃止年月日＜算定日
                    if (dayValue > haiValue)
                        return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Master entry for Dencd, null until Check resolves it; the Check helpers and both
        /// ErrorOut overloads read it.
        /// </summary>
        RecordShinryouKoui master;

        /// <summary>
        /// base.Check runs before master is resolved, so on a first call any error it reports
        /// through ErrorOut carries no [code:name] prefix; every helper after the early return
        /// reads master without a null test.
        /// </summary>
        public override void Check(ErrorWriter ew)
        {
            base.Check(ew);
            {
                MasterCollection master2Collection = MasterManager.GetFromDbf(ShinryoTsuki, Dencd);
                if (master2Collection != null)
                    master = master2Collection.ShinryouKoui[Dencd];
                if (master == null)
                    master = MasterManager.Get(ShinryoTsuki).ShinryouKoui[Dencd];
            }
            if (master == null)
            {
                // With no master entry, a code in HaishiShinryouKoui with a marked day past its
                // abolition date is reported as abolished; any other unknown code falls through to
                // the not-found test.
                if (CheckHaishibi())
                {
                    ErrorOut(ew, RecednChecker.ErrorID.SI_DENCD_HAISHI,
                        "["+Dencd+ ":" + MasterManager.Get(ShinryoTsuki).HaishiShinryouKoui[Dencd].Name + "]廃止された診療行為です。","");
                }
                else
                {
                    try
                    {
                        // Only the first five digits of Dencd are tested, and a prefix from 19061
                        // to 19064 inclusive is not reported. Example: 190610010 gives 19061 and
                        // is skipped, while 123456789 gives 12345 and is reported. A code of fewer
                        // than five digits, such as 0 from an unparseable column, makes Substring
                        // throw, the empty catch absorbs it, and nothing is reported.
                        if (long.Parse(Dencd.ToString().Substring(0, 5)) < 19061 ||
                    long.Parse(Dencd.ToString().Substring(0, 5)) > 19064)
                            ErrorOut(ew, RecednChecker.ErrorID.SI_DENCD_NOT_FOUND,
                        "[" + Dencd + "]診療行為の電算コードがマスタで見つかりません。","");
                    }
                    catch
                    {
                    }
                }
                // Every check below needs master, so an unresolved code ends the checks here.
                return;
            }
            // HenkoKubun 1 or 9 is reported as abolished and checking continues, so the dated test
            // below can add a second abolition error for the same line.
            if (master.HenkoKubun == 1 || master.HenkoKubun == 9)
            {
                ErrorOut(ew, RecednChecker.ErrorID.SI_DENCD_HAISHI, "廃止された診療行為です。","");
            }
            if (CheckHaishibiInRec())
            {
                ErrorOut(ew, RecednChecker.ErrorID.SI_DENCD_HAISHI,
                        "[" + Dencd + ":"+ master.Name +"]" +
                        master.HaishiNengappi + "に廃止されている診療行為が算定されています。", "");
            }
            // Each helper reports on its own, so one line can produce several errors.
            CheckKizami(ew);
            CheckKoukikourei(ew);
            CheckNyuin(ew);
            CheckJougenKaisuu(ew);
            CheckAge(ew);
        }

        //きざみ値なのに数量がゼロ
        //きざみ値でないのに数量に値が入力されている
        private void CheckKizami(ErrorWriter ew)
        {
            // KizamiShikibetsu values other than 0 and 1 produce no error here.
            if (master.KizamiShikibetsu == 1 && Suuryo == 0)
                ErrorOut(ew, RecednChecker.ErrorID.SI_KIZAMI_ZERO, "きざみ項目なのに数量が出力されていません。","");
            if (master.KizamiShikibetsu == 0 && Suuryo != 0)
            {
                if (Dencd != 101970010) //呼吸心拍監視　９７０１号の４－１　なのにきざみ値０
                    ErrorOut(ew, RecednChecker.ErrorID.SI_KIZAMI_NOT_ZERO, "きざみ項目でないのに数量が出力されています。","");
            }
        }

        //入院がないレセプトに入院専用項目が出力されている
        //入院中のレセプトに外来専用項目が出力されている
        private void CheckNyuin(ErrorWriter ew)
        {
            // NyuinDate 0 is treated as an outpatient receipt; per the messages, NyugaiTekiyoKubun
            // 1 marks inpatient-only and 2 outpatient-only items, and any other value passes.
            if (NyuinDate == 0 && master.NyugaiTekiyoKubun == 1)
            {
                ErrorOut(ew, RecednChecker.ErrorID.SI_NYUGAI_NYUIN_SENYO, "外来レセプトに入院専用項目が出力されています。","");
            }
            else if (NyuinDate != 0 && master.NyugaiTekiyoKubun == 2)
            {
                ErrorOut(ew, RecednChecker.ErrorID.SI_NYUGAI_GAIRAI_SENYO, "入院レセプトに外来専用項目が出力されています。","");
            }
        }

        //後期高齢ではないレセプトに後期高齢専用項目が出力されている
        private void CheckKoukikourei(ErrorWriter ew)
        {
            // KoukiTekiyoKubun 1 fails on a receipt where IsKouki is true, 2 fails where it is
            // false, and any other value passes.
            if (IsKouki && master.KoukiTekiyoKubun == 1)
            {
                ErrorOut(ew, RecednChecker.ErrorID.SI_KOUKI, "後期高齢レセプトに、社会保険専用項目が入力されています。","");
            }
            else if (!IsKouki && master.KoukiTekiyoKubun == 2)
            {
                ErrorOut(ew, RecednChecker.ErrorID.SI_KOUKI, "社会保険レセプトに、後期高齢専用項目が入力されています。","");
            }
        }

        /// <summary>
        /// Skipped for IsRousai entries, and JougenKaisuu 0 means no limit. Example: JougenKaisuu 2
        /// with Kaisuu 3 is over the limit and gives the warning ID when JougenError is 0, or the
        /// error ID with the limit in the message for any other JougenError; Kaisuu equal to the
        /// limit passes.
        /// </summary>
        private void CheckJougenKaisuu(ErrorWriter ew)
        {
            if (master.IsRousai) return;
            //上限回数チェック
            if (master.JougenKaisuu != 0 && master.JougenKaisuu < Kaisuu)
            {
                if (master.JougenError == 0)
                    ErrorOut(ew, RecednChecker.ErrorID.SI_JOUGEN_OVER_WARNING,
                        "上限回数を超えて算定されています。目視点検の対象となります。","");
                else
                    ErrorOut(ew, RecednChecker.ErrorID.SI_JOUGEN_OVER_ERROR,
                        "上限回数を超えて算定されています。" + master.JougenKaisuu + "回までしか算定できません。","");
            }
        }

        /// <summary>
        /// Counts completed years: the year difference is reduced by one while the birthday in
        /// today's year is still ahead. Example: a birth on the 10th and a today on the 9th of the
        /// same month ten years later gives 10, today.AddYears(-10) lands on the 9th, birth is
        /// later, so the result is 9.
        /// </summary>
        private int GetAge(DateTime today, DateTime birth)
        {
            int age = today.Year - birth.Year;
            if (birth > today.AddYears(-age))
            {
                age--;
            }
            return age;
        }

        private void CheckAge(ErrorWriter ew)
        {
            if (!CheckAgeCore())
                ErrorOut(ew, RecednChecker.ErrorID.SI_AGE_ERROR, "算定可能な年齢ではありません。","");
        }

        /// <summary>
        /// Returns true at once for IsRousai entries or when both MinAge and MaxAge are "00" or
        /// "0"; otherwise every marked day must meet both bounds, one failing day makes the result
        /// false, and a record with no marked day passes.
        /// </summary>
        private bool CheckAgeCore()
        {
            if (master.IsRousai) return true;
            if (master.MinAge == "00" || master.MinAge == "0")
            {
                if (master.MaxAge == "00" || master.MaxAge == "0")
                {
                    return true;
                }
            }

            // SeinenGappi goes through the same ShinryobiToDateTime as the days, so it has to be
            // set before Check for this test to see the real birth value.
            DateTime birth = PelsaliaRecord.ShinryobiToDateTime(SeinenGappi);
            for (int day = 0; day < Santeibi.Length; day++)
            {
                if (Santeibi[day] != 0)
                {
                    DateTime today = PelsaliaRecord.ShinryobiToDateTime(ShinryoTsuki*100 + day +1);
                    //最低
                    if (master.MinAge != "00" && master.MinAge != "0")
                    {
                        // AA requires at least 28 days since birth on that day.
                        if (master.MinAge == "AA")
                        {
                            if ((today - birth).Days < 28)
                                return false;
                        }
                        else if (master.MinAge == "B3")
                        {
                            // B3, B6, BF and BK take the birth date plus 3, 6, 15 or 20 years, add
                            // one month and round down to the first of that month. Example: a
                            // birth on the 20th with B3 gives the 20th of the month after the
                            // third birthday, then the 1st of that month, so the last day of the
                            // birthday month fails and the 1st of the next passes.
                            DateTime buf = birth.AddYears(3).AddMonths(1);
                            DateTime adjusted = new DateTime(buf.Year, buf.Month, 1);     //月単位の丸め
                            if (today < adjusted)
                                return false;
                        }
                        else if (master.MinAge == "B6")
                        {
                            DateTime buf = birth.AddYears(6).AddMonths(1);
                            DateTime adjusted = new DateTime(buf.Year, buf.Month, 1);     //月単位の丸め
                            if (today < adjusted)
                                return false;
                        }
                        else if (master.MinAge == "BF")
                        {
                            DateTime buf = birth.AddYears(15).AddMonths(1);
                            DateTime adjusted = new DateTime(buf.Year, buf.Month, 1);     //月単位の丸め
                            if (today < adjusted)
                                return false;
                        }
                        else if (master.MinAge == "BK")
                        {
                            DateTime buf = birth.AddYears(20).AddMonths(1);
                            DateTime adjusted = new DateTime(buf.Year, buf.Month, 1);     //月単位の丸め
                            if (today < adjusted)
                                return false;
                        }
                        else
                        {
                            // Any other code is read as whole years and compared with GetAge, so
                            // the minimum is inclusive: MinAge "06" accepts a patient from the day
                            // GetAge reaches 6.
                            int min;
                            int.TryParse(master.MinAge, out min);
                            if (GetAge(today, birth) < min)
                                return false;
                        }
                    }
                    //最高
                    if (master.MaxAge != "00" && master.MaxAge != "0")
                    {
                        // Upper bounds mirror the lower ones with the comparison reversed, so each
                        // threshold date or age is the first one that fails.
                        if (master.MaxAge == "AA")
                        {
                            if ((today - birth).Days >= 28)
                                return false;
                        }
                        else if (master.MaxAge == "B3")
                        {
                            DateTime buf = birth.AddYears(3).AddMonths(1);
                            DateTime adjusted = new DateTime(buf.Year, buf.Month, 1);     //月単位の丸め
                            if (today >= adjusted)
                                return false;
                        }
                        else if (master.MaxAge == "B6")
                        {
                            DateTime buf = birth.AddYears(6).AddMonths(1);
                            DateTime adjusted = new DateTime(buf.Year, buf.Month, 1);     //月単位の丸め
                            if (today >= adjusted)
                                return false;
                        }
                        else if (master.MaxAge == "BF")
                        {
                            DateTime buf = birth.AddYears(15).AddMonths(1);
                            DateTime adjusted = new DateTime(buf.Year, buf.Month, 1);     //月単位の丸め
                            if (today >= adjusted)
                                return false;
                        }
                        else if (master.MaxAge == "BK")
                        {
                            DateTime buf = birth.AddYears(20).AddMonths(1);
                            DateTime adjusted = new DateTime(buf.Year, buf.Month, 1);     //月単位の丸め
                            if (today >= adjusted)
                                return false;
                        }
                        else if (master.MaxAge == "MG")
                        {
                        }
                        else
                        {
                            // MG sets no upper bound. Other codes are whole years and exclusive:
                            // MaxAge "15" fails from the day GetAge reaches 15, so 14 is the
                            // oldest age accepted.
                            int max;
                            int.TryParse(master.MaxAge, out max);
                            if (GetAge(today, birth) >= max)
                                return false;
                        }
                    }
                }
            }
            return true;
        }

        /// <summary>
        /// When master is resolved the message is prefixed with [Dencd:Name], otherwise it passes
        /// unchanged; the writer always receives 0 as the column.
        /// </summary>
        public override void ErrorOut(ErrorWriter ew, ErrorID id, string message, string handling)
        {
            if (master != null)
            {
                ew.ErrorOut(id, ShinryoTsuki, PaperId, Line, Pidnum, Pname, GetShikibetsu(), 0,
                    "[" + Dencd + ":" + master.Name + "]" + message, handling);
            }
            else
            {
                ew.ErrorOut(id, ShinryoTsuki, PaperId, Line, Pidnum, Pname, GetShikibetsu(), 0,
                    message, handling);
            }
        }

        /// <summary>
        /// column is 1-based: it goes to the writer as given and column-1 indexes Defs, so it must
        /// lie from 1 to 44. Example: column 7 puts the name of Defs[6], 回数, before the message.
        /// </summary>
        public override void ErrorOut(ErrorWriter ew, ErrorID id, int column, string message, string handling)
        {
            if (master != null)
            {
                ew.ErrorOut(id, ShinryoTsuki, PaperId, Line, Pidnum, Pname, GetShikibetsu(), column,
                "[" + Dencd + ":" + master.Name + "]" + Defs[column-1].Name + ":"+message, handling);
            }
            else
            {
                ew.ErrorOut(id, ShinryoTsuki, PaperId, Line, Pidnum, Pname, GetShikibetsu(), column,
                Defs[column-1].Name + ":" + message, handling);
            }
        }


        #endregion

        /// <summary>
        /// MemberwiseClone makes a shallow copy: santeibi, commentCode, commentStr and master are
        /// shared with the original, so changing an array element through the clone changes the
        /// original too.
        /// </summary>
        public object Clone()
        {
            return MemberwiseClone();
        }

    }
}
