/*
 * Computes the total points for the six inpatient logics 4541 to 4546 on a single running total,
 * kin. Starting from the master points, the method subtracts items found on the same prescription,
 * applies reductions, applies a multiplier on the HOKEN_HOUBETSU_isRousai branch, adds or deducts
 * day-band amounts chosen by maxN and may substitute a replacement value, then records the total
 * with SANTEI. Logics 4541–4543 and 4544–4546 differ in their day-band amounts and in the nyusyo
 * constant. maxTen carries the reference value for the reduction and cm_Gaihaku helpers.
 * Conditions use HOKEN_IF/HOKEN_ELSE/HOKEN_END_IF calls that must nest and balance, and the last
 * block wraps every add-on helper call.
 */
using SailBoatLib;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using System.Data.SqlClient;
using System.Data.SqlTypes;
using System.Data.Common;
using System.Data.OleDb;

namespace SBLogic
{
    /// <summary>
    /// 入院時食事療養費Ⅰ、特定入院基本料加算１
    /// </summary>
    [ClassInterface(ClassInterfaceType.None)]
    [AutomationProxy(false)]
    public class SBL4541HP_HKS202406 : SBLBase.SBLBaseHP_HKS202406, SBLBase.ISBLogicHP
    {
        /// <summary>
        /// 特定入院基本料加算１
        /// R1.10以降も期間内
        /// </summary>
        private static int NCODE_TOKUTEI_IPPAN_KIKAN = 241;

        // 自分のロジック
        private string[] MyLogic = new string[]{ 
													 "0-4541",
													 "0-4542",
													 "0-4543",
													 "0-4544",
													 "0-4545",
													 "0-4546"
													 };
        // 過去日読み
        private string[] MyReadPast = new string[]{ 
													 };

        // 世代
        private short MySBPhase = SBLBase.HokenDefined.SBPHASE_DEFAULT;

        public SBL4541HP_HKS202406()
        {
        }

        public override uint[] GetLogicsHP()
        {
            return base.ParseMyLogic(MyLogic);
        }
        public override string[] ReadPast()
        {
            return MyReadPast;
        }
        public override void Init(object[] oVT)
        {
            base.Init(oVT);
        }

        // 終了日
        public override long ENDDATE()
        {
            return base.ENDDATE();
        }

        public override short SBPhase()
        {
            return this.MySBPhase;
        }
        public override void CalcHP(int AlgoHandle, int AlgoRec, int Algologic, int Algo_Hoken_if_buf)
        {
            base.CalcHP(AlgoHandle, AlgoRec, Algologic, Algo_Hoken_if_buf);
        }

        protected override void CalcHP_Core()
        {
            // maxN, days_m and days_d are filled by COUNT_NYUIN_KIKAN_NISUU; maxN selects the day
            // bands, and days_m with days_d decide the month test for item 244.
            int maxN = 0;
            int nyusyo = 0;
            int sokinKasan = 0;
            int loc2 = 0;
            int kin = 0;
            string buf = "";
            // maxTen is handed to the reduction, over-180-day and cm_Gaihaku helpers. It starts at
            // the master points and follows kin only where kin is copied into it below, while kin
            // is adjusted in place by every step.
            int maxTen = 0;
            int days_m = 0;
            int days_d = 0;
            int loc = 0;
            // Set when the record qualifies for the replacement value at code 1478; read again
            // when the SEQ3 strings and codes are set.
            bool b41CodeF = false;

            sokinKasan = HokenDefined.BYOINNYUIN_KASAN;

            // Maps each pair of logics to the nyusyo constant later passed to
            // cm_ShinseiJi_NyuuJi_Kasan and cm_KangoHojyo_Kasan; for any other logic nyusyo stays
            // 0.
            switch (logic)
            {
                case 4541:
                case 4544:
                    nyusyo = HokenDefined.NYUINKIHONRYO_1;
                    break;
                case 4542:
                case 4545:
                    nyusyo = HokenDefined.NYUINKIHONRYO_2;
                    break;
                case 4543:
                case 4546:
                    nyusyo = HokenDefined.NYUINKIHONRYO_3;
                    break;
            }
            SET_NUM(ref kin, MASTER_TEN(rec));
            SET_NUM(ref maxTen, kin);

            // Within the range up to H1804_START_DATE, an item 5376 on the same prescription has
            // its master points subtracted and is computed itself. If only 7116 exists,
            // TEN_INNNAIKANSENBOUSHI_MIJITSUSHI_GENZSAN is subtracted instead, and ADD_LOGIC for
            // 7116 follows in either case. Item 5377 is handled like 5376.
            HOKEN_IF(CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), 0, HokenDefined.H1804_START_DATE));
            loc = LOCATE_LC(HokenDefined.R_1SHOHOU, 5376);
            HOKEN_IF(HOKEN_EXIST(CHECK_LC(HokenDefined.R_1REC, 7116)) || HOKEN_EXIST(loc));
            HOKEN_IF(HOKEN_EXIST(loc));
            SUB(ref kin, MASTER_TEN(loc));
            SANTEI_LOC(5376, loc, 0, 1);
            HOKEN_ELSE();
            SUB(ref kin, HokenDefined.TEN_INNNAIKANSENBOUSHI_MIJITSUSHI_GENZSAN);
            HOKEN_END_IF();
            ADD_LOGIC(ref kin, 0, 7116);
            HOKEN_END_IF();
            loc = LOCATE_LC(HokenDefined.R_1SHOHOU, 5377);
            HOKEN_IF(HOKEN_EXIST(loc));
            SUB(ref kin, MASTER_TEN(loc));
            SANTEI_LOC(5377, loc, 0, 1);
            HOKEN_END_IF();
            HOKEN_END_IF();

            SBL_NYUIN_GENGAKU(rec, ref kin);
            // After SBL_NYUIN_GENGAKU, maxTen follows the reduced kin only when SBL_NYUIN_GAIHAKU
            // is 1; for example, kin 1000 reduced to 850 makes maxTen 850.
            HOKEN_IF(HokenDefined.GS.SBL_NYUIN_GAIHAKU == 1 && kin != maxTen);
            SET_NUM(ref maxTen, kin);
            HOKEN_END_IF();

            cm_H14NyuinGensan(rec, ref kin);

            // pHGensan snapshots kin so that a change by either reduction can be detected; the
            // plain if below copies the reduced value into maxTen, so 1000 lowered to 970 gives
            // maxTen 970.
            int pHGensan = kin;
            H22_KIHON_NYUUIN_GENSAN(rec, HO_FLAG(), ref kin, maxTen);	// 入院基本料減算　病棟薬剤業務実施加算算定施設
            H30_NYUUIN_GENSAN(rec, HO_FLAG(), ref kin, maxTen);		// 入院基本料減算　医療安全対策加算実施施設
            if (pHGensan != kin)
            {
                maxTen = kin;
            }
            HOKEN_IF(CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), HokenDefined.H2404_START_DATE, HokenDefined.KEISAN_END_DATE));
            bool jiKangenF, yobiKangenF;
            // Both flags are out parameters, so they are assigned whenever this line runs,
            // whatever the surrounding HOKEN_IF; they later decide the lines appended to buf.
            SBL_H24_NYUIN_GENGAKU(rec, ref kin, logic, out jiKangenF, out yobiKangenF);
            HOKEN_IF(jiKangenF && !HokenDefined.Hoken7Mode);
            SBL_KASAN_AND_SETLOC(HokenDefined.CM_KASAN, 283, 0, ref loc, ref rec);
            HOKEN_END_IF();
            HOKEN_IF(yobiKangenF && !HokenDefined.Hoken7Mode);
            SBL_KASAN_AND_SETLOC(HokenDefined.CM_KASAN, 284, 0, ref loc, ref rec);
            HOKEN_END_IF();
            HOKEN_END_IF();

            // Within the range up to H1804_START_DATE, item 5378 is subtracted and computed, and
            // SETDENCD_LOC(rec, 2) runs only when GETDENCD_LOC(rec, 2) is non-zero.
            HOKEN_IF(CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), 0, HokenDefined.H1804_START_DATE));
            loc = LOCATE_LC(HokenDefined.R_1SHOHOU, 5378);
            HOKEN_IF(HOKEN_EXIST(loc));
            SUB(ref kin, MASTER_TEN(loc));
            SANTEI_LOC(5378, loc, 0, 1);
            HOKEN_IF(GETDENCD_LOC(rec, 2) != 0);
            SETDENCD_LOC(rec, 2);
            HOKEN_END_IF();
            HOKEN_END_IF();
            HOKEN_END_IF();

            COUNT_NYUIN_KIKAN_NISUU(out days_m, out days_d, out maxN);

            // b41CodeF needs one of the two record checks and maxN above 90, so 91 days qualifies
            // and 90 does not.
            HOKEN_IF((ROUJIN_HOKEN_REC(rec)
                || SEIHO_AGE70OVER_REC(rec))
                && maxN > 90);
            SET_NUM(ref b41CodeF, true);
            HOKEN_END_IF();

            // If item 18290 is present, kin is stored unchanged in hoken[rec].id_12. Otherwise kin
            // is scaled by 1.30 up to 14 days and by 1.01 beyond, so 1000 at 10 days passes 1300.0
            // to R4SHA5NYU. The day-band amounts are added later and are not scaled.
            HOKEN_IF(HOKEN_HOUBETSU_isRousai(rec));
            HOKEN_IF(HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec,
                    18290, 8,
                    0, 0, 0, 0, 0, 0, 0, 0, 0)));
            // HOKEN_IF is an ordinary call that cannot skip statements, so this plain assignment
            // is guarded by HO_FLAG() itself.
            if (HO_FLAG())
            {
                hoken[rec].id_12 = kin;
            }
            HOKEN_ELSE();
            HOKEN_IF(maxN <= 14);
            SET_NUM(ref kin, R4SHA5NYU(kin * 1.30));
            KasanRousaiCode(ref rec, HokenDefined.CM_KASAN, HokenDefined.NCODE_KASAN_ROUSAI_NYUIN13, logic);
            HOKEN_ELSE();
            SET_NUM(ref kin, R4SHA5NYU(kin * 1.01));
            KasanRousaiCode(ref rec, HokenDefined.CM_KASAN, HokenDefined.NCODE_KASAN_ROUSAI_NYUIN101, logic);
            HOKEN_END_IF();
            HOKEN_END_IF();
            HOKEN_END_IF();

            // Within the range up to H1804_START_DATE, logics 4541–4543 add 512 up to 14 days, add
            // 207 for 15–30 days, add nothing for 31–179 days (the empty HOKEN_ELSE_IF) and
            // subtract 50 from 180 days; 4544–4546 use 372, 167, nothing and 30. Each band adds
            // its comment code when GETDENCD_CODE is non-zero and sets the buf label.
            HOKEN_IF(CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), 0, HokenDefined.H1804_START_DATE));
            HOKEN_IF(4541 <= logic && logic <= 4543); // 4541, 4542, 4543
            HOKEN_IF(maxN <= 14);
            ADD(ref kin, 512);
            HOKEN_IF(GETDENCD_CODE(HokenDefined.CM_KASAN, HokenDefined.CM_NYUIN_KIKAN_T_IPPAN1_14DAYS, 0) != 0);
            KASAN_AND_SETLOC(HokenDefined.CM_KASAN, HokenDefined.CM_NYUIN_KIKAN_T_IPPAN1_14DAYS, 0, ref loc);
            // rec is refreshed from REC() after KASAN_AND_SETLOC only when HO_FLAG() is set.
            if (HO_FLAG())
            {
                rec = REC();
            }
            HOKEN_END_IF();
            SET_NUM(ref buf, "14日以内");
            HOKEN_ELSE_IF(maxN <= 30);
            ADD(ref kin, 207);
            HOKEN_IF(GETDENCD_CODE(HokenDefined.CM_KASAN, HokenDefined.CM_NYUIN_KIKAN_T_IPPAN1_30DAYS, 0) != 0);
            KASAN_AND_SETLOC(HokenDefined.CM_KASAN, HokenDefined.CM_NYUIN_KIKAN_T_IPPAN1_30DAYS, 0, ref loc);
            if (HO_FLAG())
            {
                rec = REC();
            }
            HOKEN_END_IF();
            SET_NUM(ref buf, "15日以上30日以内");
            HOKEN_ELSE_IF(maxN < 180);
            HOKEN_ELSE();
            SUB(ref kin, 50);
            HOKEN_IF(GETDENCD_CODE(HokenDefined.CM_KASAN, HokenDefined.CM_NYUIN_KIKAN_T_IPPAN1_OVER180DAYS, 0) != 0);
            KASAN_AND_SETLOC(HokenDefined.CM_KASAN, HokenDefined.CM_NYUIN_KIKAN_T_IPPAN1_OVER180DAYS, 0, ref loc);
            if (HO_FLAG())
            {
                rec = REC();
            }
            HOKEN_END_IF();
            SET_NUM(ref buf, "180日以上");
            HOKEN_END_IF();
            HOKEN_ELSE();
            HOKEN_IF(maxN <= 14);
            ADD(ref kin, 372);
            HOKEN_IF(GETDENCD_CODE(HokenDefined.CM_KASAN, HokenDefined.CM_NYUIN_KIKAN_T_IPPAN2_14DAYS, 0) != 0);
            KASAN_AND_SETLOC(HokenDefined.CM_KASAN, HokenDefined.CM_NYUIN_KIKAN_T_IPPAN2_14DAYS, 0, ref loc);
            if (HO_FLAG())
            {
                rec = REC();
            }
            HOKEN_END_IF();
            SET_NUM(ref buf, "14日以内");
            HOKEN_ELSE_IF(maxN <= 30);
            ADD(ref kin, 167);
            HOKEN_IF(GETDENCD_CODE(HokenDefined.CM_KASAN, HokenDefined.CM_NYUIN_KIKAN_T_IPPAN2_30DAYS, 0) != 0);
            KASAN_AND_SETLOC(HokenDefined.CM_KASAN, HokenDefined.CM_NYUIN_KIKAN_T_IPPAN2_30DAYS, 0, ref loc);
            if (HO_FLAG())
            {
                rec = REC();
            }
            HOKEN_END_IF();
            SET_NUM(ref buf, "15日以上30日以内");
            HOKEN_ELSE_IF(maxN < 180);
            HOKEN_ELSE();
            SUB(ref kin, 30);
            HOKEN_IF(GETDENCD_CODE(HokenDefined.CM_KASAN, HokenDefined.CM_NYUIN_KIKAN_T_IPPAN2_OVER180DAYS, 0) != 0);
            KASAN_AND_SETLOC(HokenDefined.CM_KASAN, HokenDefined.CM_NYUIN_KIKAN_T_IPPAN2_OVER180DAYS, 0, ref loc);
            if (HO_FLAG())
            {
                rec = REC();
            }
            HOKEN_END_IF();
            SET_NUM(ref buf, "180日以上");
            HOKEN_END_IF();
            HOKEN_END_IF();
            // Outside that range, stays up to 14 days add code 241's amount from GETTEN_CODE from
            // H2604_START_DATE, add 712 in the H2004–H2604 range and add 652 otherwise. Stays of
            // 15–30 days add 207 or code 241's second amount, and longer stays add nothing. Both
            // bands record code 241, the 15–30 band with SEQ 1 and DENCD 1 instead of DENCD 0.
            HOKEN_ELSE();
            // 特定入院料　期間内
            HOKEN_IF(maxN <= 14); //１４日以内
            HOKEN_IF(CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), HokenDefined.H2604_START_DATE, HokenDefined.KEISAN_END_DATE));
            ADD(ref kin, GETTEN_CODE(HokenDefined.CM_KASAN,
                NCODE_TOKUTEI_IPPAN_KIKAN, 0, 712d));
            HOKEN_ELSE_IF(CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), HokenDefined.H2004_START_DATE, HokenDefined.H2604_START_DATE));
            ADD(ref kin, 712);
            HOKEN_ELSE();
            ADD(ref kin, 652);
            HOKEN_END_IF();
            SET_NUM(ref buf, "14日以内");
            SBL_KASAN_AND_SETLOC(HokenDefined.CM_KASAN, NCODE_TOKUTEI_IPPAN_KIKAN, 0, ref loc, ref rec);
            SETDENCD_LOC(loc, 0);
            HOKEN_ELSE_IF(maxN <= 30); //１５日以上３０日
            HOKEN_IF(CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), HokenDefined.H2604_START_DATE, HokenDefined.KEISAN_END_DATE));
            ADD(ref kin, GETTEN_CODE(HokenDefined.CM_KASAN,
                NCODE_TOKUTEI_IPPAN_KIKAN, 1, 207d));
            HOKEN_ELSE();
            ADD(ref kin, 207);
            HOKEN_END_IF();
            SET_NUM(ref buf, "15日以上30日以内");
            SBL_KASAN_AND_SETLOC(HokenDefined.CM_KASAN, NCODE_TOKUTEI_IPPAN_KIKAN, 0, ref loc, ref rec);
            SET_HOKEN_SEQ(loc, 1);
            SETDENCD_LOC(loc, 1);
            HOKEN_END_IF();
            HOKEN_END_IF();

            // These ifs sit outside any HOKEN block and depend only on the two out flags; each
            // appended line starts with CR LF, so buf becomes a multi-line label.
            if (jiKangenF)
            {
                buf = buf + "\r\n特定時間入退院減算";
            }
            if (yobiKangenF)
            {
                buf = buf + "\r\n特定曜日入退院減算";
            }

            // kin and rec are both passed by reference here, so the earlier total is read and
            // adjusted by this call.
            cm_H14_Over180DaysNyuinGengaku(ref rec, logic, HO_FLAG(), ref kin, maxTen);

            // loc is reused: the 5472 lookup only gates the block, after which loc holds the 5378
            // lookup that chooses DENCD 6 or 4 for rec.
            HOKEN_IF(CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), 20021001L, (long)HokenDefined.KEISAN_END_DATE));
            loc = LOCATE_LC(HokenDefined.R_1SHOHOU, 5472);
            HOKEN_IF(HOKEN_EXIST(loc));
            loc = LOCATE_LC(HokenDefined.R_1SHOHOU, 5378);
            HOKEN_IF(HOKEN_EXIST(loc));
            HOKEN_IF(GETDENCD_LOC(rec, 6) != 0);
            SETDENCD_LOC(rec, 6);
            HOKEN_END_IF();
            HOKEN_ELSE();
            HOKEN_IF(GETDENCD_LOC(rec, 4) != 0);
            SETDENCD_LOC(rec, 4);
            HOKEN_END_IF();
            HOKEN_END_IF();
            HOKEN_END_IF();
            HOKEN_END_IF();

            loc = SBL_SEARCH_1_BY_LC(rec, 5930, 6,
                                0, 0, 0, 0, 0, 0, 0, 0, 0);
            loc2 = SBL_SEARCH_1_BY_CODE(rec, HokenDefined.ID_SUUJI_SHUSHOKU,
                                        1, -1, 6, 0, 0, 0, 0, 0, 0, 0, 0, 0);
            bool kanjaKyuriF = false;
            // kanjaKyuriF is computed as plain C# on every call. From H2604_START_DATE it holds
            // when CHECK_KIKANNAI with R_1MONTH on comment loc2 is non-zero, or, with no loc2,
            // when days_m is under 1 or exactly 1 with days_d 0. Outside that range the limit is
            // three months, so days_m 1 with days_d 0 qualifies, and days_m 1 with days_d 3
            // qualifies only under the three-month rule.
            if (CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), HokenDefined.H2604_START_DATE, HokenDefined.KEISAN_END_DATE))
            {
                if ((HOKEN_EXIST(loc2) && CHECK_KIKANNAI(HokenDefined.R_1MONTH, loc2) != 0)
                    || (HOKEN_NOT_EXIST(loc2) && (days_m < 1 || (days_m == 1 && (days_d == 0)))))
                {
                    kanjaKyuriF = true;
                }
            }
            else if ((HOKEN_EXIST(loc2) && CHECK_KIKANNAI(HokenDefined.R_3MONTH, loc2) != 0)
                    || (HOKEN_NOT_EXIST(loc2) && (days_m < 3 || (days_m == 3 && (days_d == 0)))))
            {
                kanjaKyuriF = true;
            }
            // Item 244's amount is added only when item 5930 was found and kanjaKyuriF holds; loc2
            // is overwritten by the setloc call.
            HOKEN_IF(HOKEN_EXIST(loc));
            HOKEN_IF(kanjaKyuriF);
            ADD(ref kin, GETTEN_CODE(HokenDefined.CM_KASAN, 244, 0, 100d));
            SBL_KASAN_AND_SETLOC(HokenDefined.CM_KASAN, 244, 0, ref loc2, ref rec);
            HOKEN_END_IF();
            HOKEN_END_IF();
            // 併算定できない
            HOKEN_IF(CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), HokenDefined.H1804_START_DATE, HokenDefined.H2604_START_DATE)
                    && b41CodeF);
            // In this range with b41CodeF set, SET_NUM replaces the whole total with code 1478's
            // amount, discarding every addition above.
            SET_NUM(ref kin, GETTEN_CODE(113, 1478, 0, 928d));
            SETDENCD_CODE(rec, 113, 1478, 6);
            HOKEN_END_IF();
            // kin is not read again after this call, so every change to the total must come before
            // it.
            SANTEI(kin);

            cm_AppendNyuinKikanStrToKoumokuMei(rec, buf);
            loc = SBL_SEARCH_1_BY_LC(rec, 6326, 5, 0, 0, 0, 0, 0, 0, 0, 0, 0);//兼任配置時
            loc2 = SBL_SEARCH_1_BY_LC(rec, 6327, 5, 0, 0, 0, 0, 0, 0, 0, 0, 0);//専任配置時

            //2024/04対応
            HOKEN_IF(CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), HokenDefined.H2404_START_DATE, HokenDefined.H2604_START_DATE));
            // In this range, logic 4541 with 6326 writes buf to SEQ3 slot 22 when 6327 is also
            // found and to slot 20 otherwise. Without that pair, 6327 alone writes slot 21 and,
            // with b41CodeF set, sets DENCD 21 on code 1478.
            HOKEN_IF(HOKEN_EXIST(loc) && logic == 4541);
            HOKEN_IF(HOKEN_EXIST(loc2));
            SET_HOKEN_SEQ3_STR(rec, 22, buf);
            HOKEN_ELSE();
            SET_HOKEN_SEQ3_STR(rec, 20, buf);
            HOKEN_END_IF();
            HOKEN_ELSE_IF(HOKEN_EXIST(loc2));
            SET_HOKEN_SEQ3_STR(rec, 21, buf);
            HOKEN_IF(b41CodeF);
            SETDENCD_CODE(rec, 113, 1478, 21);
            HOKEN_END_IF();
            HOKEN_END_IF();
            HOKEN_END_IF();

            // cm_Gaihaku always runs as a call; the block it opens is closed by the method's last
            // HOKEN_END_IF, so item 18024 and every add-on helper below sit inside it.
            HOKEN_IF(!cm_Gaihaku(rec, logic, HO_FLAG(), maxTen, HokenDefined.TRUE));

            loc = SBL_SEARCH_1_BY_LC(rec, 18024, 6, 0, 0, 0, 0, 0, 0, 0, 0, 0);
            loc2 = SBL_SEARCH_1_BY_LC(rec, 6276, 5, 0, 0, 0, 0, 0, 0, 0, 0, 0);//入院基本料外泊の繰り返し算定制限不適用ロジック

            // Item 18024 is computed with DENCD 2 only when 6276 is also found and the date falls
            // before H2404_START_DATE; otherwise it is marked HO_MUKOU.
            HOKEN_IF(HOKEN_EXIST(loc));
            HOKEN_IF(HOKEN_EXIST(loc2) && CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), 0, HokenDefined.H2404_START_DATE));
            SBL_SANTEI(loc, rec, 18024, MASTER_TEN(loc), 1);
            SETDENCD_LOC(loc, 2);
            HOKEN_ELSE();
            SBL_JYOUTAI_KETUSTEI(loc, 18024, HokenDefined.HO_MUKOU);
            HOKEN_END_IF();
            HOKEN_END_IF();

            // 以下 加算計算
            HOKEN_IF(CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), 0, HokenDefined.H2004_START_DATE)); // 2020/03/31まで算定可
            cm_NyuinJiIgakuKanri_Kasan(rec, logic, HO_FLAG());
            HOKEN_END_IF(); // ～20200401

            // Each add-on helper gets rec, logic and the current HO_FLAG(); the only other values
            // passed are sokinKasan, nyusyo and b71KasanF.
            cm_ShoukaiGairai_Kasan(rec, logic, HO_FLAG());
            cm_KyuseiKiByouin_Kasan(rec, logic, HO_FLAG());
            cm_KyuseiKiTokuteiByouin_Kasan(rec, logic, HO_FLAG());
            cm_KinkyuIryouKanri_Kasan(rec, logic, HO_FLAG());
            cm_ZaitakuKanjyaOukyu_Kasan(rec, logic, HO_FLAG());
            cm_ShinRyouroku_Kasan(rec, logic, HO_FLAG());
            cm_NyuYouji_Youji_Kasan(rec, logic, HO_FLAG(), sokinKasan);
            cm_ShinseiJi_NyuuJi_Kasan(rec, logic, HO_FLAG(), nyusyo);
            cm_NanByou_NiruiKansen_Kasan(rec, logic, HO_FLAG());
            // b71KasanF stays true before H2204_START_DATE and becomes false from it, and it is
            // read only by cm_ChouJyuushou_JyunChouJyushou_Kasan.
            bool b71KasanF = true;
            HOKEN_IF(CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), HokenDefined.H2204_START_DATE, HokenDefined.KEISAN_END_DATE));
            SET_NUM(ref b71KasanF, false);
            HOKEN_END_IF();
            cm_ChouJyuushou_JyunChouJyushou_Kasan(rec, logic, HO_FLAG(), b71KasanF);

            cm_KangoHojyo_Kasan(rec, logic, HO_FLAG(), nyusyo);

            HOKEN_IF(CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), 0, HokenDefined.H1804_START_DATE));
            YAKAN_KINMU_KANGO(rec, (int)logic);
            HOKEN_END_IF(); // ～20180401

            // 地域加算
            cm_Chiiki_Kasan(rec, logic, HO_FLAG());
            // 療養環境加算の処理
            cm_RyouyouKankyo_Kasan(rec, logic, HO_FLAG());

            cm_HIVKansenSha_Kasan(rec, logic, HO_FLAG());
            cm_JyuuShouSha_Kasan(rec, logic, HO_FLAG());
            cm_MukinChiryouShitsu_Kasan(rec, logic, HO_FLAG());
            cm_HouShaSenChiryouByoushitsu_Kasan(rec, logic, HO_FLAG());

            HOKEN_IF(CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), 0, HokenDefined.H2204_START_DATE)); // 2022/03/31まで算定可
            cm_ShinseijiNyuinIryouKanri_Kasan(rec, logic, HO_FLAG());
            HOKEN_END_IF();

            cm_ShouniRyouyouKankyoTokubetu_Kasan(rec, logic, HO_FLAG());
            cm_KanwakeaShinryou_Kasan(rec, logic, HO_FLAG());
            cm_RinShouKenshuu_Kasan(rec, logic, HO_FLAG());
            cm_Ritou_Kasan(rec, logic, HO_FLAG());
            cm_GanShinryoRenkeiKyotenByoin_kasan(rec, logic, HO_FLAG());
            cm_EiyouKanriJisshi_kasan(rec, logic, HO_FLAG());
            cm_IryouAnzzenTaisakuJisshi_kasan(rec, logic, HO_FLAG());
            cm_JyokusouKanjaKanri_kasan(rec, logic, HO_FLAG());
            cm_JyokusouHiRiskKanjaCare_kasan(rec, logic, HO_FLAG());
            cm_HiRiskBunbenKanri_kasan(rec, logic, HO_FLAG());
            cm_ChouKyuseikiNousocchuu_Kasan(rec, logic, HO_FLAG());
            cm_NinsanpuKinkyuHansoNyuin_Kasan(rec, logic, HO_FLAG());
            cm_NiruiKansenshouKanjaRyouyou_Kasan(rec, logic, HO_FLAG());
            cm_HiRiskNihshinKanri_Kasan(rec, logic, HO_FLAG());

            // 2022/03/31まで算定可
            HOKEN_IF(CHECK_KEISAN_HANNI(GET_KEISAN_DATE(), 0L, (long)HokenDefined.H2204_START_DATE));
            cm_KoukiGairaiKinkyuNyuinShinryo_Kasan(rec, logic, HO_FLAG());
            cm_KoukiTaiinChousei_Kasan(rec, logic, HO_FLAG());
            HOKEN_END_IF(); // ～20220401
            cm_KoukiSougouHyouka_Kasan(rec, logic, HO_FLAG());
            cm_KyuseikiKangoHojyo_Kasan(rec, logic, HO_FLAG());
            cm_EiyouSupportTeam_Kasan(rec, logic, HO_FLAG());
            cm_KyukyuHansouShoukai_Kasan(rec, logic, HO_FLAG());
            cm_KokyuuCareTeam_Kasan(rec, logic, HO_FLAG());
            cm_KyoudoKoudouShougai_Kasan(rec, logic, HO_FLAG());
            cm_JyuudoAlcholIzonshou_Kasan(rec, logic, HO_FLAG());
            cm_SesshokuShougai_Kasan(rec, logic, HO_FLAG());
            cm_KyuseikiTaiinChousei_Kasan(rec, logic, HO_FLAG());
            cm_KouhatsuShiyouTaisei_Kasan202304(rec, logic, HO_FLAG());

            HOKEN_END_IF();
        }
    }
}
