/*
 * Runs single named logic classes of the HP202404 logic assembly over claims written in a small
 * text format, then asserts on the rows, warnings, errors and questions the engine leaves. Each
 * test writes its claim to a file in its own temporary directory and opens it with SBEngine. It
 * then runs the logic found by name in the assembly of SBLogicBasicInfo and reads the claim back
 * by its handle. The constructor resets Hoken7Mode and GS before each test; flags of GS202406 are
 * not reset there, so tests that change them restore them in a finally block.
 */
using System;
using System.IO;
using SailBoatLib;
using SBLBase;
using Xunit;

namespace SBLogic_HP202404.Tests
{
    // One class: the logics share the engine's settings (HokenDefined statics), so the tests run one after another.
    public class SBLogicTests : IDisposable
    {
        /// <summary>
        /// A GUID-named directory per instance keeps one test's claim file apart from another's;
        /// Dispose removes it with everything in it.
        /// </summary>
        private readonly string dir = Path.Combine(Path.GetTempPath(), "sblogic-" + Guid.NewGuid().ToString("N"));

        public SBLogicTests()
        {
            Directory.CreateDirectory(dir);
            // xUnit builds a new instance for every test, so these two lines undo what an earlier
            // test left, such as Hoken7Mode = true or a changed SHOUHIZEI_HASUU.
            HokenDefined.Hoken7Mode = false;
            HokenDefined.GS = new SBLGlobalSettings();
        }

        public void Dispose() { Directory.Delete(dir, true); }

        /// <summary>The host's part: the claim from a file, the logic created by name, Init and CalcHP on its rows.</summary>
        private SBClaim Run(string claim, string logic)
        {
            // Every call writes the same file name, so a test that calls Run twice overwrites the
            // first claim before the second is loaded.
            string path = Path.Combine(dir, "claim.txt");
            File.WriteAllText(path, claim);
            SBEngine engine = new SBEngine();
            int h = engine.Open(SBClaim.Load(path));
            // The class is looked up by its full name, so logic is the bare class name:
            // "SBL997ShouhizeiHP_HKS202410" becomes "SBLogic.SBL997ShouhizeiHP_HKS202410".
            engine.Calculate(h, typeof(SBLogicBasicInfo).Assembly, "SBLogic." + logic);
            // The assertions read the claim the engine holds under h after Calculate, not the
            // object passed to Open.
            return SBEngine.Claim(h);
        }

        /// <summary>
        /// A row counts as billed only while the HO_MUKOU bit of its state is clear; any other bits
        /// do not matter.
        /// </summary>
        private static bool Billed(CHoken h) { return (h.state & HokenDefined.HO_MUKOU) == 0; }

        // ---- medical fee ----

        [Fact]
        public void MedicalFee_GuidanceIsBilledOnceInSevenDays()
        {
            SBClaim c = Run(@"
master 4 14281 name=指導料A ten=100 logics=14281
visit date=2024-07-01
oya 4 14281
visit date=2024-07-07
oya 4 14281
visit date=2024-07-08
oya 4 14281", "SBL14281HP_HKS202406");
            Assert.True(Billed(c.Rows[0]));
            Assert.Equal(100f, c.Rows[0].id_sum);
            // Day 7 of the window still sees the first; day 8 is outside it.
            Assert.False(Billed(c.Rows[1]));
            Assert.True(Billed(c.Rows[2]));
        }

        [Fact]
        public void MedicalFee_FourthVisitOfAWeekTakesTheSecondPriceAndAChildGetsTheBonus()
        {
            SBClaim c = Run(@"
patient birth=2021-05-01
master 4 4213 name=訪問看護 ten=580,680 dencd=114001,114002 logics=4213
master 99 256 name=乳幼児加算 ten=130,150,180
visit date=2024-07-01
oya 4 4213
visit date=2024-07-03
oya 4 4213
visit date=2024-07-04
oya 4 4213
visit date=2024-07-05
oya 4 4213
visit date=2024-07-08
oya 4 4213", "SBL4213HP_HKS202406");
            // Only group 4 rows are kept, in claim order, so index 3 is the visit of 2024-07-05,
            // the fourth of that week: 580, 580, 580, then 680 with the second code 114002, and
            // 580 again on 07-08.
            CHoken[] visits = Array.FindAll(c.Rows.ToArray(), h => h.id3 == 4);
            Assert.Equal(new float[] { 580, 580, 580, 680, 580 }, Array.ConvertAll(visits, h => h.id_sum));
            Assert.Equal(114002u, visits[3].ku_dencd);
            // Under 6: the bonus row under each visit, at its first price (no code 5907 on the day).
            CHoken[] bonus = Array.FindAll(c.Rows.ToArray(), h => h.id3 == 99 && h.ncode == 256);
            Assert.Equal(5, bonus.Length);
            Assert.All(bonus, b => Assert.Equal(130f, b.id_sum));
        }

        [Fact]
        public void MedicalFee_DxBonusPassesOverOtherItemsAndTakesTheBaseCodeWhere1877HasNone()
        {
            // Hoken7Mode is undone by the next test's constructor; the two DX flags are not, hence
            // the finally block below.
            HokenDefined.Hoken7Mode = true;
            SBLBaseHP_HKS202406.GS202406.SBL_JIDOU_IRYO_DX = SBLBaseHP_HKS202406.GS202406.SBL_JIDOU_IRYO_DX_SEISHIN = 1;
            const string claim = @"
master 1 100 name=初診料 ten=291
master 55 100 name=精神科 ten=400
master 40 100 name=処置 ten=50
settings hoken_mode=1
visit date=2024-11-10
oya {0} 100 logics=18594,6507,1877
answer 1";
            try
            {
                // A treatment has no row of surcharges: nothing is added.
                foreach (string logic in new[] { "SBL18594HP_HKS202406", "SBL18594HP_HKS202410", "SBL18594HP_HKS202504" })
                    Assert.Single(Run(string.Format(claim, 40), logic).Rows);
                // With 1877, a row without the 1877 code bills its base DX code.
                Assert.Equal(2026, Run(string.Format(claim, 1), "SBL18594HP_HKS202406").Rows[1].ncode);
                Assert.Equal(1694, Run(string.Format(claim, 55), "SBL18594HP_HKS202410").Rows[1].ncode);
            }
            finally
            {
                SBLBaseHP_HKS202406.GS202406.SBL_JIDOU_IRYO_DX = SBLBaseHP_HKS202406.GS202406.SBL_JIDOU_IRYO_DX_SEISHIN = 0;
            }
        }

        [Fact]
        public void MedicalFee_InfantTreatmentOfNoPointsAddsNoBonusAndSetsNoPriorityOnTheFirstRow()
        {
            SBClaim c = Run(@"
patient birth=2023-05-01
master 2 1001 name=再診料 ten=75
master 40 100 name=処置 ten=0 logics=1908
visit date=2024-07-10
oya 2 1001
oya 40 100", "SBL1908HP_HKS202406");
            Assert.Equal(2, c.Rows.Count);
            // The key 0x10000 + 1908 is the field this test reads as logic 1908's priority mark;
            // only its absence from the first row is checked.
            Assert.False(c.Rows[0].fields.ContainsKey(0x10000 + 1908));
        }

        [Fact]
        public void MedicalFee_InpatientFeeKeepsThePeriodBonus()
        {
            SBClaim c = Run(@"
master 11 4541 name=特定一般病棟入院料 ten=1000 logics=4541
visit date=2024-07-05 nyuin=1 admitted=2024-07-01
oya 11 4541", "SBL4541HP_HKS202406");
            // Day 5 of the stay: the fee with the 14-day bonus of 712.
            Assert.Equal(1712f, c.Rows[0].id_sum);
        }

        // ---- care service points ----

        [Fact]
        public void CareService_BillsTheUnitsOfTheCareLevelWithItsServiceCode()
        {
            const string claim = @"
patient birth=1940-02-01 kaigo={0}
master 50 18386 name=訪問看護基本療養費 logics=18386 dencd=131111,131112,131113,131114,131115
visit date=2025-09-03
oya 50 18386";
            // kaigo=3 picks the third of the five codes, 131113, and 859 units.
            SBClaim c = Run(string.Format(claim, 3), "SBL18250HP_HKS202508");
            Assert.Equal(859f, c.Rows[0].id_sum);
            Assert.Equal(131113u, c.Rows[0].ku_dencd);

            // A support level has no units for this service: not billed, with a warning in Hoken7 mode.
            HokenDefined.Hoken7Mode = true;
            // The warning needs both Hoken7Mode and the hoken_mode=1 settings line appended to the
            // claim.
            c = Run(string.Format(claim, HokenDefined.YOUSHIEN_1) + "\nsettings hoken_mode=1", "SBL18250HP_HKS202508");
            Assert.False(Billed(c.Rows[0]));
            Assert.Equal(new[] { HokenDefined.halgo20_tmpstr4b }, c.Warnings.ToArray());
        }

        [Fact]
        public void CareService_AddOnRowLeavesTheMainItemsPointsAlone()
        {
            SBClaim c = Run(@"
patient birth=1940-02-01 kaigo=3
master 50 14503 name=訪問看護 ten=500 logics=14503 dencd=131111
master 50 16439 name=加算B ten=100 logics=16439
master 50 18933 name=加算C logics=18933 dencd=134000
kaigosc 131111 units=500
visit date=2024-07-03
oya 50 14503
ko 50 16439
ko 50 18933", "SBL14503HP_HKS202406");
            Assert.Equal(100f, c.Rows[1].id_sum);
            // 15 % of the main item's own 500 units, not of 400.
            Assert.Equal(75f, c.Rows[2].id_sum);
        }

        // ---- whole-claim checks (998) ----

        [Fact]
        public void WholeClaim_OffersTheDermatologyFeeAndMakesItOnYes()
        {
            const string claim = @"
patient birth=1975-03-03
master 2 1001 name=再診料 ten=75 logics=998
master 66 0 name=皮膚科特定疾患指導管理料(Ⅰ) ten=250
sick code=7001 flags=2
visit date=2024-07-10
oya 2 1001
answer {0}";
            // answer 1 says yes to the question. The made row takes 250 points from master 66 0;
            // with answer 0 the same question is asked but no row is made.
            SBClaim yes = Run(string.Format(claim, 1), "SBL998HP_HKS202406");
            CHoken made = yes.Rows.Find(h => h.id3 == HokenDefined.HIHUKATOKU);
            Assert.NotNull(made);
            Assert.Equal(250f, made.id_sum);
            Assert.Equal(HokenDefined.halgo15_tmpstr11, yes.Questions[0]);

            SBClaim no = Run(string.Format(claim, 0), "SBL998HP_HKS202406");
            Assert.Null(no.Rows.Find(h => h.id3 == HokenDefined.HIHUKATOKU));
            Assert.Equal(HokenDefined.halgo15_tmpstr11, no.Questions[0]);
        }

        [Fact]
        public void WholeClaim_AsksNothingWithoutADermatologicalDisease()
        {
            // Without the sick line, no question is asked even though answer 1 is given.
            SBClaim c = Run(@"
patient birth=1975-03-03
master 2 1001 name=再診料 ten=75 logics=998
master 66 0 name=皮膚科特定疾患指導管理料(Ⅰ) ten=250
visit date=2024-07-10
oya 2 1001
answer 1", "SBL998HP_HKS202406");
            Assert.DoesNotContain(HokenDefined.halgo15_tmpstr11, c.Questions);
            Assert.Null(c.Rows.Find(h => h.id3 == HokenDefined.HIHUKATOKU));
        }

        [Fact]
        public void WholeClaim_OffersTheDrugInformationFeeAfterALaterVisitGuidance()
        {
            HokenDefined.Hoken7Mode = true;
            SBClaim c = Run(@"
patient birth=1975-03-03
master 2 1001 name=再診料 ten=75 logics=998
master 13 1058 name=薬剤服用歴管理指導料 ten=45 logics=1058
master 4 1071 name=薬剤情報提供料 ten=4
settings hoken_mode=1
visit date=2024-07-10
oya 2 1001
oya 13 1058
answer 1", "SBL998HP_HKS202406");
            // The question starts with the fee's name and its 4 points from the master, and answer
            // 1 adds the row of group SHIDOU_SONOTA.
            Assert.StartsWith("薬剤情報提供料(4)", c.Questions[0]);
            Assert.NotNull(c.Rows.Find(h => h.id3 == HokenDefined.SHIDOU_SONOTA && h.ncode == 1071));
        }

        // ---- consumption tax (997) ----

        private const string TaxClaim = @"
hoken houbetsu=1 kind=1
hoken houbetsu=0 kind=4
master 2 1001 name=再診料 ten=75
master 80 100 name=診断書 ten={1} logics=997
visit date={0}
oya 2 1001
oya 80 100 hoken=1";

        [Fact]
        public void ConsumptionTax_TaxesTheSelfPayItemOnly()
        {
            // The certificate (group 80) is on hoken=1. At 3000 yen, 10 % gives 300, and only this
            // row is taxed.
            SBClaim c = Run(string.Format(TaxClaim, "2024-11-10", 3000), "SBL997ShouhizeiHP_HKS202410");
            CHoken tax = c.Rows.Find(h => h.id3 == HokenDefined.CM_KASAN && h.ncode == HokenDefined.CM_KOWAKE_SHOUHIZEI);
            Assert.NotNull(tax);
            // 10 % of the 3000 yen certificate; the insured revisit fee (75 points) is not taxed.
            Assert.Equal(300f, tax.id_sum);
            // The tax row must carry ten_ga_kingaku 1 as well as its sum.
            Assert.Equal(1u, tax.status.ten_ga_kingaku);
        }

        [Fact]
        public void ConsumptionTax_TakesTheRateOfTheVisitDateAndTheSiteRounding()
        {
            // Before 2019-10-01 the table (drsutil) gives 8 %.
            SBClaim c = Run(string.Format(TaxClaim, "2019-09-30", 3333), "SBL997ShouhizeiHP_HKS202410");
            // 8 % of 3333 is 266.64, kept as 266 with the fresh GS settings.
            Assert.Equal(266f, c.Rows.Find(h => h.ncode == HokenDefined.CM_KOWAKE_SHOUHIZEI).id_sum);

            // Rounding 4: down to 10 yen (333.3 -> 330).
            HokenDefined.GS.SHOUHIZEI_HASUU = 4;
            // SHOUHIZEI_HASUU = 4 holds only for the rest of this test; the next constructor
            // replaces GS.
            c = Run(string.Format(TaxClaim, "2024-11-10", 3333), "SBL997ShouhizeiHP_HKS202410");
            Assert.Equal(330f, c.Rows.Find(h => h.ncode == HokenDefined.CM_KOWAKE_SHOUHIZEI).id_sum);
        }

        // ---- selected care (18553) ----

        [Fact]
        public void SelectedCare_WithNothingToChargeKeepsTheLineOutsideTheClaim()
        {
            // Paper 107: the line's id_hogai is cleared while the total is built; a generic at the same price makes none.
            SBClaim c = Run(@"
master 5 100 name=内服薬
master 21 610 name=先発薬A ten=50,50 logics=18553
settings paper=107
visit date=2024-11-10 past=1
oya 5 100 days=7
ko 21 610", "SBL18553_HKS202410");
            // ten=50,50 gives both prices equal, so no row is added: the claim keeps its two rows
            // and the drug row has id_hogai 1.
            Assert.Equal(2, c.Rows.Count);
            Assert.Equal(1, c.Rows[1].id_hogai);
        }

        // ---- error checks ----

        [Fact]
        public void ErrorCheck_ReportsALongListedDrugUnderPublicAssistance()
        {
            const string claim = @"
hoken houbetsu={0} kind={1}
master 5 100 name=内服薬
master 21 610 name=先発薬A ten=50,30 logics=18553,16469
visit date=2024-11-10
oya 5 100 days=7
ko 21 610";
            SBClaim c = Run(string.Format(claim, 12, 2), "SBL16469ErrCheck_HKS202406");
            Assert.Equal(new[] { "「先発薬A」は生活保護が割り当たっていますが、選定療養の対象になっています。入力を確認してください。" }, c.Errors.ToArray());

            c = Run(string.Format(claim, 1, 1), "SBL16469ErrCheck_HKS202406");
            Assert.Empty(c.Errors);
        }

        [Fact]
        public void ErrorCheck_WarnsOfALongListedDrugWithoutAReasonComment()
        {
            HokenDefined.Hoken7Mode = true;
            // The warning is shown only with this flag set, and the finally block clears it again
            // for the next test.
            SBLBaseHP_HKS202406.GS202406.SBL_SHOW_SENTEI_WARNING = 1;
            const string claim = @"
master 5 100 name=内服薬
master 21 610 name=先発薬A ten=50,30 logics=18553,16469
master 67 800 name=理由コメント logics=16466
settings hoken_mode=1
visit date=2024-11-10
oya 5 100 days=7
ko 21 610
{0}";
            try
            {
                // {0} is left empty, so no comment row follows the drug and the one warning is
                // expected.
                SBClaim c = Run(string.Format(claim, ""), "SBL16469ErrCheck_HKS202406");
                Assert.Equal(new[] { "「先発薬A」は長期収載品ですが、選択式コメントが入力されていません。入力を確認してください。" }, c.Warnings.ToArray());

                // A row of 67 800, whose master carries logic 16466, is the reason comment that
                // clears the warning.
                c = Run(string.Format(claim, "ko 67 800"), "SBL16469ErrCheck_HKS202406");
                Assert.Empty(c.Warnings);
            }
            finally
            {
                SBLBaseHP_HKS202406.GS202406.SBL_SHOW_SENTEI_WARNING = 0;
            }
        }
    }
}
