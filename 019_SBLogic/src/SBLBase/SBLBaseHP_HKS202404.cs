/*
 * Calculation rules that apply from 20240401, built on the 202304 rule set.
 * KaigoShokuintouShoguuKaizenKasan202406 finds the first certification add-on present on a record
 * and writes a computed add-on row into the shared hoken array. SetTanisuuFromServiceCode replaces
 * a unit count with the one looked up for the record's service code. Both methods return without
 * changes when HO_FLAG() is false, and both pick their behaviour from the calculation date.
 */
using System.Windows.Forms;

namespace SBLBase
{
    /// <summary>
    /// 20240401 適用
    /// </summary>
    public abstract class SBLBaseHP_HKS202404 : SBLBaseHP_HKS202304
    {
        /// <summary>
        /// Dates are yyyymmdd values held as long.
        /// </summary>
        protected const long STARTDATE_202404 = 20240401;
        protected const long STARTDATE_202406 = 20240601;
        /// <summary>
        /// Reports 20240401 as the start date of this rule set.
        /// </summary>
        public override long STARTDATE()
        {
            return STARTDATE_202404;
        }
        //202404
        public void KaigoShokuintouShoguuKaizenKasan202406(int rec, int shotei_tanni, uint[] rate, string[] serviceCode)
        {
            if (!HO_FLAG())
            {
                return;
            }

            // Search order for the eighteen certification IDs; a matched index n also selects
            // rate[n] and serviceCode[n], so both arrays must have an entry at that position.
            uint[] ID = new uint[] { (uint)sbl621.CID_COMPOSITE.ID_JYOUHOU_NINTEI_KASAN_1,
            (uint)sbl621.CID_COMPOSITE.ID_JYOUHOU_NINTEI_KASAN_2,
            (uint)sbl621.CID_COMPOSITE.ID_JYOUHOU_NINTEI_KASAN_3,
            (uint)sbl621.CID_COMPOSITE.ID_JYOUHOU_NINTEI_KASAN_4,
            (uint)sbl621.CID_COMPOSITE.ID_JYOUHOU_NINTEI_KASAN_5,
            (uint)sbl621.CID_COMPOSITE.ID_JYOUHOU_NINTEI_KASAN_6,
            (uint)sbl621.CID_COMPOSITE.ID_JYOUHOU_NINTEI_KASAN_7,
            (uint)sbl621.CID_COMPOSITE.ID_JYOUHOU_NINTEI_KASAN_8,
            (uint)sbl621.CID_COMPOSITE.ID_JYOUHOU_NINTEI_KASAN_9,
            (uint)sbl621.CID_COMPOSITE.ID_JYOUHOU_NINTEI_KASAN_10,
            (uint)sbl621.CID_COMPOSITE.ID_JYOUHOU_NINTEI_KASAN_11,
            (uint)sbl621.CID_COMPOSITE.ID_JYOUHOU_NINTEI_KASAN_12,
            (uint)sbl621.CID_COMPOSITE.ID_JYOUHOU_NINTEI_KASAN_13,
            (uint)sbl621.CID_COMPOSITE.ID_JYOUHOU_NINTEI_KASAN_14,
            (uint)sbl621.CID_COMPOSITE.ID_JYOUHOU_NINTEI_KASAN_15,
            (uint)sbl621.CID_COMPOSITE.ID_JYOUHOU_NINTEI_KASAN_16,
            (uint)sbl621.CID_COMPOSITE.ID_JYOUHOU_NINTEI_KASAN_17,
            (uint)sbl621.CID_COMPOSITE.ID_JYOUHOU_NINTEI_KASAN_18
            };

            // From a calculation date of 20250401 onward, only the first four IDs are searched, so
            // tiers 5 to 18 can no longer match.
            if (CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), 20250401, HokenDefined.KEISAN_END_DATE))
            {
                ID = new uint[] { (uint)sbl621.CID_COMPOSITE.ID_JYOUHOU_NINTEI_KASAN_1,
                (uint)sbl621.CID_COMPOSITE.ID_JYOUHOU_NINTEI_KASAN_2,
                (uint)sbl621.CID_COMPOSITE.ID_JYOUHOU_NINTEI_KASAN_3,
                (uint)sbl621.CID_COMPOSITE.ID_JYOUHOU_NINTEI_KASAN_4
                };
            }

            int n = -1;
            int i = -1;
            // The first ID found wins, so earlier entries take precedence over later ones.
            for (i = 0; i < ID.GetLength(0); i++)
            {
                if (HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, ID[i], (int)laytype03.LayKasan, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC)))
                {
                    n = i;
                    break;
                }
            }
            if (n != -1)
            {
                //施設の場合は親行くらいにしか登録していないので，改めて取りなおす．
                int id_hoken = SBL_SEARCH_1_BY_LC(rec, (uint)sbl622.CID_COMPOSITE.ID_JYOUHOU_HYOUKA_RESULT_ADD, (int)laytype03.LayKasan, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC);
                // When no result row exists, Hoken7Mode inserts one just after rec, passing rec
                // and id_hoken by ref; in every other mode the method gives up and changes
                // nothing.
                if (HOKEN_NOT_EXIST(id_hoken))
                {
                    //ホケ７限定なのでそれは目をつぶる。
                    if (HokenDefined.Hoken7Mode)
                    {
                        id_hoken = rec + 1;
                        HokenDefined.HC07.InsertKo2(this.PHALGO_STRUCT(), ref rec, ref id_hoken, (uint)sbl622.CID_COMPOSITE.ID_JYOUHOU_HYOUKA_RESULT_ADD, 0x77, 0xa49);
                    }
                    else
                    {
                        return;
                    }
                }

                // Base units and per-mille rate are kept on the row for the point calculation
                // below.
                hoken[id_hoken].id_12 = shotei_tanni;
                hoken[id_hoken].id_14 = rate[n];

                //コードを割り出し
                int code;
                // A purely numeric service code is stored as its integer value; any other code is
                // converted through getIntDencd.
                if (int.TryParse(serviceCode[n], out code))
                {
                    SET_HOKEN_KU_DENCD(id_hoken, code);
                }
                else
                {
                    SET_HOKEN_KU_DENCD(id_hoken, getIntDencd(serviceCode[n]));
                }

                int struc = this.PHALGO_STRUCT();
                short ho_flag = this.RET_HO_FLAG();


                // Stores the matched tier as a one-based number (n + 1).
                HokenDefined.HC07.FI_SET_NUM_HOKEN(struc, ho_flag, id_hoken, 0x2f, n + 1); //メモリ
                string hokenname = HokenDefined.HC07.GetKU_NAME(struc, id_hoken);
                byte sub_flag = (byte)HokenDefined.HC07.FI_GET_NUM_HOKEN(struc, id_hoken, (int)LH07.FI.sub_flag);
                // The item name goes to field 0x19 when sub_flag is set and to field 0x10
                // otherwise.
                if (sub_flag != 0)
                {
                    HokenDefined.HC07.FI_SET_NUM_HOKEN(struc, ho_flag, id_hoken, 0x19, hokenname);
                }
                else
                {
                    HokenDefined.HC07.FI_SET_NUM_HOKEN(struc, ho_flag, id_hoken, 0x10, hokenname);
                }

                //点数の設定．
                int tensuu = R4SHA5NYU(shotei_tanni * rate[n] / 1000d);
                // Rate is per mille: 1234 units at rate 54 gives 1234 * 54 / 1000d = 66.636, which
                // R4SHA5NYU turns into the points passed to SBL_SANTEI. Dividing by 1000d keeps
                // the fraction that integer division would drop.
                SBL_SANTEI(id_hoken, rec, (uint)sbl622.CID_COMPOSITE.ID_JYOUHOU_HYOUKA_RESULT_ADD, tensuu, 1);
                //状態判定．
                HokenDefined.HC07.DeferCall(this.PHALGO_STRUCT(), (int)sbl622.CID_COMPOSITE.ID_JYOUHOU_HYOUKA_RESULT_ADD, (int)sbl622.CID_COMPOSITE.ID_JYOUHOU_HYOUKA_RESULT_ADD, 3);
            }
            else
            {
                // With no tier matched, any existing result row is set to HO_MUKOU, so an add-on
                // from an earlier pass does not stay active.
                int id_hoken2 = SBL_SEARCH_1_BY_LC(rec, (uint)sbl622.CID_COMPOSITE.ID_JYOUHOU_HYOUKA_RESULT_ADD, (int)laytype03.LayKasan, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC);
                if (HOKEN_EXIST(id_hoken2))
                {
                    SBL_JYOUTAI_KETUSTEI(id_hoken2, (uint)sbl622.CID_COMPOSITE.ID_JYOUHOU_HYOUKA_RESULT_ADD, HokenDefined.HO_MUKOU);
                }
            }
        }

        //202404
        /// <summary>
        /// 施設で参加。
        /// レコード番号、そのサービスコードで算定できる単位数とサービスコードから、
        /// 単位数を補正する。
        /// </summary>
        /// <param name="rec">レコード番号</param>
        /// <param name="orgten">サービスコードから H41→h41 に抽出した単位数</param>
        /// <returns>kaigosc.dbfに登録されている場合は取得した単位数、登録されていない場合は orgten を返す。</returns>
        public int SetTanisuuFromServiceCode(int rec, int orgten)
        {
            // For calculation dates in the range 0 to 20191001, the lookup is skipped and orgten
            // is returned unchanged.
            if (CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), 0, 20191001))
            {
                return orgten;
            }

            if (!HO_FLAG())
            {
                return orgten;
            }
            
            short retVal = HokenDefined.HC07.SetTanisuuFromServiceCode(this.PHALGO_STRUCT(), rec);
            // A nonzero result means the lookup succeeded. id_sum is then returned even when it is
            // zero; only a positive sum marks the points as calculated.
            if (retVal != 0)
            {
                int sumH41 = (int)this.hoken[rec].id_sum;
                if (sumH41 > 0)
                {
                    this.hoken[rec].status.tensuu_ga_keisansareta = 1u;
                }
                return sumH41;
            }
            else
            {
                // Reports a missing code only outside Hoken7Mode or when SBL_ErrOutKaigoSc is 1,
                // and never for rows whose id_hogai is 1. Hoken7Mode reports it as a warning;
                // other modes report it as an error with a "GETU7:500" prefix.
                if (!HokenDefined.Hoken7Mode || (SBLBaseHP_HKS201804.GS201804.SBL_ErrOutKaigoSc == 1))
                {
                    if (hoken[rec].id_hogai != 1)
                    {
                        var tmp = string.Format("サービスコード:{0} がkaigosc.dbfに登録されていません。点数が正しくない恐れがあります。", getStrDencd((int)hoken[rec].ku_dencd));
                        if (HokenDefined.Hoken7Mode)
                        {
                            this.OUT_WARNINGMSG(tmp);
                        }
                        else
                        {
                            this.OUT_ERRMSG("GETU7:500 " + tmp);
                        }
                    }
                }
                // When the lookup fails, the caller's own unit count is kept.
                return orgten;
            }
        }
    }
}
