/*
 * Looks up a service code string in a fixed 105-by-5 table from a block number and a care-level
 * value, as one part of a partial class built on SBLBaseHP_HKS202404. The three flags pick one of
 * three 35-row bands, prefixed C, D and E, by shifting the block number before the lookup. 要支援
 * levels return an empty string at once, and a warning is shown only when HokenDefined.Hoken7Mode
 * is on. Any exception during the lookup is swallowed, so callers get an empty string both for
 * rejected levels and for out-of-range indexes.
 */
using System;
using System.Windows.Forms;

using SailBoatLib;
using SBLBase;

namespace SBLogic
{
    public partial class SBL18250HP_HKS202404 : SBLBaseHP_HKS202404, SBLBase.ISBLogicHP
    {
        /// <summary>
        /// Returns the code at row blockId-1 and column YouKaigoKubun-1 after the band shift, so
        /// both arguments are treated as 1-based: blockId within a band and YouKaigoKubun from 1 to
        /// 5.
        /// </summary>
        private string GetServiceCode_KA23_RO_GENSAN(int blockId, int YouKaigoKubun, bool f_shintai, bool f_kourei, bool f_gyoumu)
        {
            // Stays empty unless the lookup completes, so every early exit and every caught
            // exception yields an empty string.
            string sRt = "";

            // Wraps the whole body, so a bad index from either argument ends in an empty result
            // rather than reaching the caller as an exception.
            try
            {
                // Only used on the warning path below.
                string sMsLog = null;
                //要支援はエラー
                if (YouKaigoKubun == HokenDefined.YOUSHIEN_1 || YouKaigoKubun == HokenDefined.YOUSHIEN_2)
                {
                    // The warning depends on a global mode flag; without it the rejection is
                    // silent and the caller sees only the empty result.
                    if (HokenDefined.Hoken7Mode == true)
                    {
                        // sMsLog is passed by ref so the call can fill it before OUT_WARNINGMSG
                        // receives it.
                        SET_NUM(ref sMsLog, HokenDefined.halgo20_tmpstr5a);
                        OUT_WARNINGMSG(sMsLog);
                    }
                    // Returning here skips the table entirely, so 要支援 values never reach the
                    // column index calculation.
                    return sRt;
                }

                // The flags are checked in this order, so kourei wins over gyoumu, and gyoumu over
                // shintai, when several are set; with none set the block stays in the first band,
                // the same as kourei.
                if (f_kourei == true)
                {
                    // Keeps the block number in the C band, rows 0 to 34.
                    blockId = blockId;
                }
                else if (f_gyoumu == true)
                {
                    // Shifts by one band height of 35 rows into the D band; for example, blockId 3
                    // becomes 38.
                    blockId = blockId + (35);
                }
                else if (f_shintai == true)
                {
                    // Shifts by two band heights into the E band; blockId 3 becomes 73, row index
                    // 72, the third E row.
                    blockId = blockId + (70);
                }


                // Three bands of 35 rows, C then D then E, each with the same layout: rows 23 to
                // 28 of a band repeat the codes of rows 17 to 22, rows 31 and 32 repeat rows 29
                // and 30, and the last three rows give one code for every column.
                string[,] sRyoyoService = new string[105, 5]{
                    { "C201", "C202", "C203", "C204", "C205" },
                    { "C206", "C207", "C208", "C209", "C210" },
                    { "C211", "C212", "C213", "C214", "C215" },
                    { "C216", "C217", "C218", "C219", "C220" },
                    { "C221", "C222", "C223", "C224", "C225" },
                    { "C226", "C227", "C228", "C229", "C230" },
                    { "C231", "C232", "C233", "C234", "C235" },
                    { "C236", "C237", "C238", "C239", "C240" },
                    { "C241", "C242", "C243", "C244", "C245" },
                    { "C246", "C247", "C248", "C249", "C250" },
                    { "C251", "C252", "C253", "C254", "C255" },
                    { "C256", "C257", "C258", "C259", "C260" },
                    { "C261", "C262", "C263", "C264", "C265" },
                    { "C266", "C267", "C268", "C269", "C270" },
                    { "C271", "C272", "C273", "C274", "C275" },
                    { "C276", "C277", "C278", "C279", "C280" },
                    { "C281", "C282", "C283", "C284", "C285" },
                    { "C286", "C287", "C288", "C289", "C290" },
                    { "C291", "C292", "C293", "C294", "C295" },
                    { "C296", "C297", "C298", "C299", "C300" },
                    { "C301", "C302", "C303", "C304", "C305" },
                    { "C306", "C307", "C308", "C309", "C310" },
                    { "C281", "C282", "C283", "C284", "C285" },
                    { "C286", "C287", "C288", "C289", "C290" },
                    { "C291", "C292", "C293", "C294", "C295" },
                    { "C296", "C297", "C298", "C299", "C300" },
                    { "C301", "C302", "C303", "C304", "C305" },
                    { "C306", "C307", "C308", "C309", "C310" },
                    { "C311", "C312", "C313", "C314", "C315" },
                    { "C316", "C317", "C318", "C319", "C320" },
                    { "C311", "C312", "C313", "C314", "C315" },
                    { "C316", "C317", "C318", "C319", "C320" },
                    { "C321", "C321", "C321", "C321", "C321" },
                    { "C322", "C322", "C322", "C322", "C322" },
                    { "C323", "C323", "C323", "C323", "C323" },

                    { "D201", "D202", "D203", "D204", "D205" },
                    { "D206", "D207", "D208", "D209", "D210" },
                    { "D211", "D212", "D213", "D214", "D215" },
                    { "D216", "D217", "D218", "D219", "D220" },
                    { "D221", "D222", "D223", "D224", "D225" },
                    { "D226", "D227", "D228", "D229", "D230" },
                    { "D231", "D232", "D233", "D234", "D235" },
                    { "D236", "D237", "D238", "D239", "D240" },
                    { "D241", "D242", "D243", "D244", "D245" },
                    { "D246", "D247", "D248", "D249", "D250" },
                    { "D251", "D252", "D253", "D254", "D255" },
                    { "D256", "D257", "D258", "D259", "D260" },
                    { "D261", "D262", "D263", "D264", "D265" },
                    { "D266", "D267", "D268", "D269", "D270" },
                    { "D271", "D272", "D273", "D274", "D275" },
                    { "D276", "D277", "D278", "D279", "D280" },
                    { "D281", "D282", "D283", "D284", "D285" },
                    { "D286", "D287", "D288", "D289", "D290" },
                    { "D291", "D292", "D293", "D294", "D295" },
                    { "D296", "D297", "D298", "D299", "D300" },
                    { "D301", "D302", "D303", "D304", "D305" },
                    { "D306", "D307", "D308", "D309", "D310" },
                    { "D281", "D282", "D283", "D284", "D285" },
                    { "D286", "D287", "D288", "D289", "D290" },
                    { "D291", "D292", "D293", "D294", "D295" },
                    { "D296", "D297", "D298", "D299", "D300" },
                    { "D301", "D302", "D303", "D304", "D305" },
                    { "D306", "D307", "D308", "D309", "D310" },
                    { "D311", "D312", "D313", "D314", "D315" },
                    { "D316", "D317", "D318", "D319", "D320" },
                    { "D311", "D312", "D313", "D314", "D315" },
                    { "D316", "D317", "D318", "D319", "D320" },
                    { "D321", "D321", "D321", "D321", "D321" },
                    { "D322", "D322", "D322", "D322", "D322" },
                    { "D323", "D323", "D323", "D323", "D323" },

                    { "E201", "E202", "E203", "E204", "E205" },
                    { "E206", "E207", "E208", "E209", "E210" },
                    { "E211", "E212", "E213", "E214", "E215" },
                    { "E216", "E217", "E218", "E219", "E220" },
                    { "E221", "E222", "E223", "E224", "E225" },
                    { "E226", "E227", "E228", "E229", "E230" },
                    { "E231", "E232", "E233", "E234", "E235" },
                    { "E236", "E237", "E238", "E239", "E240" },
                    { "E241", "E242", "E243", "E244", "E245" },
                    { "E246", "E247", "E248", "E249", "E250" },
                    { "E251", "E252", "E253", "E254", "E255" },
                    { "E256", "E257", "E258", "E259", "E260" },
                    { "E261", "E262", "E263", "E264", "E265" },
                    { "E266", "E267", "E268", "E269", "E270" },
                    { "E271", "E272", "E273", "E274", "E275" },
                    { "E276", "E277", "E278", "E279", "E280" },
                    { "E281", "E282", "E283", "E284", "E285" },
                    { "E286", "E287", "E288", "E289", "E290" },
                    { "E291", "E292", "E293", "E294", "E295" },
                    { "E296", "E297", "E298", "E299", "E300" },
                    { "E301", "E302", "E303", "E304", "E305" },
                    { "E306", "E307", "E308", "E309", "E310" },
                    { "E281", "E282", "E283", "E284", "E285" },
                    { "E286", "E287", "E288", "E289", "E290" },
                    { "E291", "E292", "E293", "E294", "E295" },
                    { "E296", "E297", "E298", "E299", "E300" },
                    { "E301", "E302", "E303", "E304", "E305" },
                    { "E306", "E307", "E308", "E309", "E310" },
                    { "E311", "E312", "E313", "E314", "E315" },
                    { "E316", "E317", "E318", "E319", "E320" },
                    { "E311", "E312", "E313", "E314", "E315" },
                    { "E316", "E317", "E318", "E319", "E320" },
                    { "E321", "E321", "E321", "E321", "E321" },
                    { "E322", "E322", "E322", "E322", "E322" },
                    { "E323", "E323", "E323", "E323", "E323" }
                };

                // Care level 1 maps to column 0, so a value of 0 or above 5 gives an index outside
                // 0 to 4, and the array access throws IndexOutOfRangeException, which is caught
                // below.
                int wIdx = 0;
                wIdx = YouKaigoKubun - 1;
                // Worked example: blockId 3 with f_gyoumu set becomes 38, so row index 37 is the
                // row D211 to D215; a kubun of 2 that passed the 要支援 check picks column 1, giving
                // D212. No check keeps blockId inside its band, so a block above 35 reads the next
                // band's rows, and anything below 1 or past 105 throws.
                sRt = sRyoyoService[blockId - 1, wIdx];
            }
            catch (System.Exception e)
            {
            }

            // Reached both after a successful lookup and after a swallowed exception; in the
            // second case sRt is still empty.
            return sRt;
        }

    }
}
