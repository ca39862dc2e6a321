/*
 * Converts between Gregorian dates and Japanese era (wareki) dates for COM callers through
 * IrenmeTia. The constructor loads the era table once, either from the Windows Japanese-eras
 * registry key or, when that key is absent, from five built-in eras. Every conversion method then
 * reads that shared GengoSettings array. ChangeWareki selects the era by the fixed indexes 0 to 4,
 * so the table must hold at least five entries in start-date order. ChangeSeireki parses the
 * layout that ChangeWareki produces by default, and Format builds its output from ChangeWareki's
 * results.
 */
namespace renmeTia
{
    using Microsoft.Win32;
    using System;
    using System.Runtime.InteropServices;

    /// <summary>
    /// ClassInterfaceType.None exposes only IrenmeTia to COM, and the ProgId lets late-bound
    /// clients create the class by name.
    /// </summary>
    [Guid("FF200C40-0287-465D-87A9-39745CF9864C")]
    [ClassInterface(ClassInterfaceType.None)]
    [ProgId("renmeTia.Functions")]
    public class WarekiFunctions : IrenmeTia
    {
        /// <summary>
        /// The era table is sorted by start date and filled once by the constructor; every later
        /// conversion reads whatever this field holds.
        /// </summary>
        public GengoSetting[] GengoSettings;

        public WarekiFunctions()
        {
            GengoSettings = getGengoSettings();
        }

        /// <summary>
        /// Builds the era table from registry values, where each value name is a start date and
        /// each value's data splits on underscores into name, print string, romaji and letter. The
        /// array grows by one slot per entry.
        /// </summary>
        private GengoSetting[] getGengoSettings()
        {
            GengoSetting[] gengoSettings = null;

            RegistryKey regKey = Registry.LocalMachine.OpenSubKey(
                @"SYSTEM\CurrentControlSet\Control\Nls\Calendars\Japanese\Eras", false);

            // Without the registry key, the five eras Meiji to Reiwa are returned with fixed start
            // dates, already in order.
            if (regKey == null)
            {
                Array.Resize(ref gengoSettings, 1);
                gengoSettings[0] = new GengoSetting();
                gengoSettings[0].StartYmd = DateTime.Parse("1868/01/01");
                gengoSettings[0].Gengo = "明治";
                gengoSettings[0].PrintString = "㍾";
                gengoSettings[0].Romaji = "Meiji";
                gengoSettings[0].Alphabet = "M";

                Array.Resize(ref gengoSettings, 2);
                gengoSettings[1] = new GengoSetting();
                gengoSettings[1].StartYmd = DateTime.Parse("1912/07/30");
                gengoSettings[1].Gengo = "大正";
                gengoSettings[1].PrintString = "㍽";
                gengoSettings[1].Romaji = "Taisho";
                gengoSettings[1].Alphabet = "T";

                Array.Resize(ref gengoSettings, 3);
                gengoSettings[2] = new GengoSetting();
                gengoSettings[2].StartYmd = DateTime.Parse("1926/12/25");
                gengoSettings[2].Gengo = "昭和";
                gengoSettings[2].PrintString = "㍼";
                gengoSettings[2].Romaji = "Showa";
                gengoSettings[2].Alphabet = "S";

                Array.Resize(ref gengoSettings, 4);
                gengoSettings[3] = new GengoSetting();
                gengoSettings[3].StartYmd = DateTime.Parse("1989/01/08");
                gengoSettings[3].Gengo = "平成";
                gengoSettings[3].PrintString = "㍻";
                gengoSettings[3].Romaji = "Heisei";
                gengoSettings[3].Alphabet = "H";

                Array.Resize(ref gengoSettings, 5);
                gengoSettings[4] = new GengoSetting();
                gengoSettings[4].StartYmd = DateTime.Parse("2019/05/01");
                gengoSettings[4].Gengo = "令和";
                gengoSettings[4].PrintString = "";
                gengoSettings[4].Romaji = "Reiwa";
                gengoSettings[4].Alphabet = "R";

                return gengoSettings;
            }

            int i = 0;
            foreach (string names in regKey.GetValueNames())
            {
                string str = (string)regKey.GetValue(names);

                if (str != null)
                {
                    string[] array = str.Split('_');
                    if (array != null)
                    {
                        // A value with fewer than four underscore-separated parts or an unparsable
                        // name is skipped, and i stays put so the next era reuses the slot; after the
                        // loop the array is cut to the i eras read.
                        try
                        {
                            Array.Resize(ref gengoSettings, i + 1);
                            gengoSettings[i] = new GengoSetting();
                            // Spaces in the value name become slashes before parsing, so a name
                            // such as "1989 01 08" is read as 1989/01/08.
                            gengoSettings[i].StartYmd = DateTime.Parse(names.Replace(" ", "/"));
                            gengoSettings[i].Gengo = array[0];
                            gengoSettings[i].PrintString = array[1];
                            gengoSettings[i].Romaji = array[2];
                            gengoSettings[i].Alphabet = array[3];

                            i++;
                        }
                        catch { }
                    }
                }
            }

            // This drops the spare slot left by a failed last entry. If no value parsed, the null
            // array becomes an empty one.
            Array.Resize(ref gengoSettings, i);

            // The registry need not give the values in date order (Mono's does not); ChangeWareki needs it.
            Array.Sort(gengoSettings, (a, b) => a.StartYmd.CompareTo(b.StartYmd));

            // A table of exactly four eras gets Reiwa appended, so that index 4 exists for
            // ChangeWareki. Tables of any other size are kept as read.
            if (gengoSettings.Length == 4)
            {
                Array.Resize(ref gengoSettings, 5);
                gengoSettings[4] = new GengoSetting();
                gengoSettings[4].StartYmd = DateTime.Parse("2019/05/01");
                gengoSettings[4].Gengo = "令和";
                gengoSettings[4].PrintString = "";
                gengoSettings[4].Romaji = "Reiwa";
                gengoSettings[4].Alphabet = "R";
            }

            return gengoSettings;
        }

        /// <summary>
        /// Converts a parsable date string to era name or letter, era year, month and day. With the
        /// built-in eras, "2020/06/15" falls in Reiwa, year 2020 - 2019 + 1 = 2. The default output
        /// is "令和02年06月15日". ZeroSuppression gives "令和2年6月15日", Separator "/" gives "令和02/06/15",
        /// and Alphabet gives "R02年06月15日".
        /// </summary>
        public string ChangeWareki(string Ymd, bool Alphabet = false, bool ZeroSuppression = false, string Separator = "")
        {
            string sRetuen = "";
            try
            {
                int iYear = DateTime.Parse(Ymd).Year;
                int iMonth = DateTime.Parse(Ymd).Month;
                int iDay = DateTime.Parse(Ymd).Day;

                int iWareki = 0;
                string sGengo = "";
                string sAlphabet = "";

                // Eras are tested newest first, at fixed indexes 4 down to 0. The Reiwa test
                // compares only year and month.
                if (iYear > GengoSettings[4].StartYmd.Year ||
                    (iYear == GengoSettings[4].StartYmd.Year && iMonth >= GengoSettings[4].StartYmd.Month))
                {
                    iWareki = iYear - GengoSettings[4].StartYmd.Year + 1;
                    sGengo = GengoSettings[4].Gengo;
                    sAlphabet = GengoSettings[4].Alphabet;
                }
                else if (iYear > GengoSettings[3].StartYmd.Year ||
                    (iYear == GengoSettings[3].StartYmd.Year && iMonth > GengoSettings[3].StartYmd.Month) ||
                    (iYear == GengoSettings[3].StartYmd.Year && iMonth == GengoSettings[3].StartYmd.Month && iDay >= GengoSettings[3].StartYmd.Day))
                {
                    // The era's start year counts as year 1, so 1989/01/08 is Heisei 1 and
                    // 2019/04/30 is Heisei 31.
                    iWareki = iYear - GengoSettings[3].StartYmd.Year + 1;
                    sGengo = GengoSettings[3].Gengo;
                    sAlphabet = GengoSettings[3].Alphabet;
                }
                else if (iYear > GengoSettings[2].StartYmd.Year ||
                    (iYear == GengoSettings[2].StartYmd.Year && iMonth == GengoSettings[2].StartYmd.Month && iDay >= GengoSettings[2].StartYmd.Day))
                {
                    iWareki = iYear - GengoSettings[2].StartYmd.Year + 1;
                    sGengo = GengoSettings[2].Gengo;
                    sAlphabet = GengoSettings[2].Alphabet;
                }
                else if (iYear > GengoSettings[1].StartYmd.Year ||
                    (iYear == GengoSettings[1].StartYmd.Year && iMonth > GengoSettings[1].StartYmd.Month) ||
                    (iYear == GengoSettings[1].StartYmd.Year && iMonth == GengoSettings[1].StartYmd.Month && iDay >= GengoSettings[1].StartYmd.Day))
                {
                    iWareki = iYear - GengoSettings[1].StartYmd.Year + 1;
                    sGengo = GengoSettings[1].Gengo;
                    sAlphabet = GengoSettings[1].Alphabet;
                }
                else if (iYear > GengoSettings[0].StartYmd.Year ||
                    (iYear == GengoSettings[0].StartYmd.Year && iMonth > GengoSettings[0].StartYmd.Month) ||
                    (iYear == GengoSettings[0].StartYmd.Year && iMonth == GengoSettings[0].StartYmd.Month && iDay >= GengoSettings[0].StartYmd.Day))
                {
                    iWareki = iYear - GengoSettings[0].StartYmd.Year + 1;
                    sGengo = GengoSettings[0].Gengo;
                    sAlphabet = GengoSettings[0].Alphabet;
                }

                // A date before the first era's start matches no branch, which leaves era year 0
                // and no era name.
                if (ZeroSuppression)
                {
                    sRetuen = iWareki.ToString() + "年" + iMonth.ToString() + "月" + iDay.ToString() + "日";
                }
                else
                {
                    // Year, month and day are packed into one number, and the custom format pads
                    // each to two digits: 2*10000 + 6*100 + 15 = 20615 prints as "02年06月15日". An
                    // era year of 100 or more puts the extra digits in the year part.
                    sRetuen = (iWareki * 10000 + iMonth * 100 + iDay).ToString("00年00月00日");
                }

                if (Separator != "")
                {
                    // The separator replaces both 年 and 月, and 日 is dropped, so the result ends
                    // with the day digits.
                    sRetuen = sRetuen.Replace("年", Separator).Replace("月", Separator).Replace("日", "");
                }

                if (Alphabet) sRetuen = sAlphabet + sRetuen;
                else sRetuen = sGengo + sRetuen;
            }
            catch (Exception)
            {
                // Any failure, such as an unparsable date or an era table shorter than five
                // entries, returns this fixed Meiji string instead of throwing.
                sRetuen = "明治01年01月01日";
            }

            return sRetuen;
        }

        /// <summary>
        /// Lists the era names, or their letters when Alphabet is true, in table order. An empty
        /// table leaves the result null.
        /// </summary>
        public string[] getGengoList(bool Alphabet = false)
        {
            int i = 0;
            string[] sRetuen = null;

            try
            {
                foreach (GengoSetting gs in GengoSettings)
                {
                    Array.Resize(ref sRetuen, i + 1);
                    if (Alphabet) sRetuen[i] = gs.Alphabet;
                    else sRetuen[i] = gs.Gengo;
                    i++;
                }
            }
            catch { }

            return sRetuen;
        }

        /// <summary>
        /// Reverses ChangeWareki's default padded form by fixed positions: era name at chars 0-1,
        /// year at 2-3, month at 5-6 and day at 8-9. For "平成31年04月30日", 31 + 1989 - 1 = 2019, so
        /// the result is 2019/04/30. Only era names match, not letters. An unknown era, a short
        /// string or a non-number returns the formatted DateTime.MinValue.
        /// </summary>
        public string ChangeSeireki(string wareki)
        {
            string sRetuen = DateTime.MinValue.ToString("yyyy/MM/dd");
            try
            {
                string gengo = wareki.Substring(0, 2);
                foreach (GengoSetting gs in GengoSettings)
                {
                    if (gs.Gengo == gengo)
                    {
                        int iWareki = int.Parse(wareki.Substring(2, 2));
                        int iMonth = int.Parse(wareki.Substring(5, 2));
                        int iDay = int.Parse(wareki.Substring(8, 2));
                        sRetuen = ((iWareki + gs.StartYmd.Year - 1) * 10000 + iMonth * 100 + iDay).ToString("0000/00/00");
                        break;
                    }
                }
            }
            catch { }

            return sRetuen;
        }

        /// <summary>
        /// Describes one era. StartYmd is its first day, Gengo is the name that ChangeWareki writes
        /// and ChangeSeireki matches, and Alphabet is the prefix used when letters are requested.
        /// </summary>
        public class GengoSetting
        {
            public DateTime StartYmd;
            public string Gengo;
            public string PrintString;
            public string Romaji;
            public string Alphabet;
        }

        /// <summary>
        /// Fills a pattern from the era date of Ymd. "ggg" becomes the era name, or else "g"
        /// becomes the letter. "ee" and "e" give the padded and plain era year, and "mm"/"m" and
        /// "dd"/"d" do the same for month and day. Replacement runs in that order and is
        /// case-sensitive, so "2020/06/15" with "ge.m.d" gives "R2.6.15".
        /// </summary>
        public string Format(string Ymd, string fmt)
        {
            string sRetuen = "";
            try
            {
                // The era name and year are cut from ChangeWareki's padded output, which assumes a
                // two-character name and a two-digit year.
                string sGengo = ChangeWareki(Ymd).Substring(0, 2);
                string sAlphabet = ChangeWareki(Ymd, true).Substring(0, 1);
                int iWareki = int.Parse(ChangeWareki(Ymd).Substring(2, 2));
                // An unparsable Ymd throws here, so the result stays empty even though
                // ChangeWareki returned its fallback string.
                int iMonth = DateTime.Parse(Ymd).Month;
                int iDay = DateTime.Parse(Ymd).Day;
                sRetuen = fmt;
                if (sRetuen.Contains("ggg")) sRetuen = sRetuen.Replace("ggg", sGengo);
                else if (sRetuen.Contains("g")) sRetuen = sRetuen.Replace("g", sAlphabet);
                if (sRetuen.Contains("ee")) sRetuen = sRetuen.Replace("ee", iWareki.ToString("00"));
                else if (sRetuen.Contains("e")) sRetuen = sRetuen.Replace("e", iWareki.ToString());
                if (sRetuen.Contains("mm")) sRetuen = sRetuen.Replace("mm", iMonth.ToString("00"));
                else if (sRetuen.Contains("m")) sRetuen = sRetuen.Replace("m", iMonth.ToString());
                if (sRetuen.Contains("dd")) sRetuen = sRetuen.Replace("dd", iDay.ToString("00"));
                else if (sRetuen.Contains("d")) sRetuen = sRetuen.Replace("d", iDay.ToString());
            }
            catch { }

            return sRetuen;
        }
    }
}
