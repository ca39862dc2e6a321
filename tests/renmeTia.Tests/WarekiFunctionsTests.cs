/*
 * Checks WarekiFunctions, which converts Western dates to Japanese era dates and back, formats
 * dates with era tokens and lists the eras. Most tests use the era table the code has built in.
 * WithEras writes a temporary era table under HKEY_LOCAL_MACHINE while one check runs and deletes
 * it afterwards. Those checks show that, when the key exists, both the era list and the choice of
 * era come from it.
 */
using System;
using System.Linq;
using Microsoft.Win32;
using renmeTia;
using Xunit;

namespace renmeTia.Tests
{
    // One class: the registry test changes the era table that the others read.
    public class WarekiFunctionsTests
    {
        const string ErasKey = @"SYSTEM\CurrentControlSet\Control\Nls\Calendars\Japanese\Eras";

        [Fact]
        public void ChangeWareki_TakesTheEraOfTheDateWithItsOptions()
        {
            var w = new WarekiFunctions();
            // Default form: full era name, then a two-digit zero-padded year, month and day joined
            // by 年, 月 and 日. 2025 is Reiwa 7 because Reiwa 1 is 2019.
            Assert.Equal("令和07年04月15日", w.ChangeWareki("2025/04/15"));
            // With both flags set, the era initial replaces the name and the zero padding is
            // dropped.
            Assert.Equal("R7年4月15日", w.ChangeWareki("2025/04/15", true, true));
            // With only the first flag set, the initial appears but the padding stays, so the
            // second flag is the one that drops zeros. The fourth argument replaces the 年月日
            // separators with "/".
            Assert.Equal("H31/04/30", w.ChangeWareki("2019/04/30", true, false, "/"));
            // The first day of an era and the day before it.
            Assert.Equal("平成01年01月08日", w.ChangeWareki("1989/01/08"));
            // One day before Heisei begins, the date is still Showa, as year 64.
            Assert.Equal("昭和64年01月07日", w.ChangeWareki("1989/01/07"));
            Assert.Equal("大正01年07月30日", w.ChangeWareki("1912/07/30"));
            // Taisho begins on 1912/07/30, so the 29th is still Meiji, year 45.
            Assert.Equal("明治45年07月29日", w.ChangeWareki("1912/07/29"));
        }

        [Fact]
        public void ChangeWareki_AnswersTheFixedStringForADateItCannotRead()
        {
            // Unreadable input does not throw; it gives the Meiji 1, January 1 rendering.
            Assert.Equal("明治01年01月01日", new WarekiFunctions().ChangeWareki("not a date"));
        }

        [Fact]
        public void ChangeSeireki_TurnsAnEraDateBackAndFallsBackToMinValue()
        {
            var w = new WarekiFunctions();
            Assert.Equal("2019/04/30", w.ChangeSeireki("平成31年04月30日"));
            // An era name not in the table, or a bare era name with no date, both give
            // DateTime.MinValue written as yyyy/MM/dd.
            Assert.Equal("0001/01/01", w.ChangeSeireki("天平01年01月01日"));
            Assert.Equal("0001/01/01", w.ChangeSeireki("令和"));
        }

        [Fact]
        public void Format_ReplacesTheLongAndShortTokens()
        {
            var w = new WarekiFunctions();
            Assert.Equal("令和07年04月05日", w.Format("2025/04/05", "gggee年mm月dd日"));
            // Single-letter tokens give the initial and unpadded numbers; other characters, such
            // as '.', are kept as they are.
            Assert.Equal("R7.4.5", w.Format("2025/04/05", "ge.m.d"));
        }

        [Fact]
        public void EraTable_BuiltInWithoutTheKey_FromTheRegistryWithReiwaAddedToFour()
        {
            // Without the registry key, the built-in list runs from Meiji to Reiwa in date order;
            // passing true gives the initials.
            Assert.Equal(new[] { "明治", "大正", "昭和", "平成", "令和" }, new WarekiFunctions().getGengoList());
            Assert.Equal(new[] { "M", "T", "S", "H", "R" }, new WarekiFunctions().getGengoList(true));

            WithEras(() =>
            {
                // The fifth, Reiwa, is appended last; the four read are compared as a set.
                var list = new WarekiFunctions().getGengoList(true);
                Assert.Equal("R", list[4]);
                // Only the first four entries are sorted, so Reiwa stays at the end and the order
                // of registry values is not relied on.
                Array.Sort(list, 0, 4);
                Assert.Equal(new[] { "M", "S", "T", "X" }, list.Take(4).ToArray());
            }, "1868 01 01", "明治_明_Meiji_M", "1912 07 30", "大正_大_Taisho_T", "1926 12 25", "昭和_昭_Showa_S",
                "1989 01 08", "平成_平_Heisei_X", "bad name", "skipped_too_short");
        }

        [Fact]
        public void ChangeWareki_TakesTheEraFromTheRegistrysTableByStartDate()
        {
            WithEras(() =>
            {
                var w = new WarekiFunctions();
                // 2000 falls after the 1989/01/08 start of Heisei, so it is year 12.
                Assert.Equal("平成12年01月01日", w.ChangeWareki("2000/01/01"));
                // 2019/05/01 is the exact start of the registry's Reiwa entry, so it is year 01.
                Assert.Equal("令和01年05月01日", w.ChangeWareki("2019/05/01"));
            }, "1868 01 01", "明治_明_Meiji_M", "1912 07 30", "大正_大_Taisho_T", "1926 12 25", "昭和_昭_Showa_S",
                "1989 01 08", "平成_平_Heisei_H", "2019 05 01", "令和_令_Reiwa_R");
        }

        // The era table in the registry (value name, value, ...) while the check runs.
        static void WithEras(Action check, params string[] values)
        {
            // CreateSubKey opens the key if it exists and creates it otherwise; writing under
            // HKEY_LOCAL_MACHINE needs write access.
            var key = Registry.LocalMachine.CreateSubKey(ErasKey);
            try
            {
                // The values come in pairs of name and value; an odd count would fail on the last
                // index.
                for (int i = 0; i < values.Length; i += 2) key.SetValue(values[i], values[i + 1]);
                check();
            }
            finally
            {
                // This runs in finally, so the key is closed and the whole subtree deleted even
                // when an assertion in the check fails.
                key.Close();
                Registry.LocalMachine.DeleteSubKeyTree(ErasKey);
            }
        }
    }
}
