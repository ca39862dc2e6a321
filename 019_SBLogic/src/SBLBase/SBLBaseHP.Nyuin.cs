/*
 * Inpatient bonuses and reductions are driven by marker rows of group CM_KASAN that sit on the
 * same visit as loc. OnVisit finds such a row by code, and two workers act on it: NyuinKasan
 * prices the marker row at its own master points, and NyuinGensan scales a caller's point value by
 * the marker's master points read as a percent. The public cm_ and upper-case methods are thin
 * wrappers that each bind one NyuinCode constant to one of these workers. Both workers do nothing
 * unless the caller's flag and hoFlag are set. Beside them, cm_Gaihaku bills the overnight-leave
 * fee, cm_H14_Over180DaysNyuinGengaku uses the stay length from COUNT_NYUIN_KIKAN_NISUU, and
 * KAIGO_GENZAN rewrites a row's id_sum in place.
 */
using System;
using System.Collections.Generic;
using SailBoatLib;

namespace SBLBase
{
    /// <summary>
    /// Inpatient helpers of SBLBaseHP. A ward's bonuses and reductions are rows (CM_KASAN, code) on the stay that
    /// the ward's notifications put there (entered on the visit): a bonus helper prices the bonus rows of its code
    /// on loc's visit (master points, once a day); a reduction helper, when the visit carries its marker row,
    /// keeps the marker's master points in percent of the fee (70 keeps 70%).
    /// </summary>
    public abstract partial class SBLBaseHP
    {
        /// <summary>Codes under CM_KASAN of the inpatient bonuses, markers and reductions.</summary>
        public static class NyuinCode
        {
            /// <summary>
            /// Bonus and marker codes 200 to 260, one per bonus, with Gaihaku (200) as the leave
            /// marker. OnVisit matches on ncode alone within CM_KASAN, so each value here must stay
            /// distinct from every other code in this class, reductions included.
            /// </summary>
            public const int Gaihaku = 200, ChiikiIryouSienByouin = 201, Chiiki = 202, ChouJyuushou = 203, ChouKyuseikiNousocchuu = 204,
                EiyouKanriJisshi = 205, EiyouSupportTeam = 206, GanShinryoRenkeiKyotenByoin = 207, HIVKansenSha = 208,
                HiRiskBunbenKanri = 209, HiRiskNihshinKanri = 210, HiTeikeiKouSeisinByouYaku = 211, HouShaSenChiryouByoushitsu = 212,
                IryouAnzzenTaisakuJisshi = 213, IshiJimuSagyouHojoTaisei = 214, JidouShisyunkiSeisinka = 215, JyokusouHiRiskKanjaCare = 216,
                JyokusouKanjaKanri = 217, JyuuShouSha = 218, JyuudoAlcholIzonshou = 219, KangoHaichi = 220, KangoHojyo = 221,
                KanwakeaShinryou = 222, KinkyuIryouKanri = 223, KokyuuCareTeam = 224, KouhatsuShiyouTaisei = 225,
                KoukiGairaiKinkyuNyuinShinryo = 226, KoukiSougouHyouka = 227, KoukiTaiinChousei = 228, KyoudoKoudouShougai = 229,
                KyukyuHansouShoukai = 230, KyukyuHansouUkeire = 231, KyuseiKiByouin = 232, KyuseiKiTokuteiByouin = 233,
                KyuseikiKangoHojyo = 234, KyuseikiTaiinChousei = 235, MukinChiryouShitsu = 236, NanByou_NiruiKansen = 237,
                NinsanpuKinkyuHansoNyuin = 238, NiruiKansenshouKanjaRyouyou = 239, NyuYouji_Youji = 240, NyuinJiIgakuKanri = 241,
                RinShouKenshuu = 242, Ritou = 243, RyouyouKankyo = 244, SeiShinByoutouNyuin = 245, SeiShinKaKakuri = 246,
                SeiShinKaOukyu = 247, SeiShinKaSoChi = 248, SeishinkaChiikiIkouJisshi = 249, SeishinkaShintaiGappeishouKanri1 = 250,
                SeishinkaShintaiGappeishouKanri2 = 251, SesshokuShougai = 252, ShinRyouroku = 253, ShinseiJi_NyuuJi = 254,
                ShinseijiNyuinIryouKanri = 255, ShoukaiGairai = 256, ShouniRyouyouKankyoTokubetu = 257, TokushuShittukan = 258,
                ZaitakuKanjyaOukyu = 259, YakanKinmuKango = 260;
            /// <summary>
            /// Reduction marker codes 300 to 309. Their rows' master points act as the percent
            /// kept, so a marker whose master is 80 keeps 80% of the fee.
            /// </summary>
            public const int GensanH14Tokutei = 300, GensanH14TokuteiRyouTou = 301, GensanH14 = 302, GensanH22Kihon = 303,
                GensanH26Yakin = 304, GensanH30 = 305, Gengaku = 306, Gensan2018Tokuteibi = 307, GengakuH24 = 308, KaigoGenzan = 309;
        }

        /// <summary>
        /// The first row in row order on loc's visit whose group is CM_KASAN and whose code is
        /// ncode, or NOT_EXIST.
        /// </summary>
        private int OnVisit(int loc, int ncode)
        {
            // A negative loc is turned away here, before hoken[loc] is read in the loop.
            if (loc < 0) return NOT_EXIST;
            // All rows are scanned, not only those after loc. Any row with the same comeh_no
            // counts, whatever order it belongs to, so the first match on the visit wins.
            for (int i = 0; i < Range; i++)
                if (hoken[i].comeh_no == hoken[loc].comeh_no && hoken[i].id3 == CM_KASAN && hoken[i].ncode == ncode) return i;
            return NOT_EXIST;
        }

        /// <summary>Prices the bonus rows of the code on loc's visit (once a day) when flag.</summary>
        private void NyuinKasan(int loc, bool flag, int ncode)
        {
            // flag carries the caller's own condition for the bonus. With either flag or hoFlag
            // false, nothing is billed.
            if (!flag || !hoFlag) return;
            int k = OnVisit(loc, ncode);
            // Without a marker row on the visit there is nothing to price.
            if (k < 0) return;
            // The row billed is the marker row k, not loc, and its price is k's own master points.
            SBL_SANTEI_CK(k, 4, 0, 0, 0, 0, 1, logic, hoken[k].MASTER_TEN_D());
        }

        /// <summary>ten reduced to the percent of the marker of the code on loc's visit (unchanged without one).</summary>
        private void NyuinGensan(int loc, bool flag, ref int ten, int ncode)
        {
            // With flag or hoFlag false, ten is left as the caller passed it.
            if (!flag || !hoFlag) return;
            int k = OnVisit(loc, ncode);
            // No marker row on the visit leaves ten unchanged.
            if (k < 0) return;
            // Example: ten 333 with a marker whose master is 70 gives 333 * 70 / 100.0 = 233.1,
            // which R4SHA5NYU turns into the int written back. Dividing by 100.0 keeps the
            // fraction until that rounding.
            ten = R4SHA5NYU(ten * hoken[k].MASTER_TEN_D() / 100.0);
            // The flag goes on the marker row k, not on loc, and only when a reduction was
            // actually applied.
            hoken[k].status.tensuu_ga_keisansareta = 1;
        }

        /// <summary>
        /// Each wrapper passes only loc, flag and a fixed NyuinCode. lc and any extra argument do
        /// not reach NyuinKasan, so the code alone picks the row that is priced.
        /// </summary>
        public void cm_ChiikiIryouSienByouin_Kasan(int loc, uint lc, bool flag) { NyuinKasan(loc, flag, NyuinCode.ChiikiIryouSienByouin); }
        public void cm_Chiiki_Kasan(int loc, uint lc, bool flag) { NyuinKasan(loc, flag, NyuinCode.Chiiki); }
        /// <summary>
        /// junChou does not change the code, so both variants price the same ChouJyuushou row.
        /// </summary>
        public void cm_ChouJyuushou_JyunChouJyushou_Kasan(int loc, uint lc, bool flag, bool junChou = false) { NyuinKasan(loc, flag, NyuinCode.ChouJyuushou); }
        public void cm_ChouKyuseikiNousocchuu_Kasan(int loc, uint lc, bool flag) { NyuinKasan(loc, flag, NyuinCode.ChouKyuseikiNousocchuu); }
        public void cm_EiyouKanriJisshi_kasan(int loc, uint lc, bool flag) { NyuinKasan(loc, flag, NyuinCode.EiyouKanriJisshi); }
        public void cm_EiyouSupportTeam_Kasan(int loc, uint lc, bool flag) { NyuinKasan(loc, flag, NyuinCode.EiyouSupportTeam); }
        public void cm_GanShinryoRenkeiKyotenByoin_kasan(int loc, uint lc, bool flag) { NyuinKasan(loc, flag, NyuinCode.GanShinryoRenkeiKyotenByoin); }
        public void cm_HIVKansenSha_Kasan(int loc, uint lc, bool flag) { NyuinKasan(loc, flag, NyuinCode.HIVKansenSha); }
        public void cm_HiRiskBunbenKanri_kasan(int loc, uint lc, bool flag) { NyuinKasan(loc, flag, NyuinCode.HiRiskBunbenKanri); }
        public void cm_HiRiskNihshinKanri_Kasan(int loc, uint lc, bool flag) { NyuinKasan(loc, flag, NyuinCode.HiRiskNihshinKanri); }
        public void cm_HiTeikeiKouSeisinByouYaku_Kasan(int loc, uint lc, bool flag) { NyuinKasan(loc, flag, NyuinCode.HiTeikeiKouSeisinByouYaku); }
        public void cm_HouShaSenChiryouByoushitsu_Kasan(int loc, uint lc, bool flag) { NyuinKasan(loc, flag, NyuinCode.HouShaSenChiryouByoushitsu); }
        public void cm_IryouAnzzenTaisakuJisshi_kasan(int loc, uint lc, bool flag) { NyuinKasan(loc, flag, NyuinCode.IryouAnzzenTaisakuJisshi); }
        public void cm_IshiJimuSagyouHojoTaisei_Kasan(int loc, uint lc, bool flag) { NyuinKasan(loc, flag, NyuinCode.IshiJimuSagyouHojoTaisei); }
        public void cm_JidouShisyunkiSeisinka_Kasan(int loc, uint lc, bool flag) { NyuinKasan(loc, flag, NyuinCode.JidouShisyunkiSeisinka); }
        public void cm_JyokusouHiRiskKanjaCare_kasan(int loc, uint lc, bool flag) { NyuinKasan(loc, flag, NyuinCode.JyokusouHiRiskKanjaCare); }
        public void cm_JyokusouKanjaKanri_kasan(int loc, uint lc, bool flag) { NyuinKasan(loc, flag, NyuinCode.JyokusouKanjaKanri); }
        public void cm_JyuuShouSha_Kasan(int loc, uint lc, bool flag) { NyuinKasan(loc, flag, NyuinCode.JyuuShouSha); }
        public void cm_JyuudoAlcholIzonshou_Kasan(int loc, uint lc, bool flag) { NyuinKasan(loc, flag, NyuinCode.JyuudoAlcholIzonshou); }
        /// <summary>
        /// kind is not passed on, so every kind prices the same KangoHaichi row.
        /// </summary>
        public void cm_KangoHaichi_Kasan(int loc, uint lc, bool flag, int kind) { NyuinKasan(loc, flag, NyuinCode.KangoHaichi); }
        public void cm_KangoHojyo_Kasan(int loc, uint lc, bool flag, int kind) { NyuinKasan(loc, flag, NyuinCode.KangoHojyo); }
        public void cm_KanwakeaShinryou_Kasan(int loc, uint lc, bool flag) { NyuinKasan(loc, flag, NyuinCode.KanwakeaShinryou); }
        public void cm_KinkyuIryouKanri_Kasan(int loc, uint lc, bool flag) { NyuinKasan(loc, flag, NyuinCode.KinkyuIryouKanri); }
        public void cm_KokyuuCareTeam_Kasan(int loc, uint lc, bool flag) { NyuinKasan(loc, flag, NyuinCode.KokyuuCareTeam); }
        public void cm_KouhatsuShiyouTaisei_Kasan202304(int loc, uint lc, bool flag) { NyuinKasan(loc, flag, NyuinCode.KouhatsuShiyouTaisei); }
        public void cm_KoukiGairaiKinkyuNyuinShinryo_Kasan(int loc, uint lc, bool flag) { NyuinKasan(loc, flag, NyuinCode.KoukiGairaiKinkyuNyuinShinryo); }
        public void cm_KoukiSougouHyouka_Kasan(int loc, uint lc, bool flag) { NyuinKasan(loc, flag, NyuinCode.KoukiSougouHyouka); }
        public void cm_KoukiTaiinChousei_Kasan(int loc, uint lc, bool flag) { NyuinKasan(loc, flag, NyuinCode.KoukiTaiinChousei); }
        public void cm_KyoudoKoudouShougai_Kasan(int loc, uint lc, bool flag) { NyuinKasan(loc, flag, NyuinCode.KyoudoKoudouShougai); }
        public void cm_KyukyuHansouShoukai_Kasan(int loc, uint lc, bool flag) { NyuinKasan(loc, flag, NyuinCode.KyukyuHansouShoukai); }
        public void cm_KyukyuHansouUkeire_Kasan(int loc, uint lc, bool flag) { NyuinKasan(loc, flag, NyuinCode.KyukyuHansouUkeire); }
        public void cm_KyuseiKiByouin_Kasan(int loc, uint lc, bool flag) { NyuinKasan(loc, flag, NyuinCode.KyuseiKiByouin); }
        public void cm_KyuseiKiTokuteiByouin_Kasan(int loc, uint lc, bool flag) { NyuinKasan(loc, flag, NyuinCode.KyuseiKiTokuteiByouin); }
        public void cm_KyuseikiKangoHojyo_Kasan(int loc, uint lc, bool flag) { NyuinKasan(loc, flag, NyuinCode.KyuseikiKangoHojyo); }
        public void cm_KyuseikiTaiinChousei_Kasan(int loc, uint lc, bool flag) { NyuinKasan(loc, flag, NyuinCode.KyuseikiTaiinChousei); }
        public void cm_MukinChiryouShitsu_Kasan(int loc, uint lc, bool flag) { NyuinKasan(loc, flag, NyuinCode.MukinChiryouShitsu); }
        public void cm_NanByou_NiruiKansen_Kasan(int loc, uint lc, bool flag, int kind = 0) { NyuinKasan(loc, flag, NyuinCode.NanByou_NiruiKansen); }
        public void cm_NinsanpuKinkyuHansoNyuin_Kasan(int loc, uint lc, bool flag) { NyuinKasan(loc, flag, NyuinCode.NinsanpuKinkyuHansoNyuin); }
        public void cm_NiruiKansenshouKanjaRyouyou_Kasan(int loc, uint lc, bool flag) { NyuinKasan(loc, flag, NyuinCode.NiruiKansenshouKanjaRyouyou); }
        /// <summary>
        /// This uses the same code as the method above, so the two price the same row.
        /// </summary>
        public void cm_NiruiKansenshouKanjaRyouyou_Kasan_new(int loc, uint lc, bool flag) { NyuinKasan(loc, flag, NyuinCode.NiruiKansenshouKanjaRyouyou); }
        public void cm_NyuYouji_Youji_Kasan(int loc, uint lc, bool flag, int kind) { NyuinKasan(loc, flag, NyuinCode.NyuYouji_Youji); }
        public void cm_NyuinJiIgakuKanri_Kasan(int loc, uint lc, bool flag) { NyuinKasan(loc, flag, NyuinCode.NyuinJiIgakuKanri); }
        public void cm_RinShouKenshuu_Kasan(int loc, uint lc, bool flag) { NyuinKasan(loc, flag, NyuinCode.RinShouKenshuu); }
        public void cm_Ritou_Kasan(int loc, uint lc, bool flag) { NyuinKasan(loc, flag, NyuinCode.Ritou); }
        public void cm_RyouyouKankyo_Kasan(int loc, uint lc, bool flag) { NyuinKasan(loc, flag, NyuinCode.RyouyouKankyo); }
        public void cm_SeiShinByoutouNyuin_Kasan(int loc, uint lc, bool flag) { NyuinKasan(loc, flag, NyuinCode.SeiShinByoutouNyuin); }
        public void cm_SeiShinKaKakuri_Kasan(int loc, uint lc, bool flag) { NyuinKasan(loc, flag, NyuinCode.SeiShinKaKakuri); }
        public void cm_SeiShinKaOukyu_Kasan(int loc, uint lc, bool flag) { NyuinKasan(loc, flag, NyuinCode.SeiShinKaOukyu); }
        public void cm_SeiShinKaSoChi_Kasan(int loc, uint lc, bool flag) { NyuinKasan(loc, flag, NyuinCode.SeiShinKaSoChi); }
        public void cm_SeishinkaChiikiIkouJisshi_Kasan(int loc, uint lc, bool flag) { NyuinKasan(loc, flag, NyuinCode.SeishinkaChiikiIkouJisshi); }
        public void cm_SeishinkaShintaiGappeishouKanri_Kasan1(int loc, uint lc, bool flag) { NyuinKasan(loc, flag, NyuinCode.SeishinkaShintaiGappeishouKanri1); }
        public void cm_SeishinkaShintaiGappeishouKanri_Kasan2(int loc, uint lc, bool flag) { NyuinKasan(loc, flag, NyuinCode.SeishinkaShintaiGappeishouKanri2); }
        public void cm_SesshokuShougai_Kasan(int loc, uint lc, bool flag) { NyuinKasan(loc, flag, NyuinCode.SesshokuShougai); }
        public void cm_ShinRyouroku_Kasan(int loc, uint lc, bool flag) { NyuinKasan(loc, flag, NyuinCode.ShinRyouroku); }
        public void cm_ShinseiJi_NyuuJi_Kasan(int loc, uint lc, bool flag, int kind) { NyuinKasan(loc, flag, NyuinCode.ShinseiJi_NyuuJi); }
        public void cm_ShinseijiNyuinIryouKanri_Kasan(int loc, uint lc, bool flag) { NyuinKasan(loc, flag, NyuinCode.ShinseijiNyuinIryouKanri); }
        public void cm_ShoukaiGairai_Kasan(int loc, uint lc, bool flag) { NyuinKasan(loc, flag, NyuinCode.ShoukaiGairai); }
        public void cm_ShouniRyouyouKankyoTokubetu_Kasan(int loc, uint lc, bool flag) { NyuinKasan(loc, flag, NyuinCode.ShouniRyouyouKankyoTokubetu); }
        public void cm_TokushuShittukan_Kasan(int loc, uint lc, bool flag) { NyuinKasan(loc, flag, NyuinCode.TokushuShittukan); }
        public void cm_ZaitakuKanjyaOukyu_Kasan(int loc, uint lc, bool flag) { NyuinKasan(loc, flag, NyuinCode.ZaitakuKanjyaOukyu); }
        /// <summary>Night nursing bonus.</summary>
        public void YAKAN_KINMU_KANGO(int loc, int lc) { NyuinKasan(loc, true, NyuinCode.YakanKinmuKango); }

        /// <summary>
        /// Overnight leave: when loc's visit carries the leave marker the basic fee is billed at 15 percent of ten
        /// (rounded) and the answer is true, so the caller skips the bonuses of the day.
        /// </summary>
        public bool cm_Gaihaku(int loc, uint lc, bool flag, int ten, bool bill = true)
        {
            // With flag false, or no leave marker on loc's visit, the answer is false and the
            // caller bills the day as usual.
            if (!flag || OnVisit(loc, NyuinCode.Gaihaku) < 0) return false;
            // Example: ten 800 gives R4SHA5NYU(120.0), billed on loc under lc. With bill false the
            // leave is only reported, nothing is billed, and true is still returned.
            if (bill) SBL_SANTEI(loc, loc, lc, R4SHA5NYU(ten * 0.15), 1);
            return true;
        }

        /// <summary>
        /// Here, and for the other wrappers that pass true, only hoFlag and the presence of the
        /// marker decide whether ten is reduced.
        /// </summary>
        public void cm_H14TokuteiNyuinGensan(int loc, ref int ten) { NyuinGensan(loc, true, ref ten, NyuinCode.GensanH14Tokutei); }
        /// <summary>
        /// baseTen is not passed on, so the percent applies to ten as it comes in.
        /// </summary>
        public void cm_H14TokuteiNyuinRyouTouGensan(int loc, bool flag, ref int ten, int baseTen) { NyuinGensan(loc, flag, ref ten, NyuinCode.GensanH14TokuteiRyouTou); }
        public void cm_H14NyuinGensan(int loc, ref int ten) { NyuinGensan(loc, true, ref ten, NyuinCode.GensanH14); }
        public void H22_KIHON_NYUUIN_GENSAN(int loc, bool flag, ref int ten, int baseTen) { NyuinGensan(loc, flag, ref ten, NyuinCode.GensanH22Kihon); }
        public void H26_YAKIN_CHOUKA_GENZAN(int loc, bool flag, bool tokubetsu, ref int ten) { NyuinGensan(loc, flag, ref ten, NyuinCode.GensanH26Yakin); }
        public void H30_NYUUIN_GENSAN(int loc, bool flag, ref int ten, int baseTen) { NyuinGensan(loc, flag, ref ten, NyuinCode.GensanH30); }
        /// <summary>
        /// a, b, c and d are not passed on. Only the Gengaku marker on loc's visit decides the
        /// result.
        /// </summary>
        public void SBL_NYUIN_GENGAKU(int loc, ref int ten, int a = 1, int b = 1, int c = 0, int d = 0) { NyuinGensan(loc, true, ref ten, NyuinCode.Gengaku); }
        public void SBL_2018_NYUIN_TOKUTEIBIGENZAN(int loc, ref int ten, int lc) { NyuinGensan(loc, true, ref ten, NyuinCode.Gensan2018Tokuteibi); }

        /// <summary>The 2012 reduction; jiKangen / yobiKangen tell whether it applied.</summary>
        public void SBL_H24_NYUIN_GENGAKU(int loc, ref int ten, uint lc, out bool jiKangen, out bool yobiKangen)
        {
            // The value before the reduction is kept so the outcome can be told from a change in
            // ten.
            int before = ten;
            NyuinGensan(loc, true, ref ten, NyuinCode.GengakuH24);
            // jiKangen is true only when ten changed. A marker whose percent is 100, or one that
            // rounds back to the same value, reports false even though the marker is present.
            jiKangen = ten != before;
            // This path has no condition that sets yobiKangen.
            yobiKangen = false;
        }

        /// <summary>Stays of over 180 days take 15 percent of maxTen off ten; loc gets rec.</summary>
        public void cm_H14_Over180DaysNyuinGengaku(ref int loc, uint lc, bool flag, ref int ten, int maxTen)
        {
            // loc is overwritten with rec before flag is tested, so the caller's loc becomes rec
            // even when nothing is reduced.
            loc = rec;
            int months, days, all;
            // Only the total day count is used. Counting the admission day as day 1 means the
            // reduction starts on the 181st day, and a stay with no admission date gives 0 days
            // and no reduction.
            COUNT_NYUIN_KIKAN_NISUU(out months, out days, out all);
            // Example: maxTen 1000 gives R4SHA5NYU(850.0). With 850 back, ten drops by 150. The
            // cut is sized on maxTen, not on ten.
            if (flag && all > 180) ten -= maxTen - R4SHA5NYU(maxTen * 0.85);
        }

        /// <summary>Care reduction of the row's points when its visit carries the reduction marker.</summary>
        public void KAIGO_GENZAN(int loc)
        {
            // Rows are changed only while hoFlag is set and loc is valid.
            if (!hoFlag || loc < 0) return;
            // The row's sum is converted with an (int) cast before it is scaled.
            int ten = (int)hoken[loc].id_sum;
            // The KaigoGenzan marker is searched on loc's own visit.
            NyuinGensan(loc, true, ref ten, NyuinCode.KaigoGenzan);
            // The sum is written back in every case, unchanged when no marker was found.
            hoken[loc].id_sum = ten;
        }

        /// <summary>Time category of a pediatric visit (JIKANGAI, KYUJITU, SHINYA; 0 in hours).</summary>
        public void cm_GetShounikaJikanKubun(int loc, uint lc, out int kubun) { kubun = hoken[loc].jikan; }

        /// <summary>Appends the stay text to the row's name.</summary>
        public void cm_AppendNyuinKikanStrToKoumokuMei(int loc, string str)
        {
            // A null or empty text leaves the name as it is.
            if (!hoFlag || loc < 0 || string.IsNullOrEmpty(str)) return;
            // The text is appended, so calling this twice adds it twice.
            hoken[loc].id_6_c_str += str;
        }

        /// <summary>Bonus of work-injury insurance: the row (id3, ncode) at its master points for rows billed to it.</summary>
        public void KasanRousaiCode(ref int loc, int id3, int ncode, uint lc)
        {
            // Applies only to rows whose insurance kind is work injury, as HOKEN_HOUBETSU_isRousai
            // tests it. Other rows, or hoFlag off, leave loc untouched.
            if (!hoFlag || !HOKEN_HOUBETSU_isRousai(loc)) return;
            int k = 0;
            // The added row's points come from GETTEN_CODE for the same id3 and ncode. k starts at
            // 0 and is filled in through ref.
            KASAN_AND_SETLOC(id3, ncode, GETTEN_CODE(id3, ncode), ref k);
            // loc is replaced with REC() after the addition, so the caller's loc moves to the row
            // REC() reports.
            loc = REC();
        }
    }
}
