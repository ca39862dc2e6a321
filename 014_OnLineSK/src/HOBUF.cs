/*
 * HOBUF holds one insurance record, the kinds coming from getShuruiStr's labels such as 国保 and
 * 後期高齢, and moves it to and from a tagged text form. ImportSeStr parses that text with TagStream
 * into the public fields, and ExportSeStr writes them back along with extra date tags that the
 * import does not read. The ho_logic list of numeric codes is the shared state behind
 * KougakuTekiyouKubun, which maps code combinations to an A or B string and back through
 * HoLogicDelete and AddHoLogic. CHobetu packs a number and a family flag into one value and looks
 * up its kind in a static table filled once from SBFutan.dll. HOBUFSeiho is a plain record;
 * ExportSeStr reads the entry of seihoList chosen by seihoIdx.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace OnLineSK
{
    /// <summary>
    /// @(^-^)@    P݌^[fBO
    /// </summary>
    public class HOBUF
    {
        /// <summary>
        /// n/31 16Jݏ
        /// </summary>
        private const int MAX_HIHOBAN = 127;

        /// <summary>
        /// ho7
        /// </summary>
        private const int MAX_HO_SEIKYU = 7;

        /// <summary>
        /// ho8
        /// </summary>
        private const int MAX_HO_RESERVE = 8;

        /// <summary>
        /// HO8
        /// </summary>
        private const int MAX_HOKENGROUP_NO = 8;

        /// <summary>
        /// Oҏ񃁃b 10
        /// </summary>
        private const int MAX_HO_LOGIC = 10;

        /// <summary>
        /// i31 16j
        /// </summary>
        private const int MAX_PNAME_LEN = 31;

        /// <summary>
        /// Zi Htp ApΉ 128
        /// </summary>
        private const int MAX_ADDRESS_LEN = 128;

        /// <summary>
        /// Id-C 32
        /// </summary>
        private const int MAX_HOKENSHA_NAME = 32;

        /// <summary>
        /// t O@\eʒu`(^-^)/
        /// </summary>
        public byte ho_flag;

        /// <summary>
        /// ho
        /// </summary>
        public string ho_no;
        
        /// <summary>
        /// Filled from TG_H_HO_HIHONO by ImportSeStr and emptied by Clear; ExportSeStr passes true
        /// as SetValue's third argument for it, as it does for the other free-text fields.
        /// </summary>
        public string ho_hihono;

        /// <summary>
        /// ^eSͯ
        /// </summary>
        public byte hmode; 

        /// <summary>
        /// ł݂
        /// </summary>
        public byte ho_seq; 

        /// <summary>
        /// Kp
        /// </summary>
        public DateTime ho_kaishi;

        /// <summary>
        /// Kp₷
        /// </summary>
        public DateTime ho_shuuryou;

        /// <summary>
        /// ȗ
        /// </summary>
        public byte ho_jikoritu;

        /// <summary>
        /// Rȗ
        /// </summary>
        public byte ho_jikoritu2;

        /// <summary>
        /// 茸W
        /// </summary>
        public byte ho_genmen;

        /// <summary>
        /// ^x
        /// </summary>
        public byte ho_genritu;

        /// <summary>
        /// XpԍiԍACXϑ{LbVj
        /// </summary>
        public string ho_genno;

        /// <summary>
        /// XR[hNi
        /// </summary>
        public uint ho_jikogen;

        /// <summary>
        /// R
        /// </summary>
        public uint ho_jikogen2;

        /// <summary>
        /// z
        /// </summary>
        public uint ho_gengaku;

        /// <summary>
        /// v錸Z
        /// </summary>
        public float ho_kansan;

        /// <summary>
        /// 00209R[h CR[h
        /// </summary>
        public uint hrecno;
        public uint h_oldrecno;

        /// <summary>
        /// {lO 09.3.19 Du[X
        /// </summary>
        public string ho_hihoname;

        /// <summary>
        /// ҏZ
        /// </summary>
        public string ho_address; 

        /// <summary>
        /// Idҏ 09.3.19 Du[X
        /// </summary>
        public string ho_hokenshaname;

        /// <summary>
        /// W݌ Z
        /// </summary>
        public string ho_jsadd; 

        /// <summary>
        /// W݌
        /// </summary>
        public string ho_jsname;

        /// <summary>
        /// Index into seihoList of the entry whose period ExportSeStr writes, with -1 meaning none.
        /// As an int field it starts at 0, so with a non-empty seihoList the first entry is written
        /// unless it is set to -1. A value at or beyond seihoList.Count makes ExportSeStr throw
        /// ArgumentOutOfRangeException.
        /// </summary>
        public int seihoIdx;

        /// <summary>
        /// Replaced by a new TagStream on every ImportSeStr and ExportSeStr call, so it holds only
        /// the last stream parsed or built; MemberwiseClone in Clone shares it with the copy.
        /// </summary>
        private TagStream ts;

        /// <summary>
        /// ZgZpioI`[𑗎M邩̃Ct
        /// </summary>
        public byte ho_option;

        /// <summary>
        /// The getter tests its rules in order and the first match wins, so a record holding codes
        /// from several rules gets the earliest one. Code 10114 turns any A rule into A06 and any B
        /// rule into B08. Example: ho_logic {10095, 10114} meets the A02 pair with 10114 and
        /// returns A06, {10095} alone returns A02, and a list with no matching code returns an
        /// empty string.
        /// </summary>
        public string KougakuTekiyouKubun
        {
            get
            {
                if ((ho_logic.Contains(10094) || ho_logic.Contains(10069)) && (ho_logic.Contains(10114)))
                    return "A06";
                if ((ho_logic.Contains(10094) || ho_logic.Contains(10069)) && !(ho_logic.Contains(10114)))
                    return "A01";
                if ((ho_logic.Contains(10095) || ho_logic.Contains(10082)) && (ho_logic.Contains(10114)))
                    return "A06";
                if ((ho_logic.Contains(10095) || ho_logic.Contains(10082)) && !(ho_logic.Contains(10114)))
                    return "A02";
                if ((ho_logic.Contains(10096) || ho_logic.Contains(10071)) && (ho_logic.Contains(10114)))
                    return "A06";
                if ((ho_logic.Contains(10096) || ho_logic.Contains(10071)) && !(ho_logic.Contains(10114)))
                    return "A03";
                if ((ho_logic.Contains(10097) || ho_logic.Contains(10083)) && (ho_logic.Contains(10114)))
                    return "A06";
                if ((ho_logic.Contains(10097) || ho_logic.Contains(10083)) && !(ho_logic.Contains(10114)))
                    return "A04";
                // 10072 counts for the A rules only when ho_shurui.Hobetu is not 39. With Hobetu
                // 39 and code 10072 (and no 10049), the tests fall through to the B06/B08 rules
                // further down.
                if ((ho_logic.Contains(10098) || ho_logic.Contains(10070) || (ho_shurui.Hobetu != 39 && ho_logic.Contains(10072))) && (ho_logic.Contains(10114)))
                    return "A06";
                if ((ho_logic.Contains(10098) || ho_logic.Contains(10070) || (ho_shurui.Hobetu != 39 && ho_logic.Contains(10072))) && !(ho_logic.Contains(10114)))
                    return "A05";
                // Once no A rule has matched, 10049 is tested before every other B rule, so it
                // gives B07 even when 10114 or another B code is present.
                if (ho_logic.Contains(10049))
                    return "B07";
                // Code 10099 with no earlier match gives an empty string, the same result as no
                // match at all.
                if (ho_logic.Contains(10099) || ho_logic.Contains(10069))
                    return "";
                if (ho_logic.Contains(10110) && (ho_logic.Contains(10114)))
                    return "B08";
                if (ho_logic.Contains(10110) && !(ho_logic.Contains(10114)))
                    return "B01";
                if (ho_logic.Contains(10111) && (ho_logic.Contains(10114)))
                    return "B08";
                if (ho_logic.Contains(10111) && !(ho_logic.Contains(10114)))
                    return "B02";
                if (ho_logic.Contains(10112) && (ho_logic.Contains(10114)))
                    return "B08";
                if (ho_logic.Contains(10112) && !(ho_logic.Contains(10114)))
                    return "B03";
                if ((ho_logic.Contains(10100) || ho_logic.Contains(10071)) && (ho_logic.Contains(10114)))
                    return "B08";
                // For 10100 or 10071 without 10114, the result depends on ho_kaishi: a start on or
                // after the cutoff date gives B10, and an earlier one gives B04. A default
                // ho_kaishi (year 1) therefore gives B04.
                if ((ho_logic.Contains(10100) || ho_logic.Contains(10071)) && (ho_logic.Contains(10114)==false) && (ho_kaishi >= new DateTime(2022, 10, 1)))
                    return "B10";
                if ((ho_logic.Contains(10100) || ho_logic.Contains(10071)) && (ho_logic.Contains(10114) == false) && (ho_kaishi < new DateTime(2022, 10, 1)))
                    return "B04";
                if ((ho_logic.Contains(10101) || ho_logic.Contains(10070)) && (ho_logic.Contains(10114)))
                    return "B08";
                if ((ho_logic.Contains(10101) || ho_logic.Contains(10070)) && !(ho_logic.Contains(10114)))
                    return "B05";
                if ((ho_logic.Contains(10102) || ho_logic.Contains(10072)) && (ho_logic.Contains(10114)))
                    return "B08";
                if ((ho_logic.Contains(10102) || ho_logic.Contains(10072)) && !(ho_logic.Contains(10114)))
                    return "B06";
                if (ho_logic.Contains(10117))
                    return "B09";
                return "";
            }
            // The setter first removes every code the getter reads, plus some others, and then
            // adds the codes for the new value. An unknown string, including an empty one, leaves
            // those codes removed and adds nothing. Reading back gives the written value for each
            // handled string except B04 and B10. Both of those store 10100 and come back as B10 or
            // B04 depending on ho_kaishi.
            set
            {
                HoLogicDelete(10000, 10000);
                HoLogicDelete(10002, 10002);
                HoLogicDelete(10114, 10114);
                HoLogicDelete(10049, 10049);
                HoLogicDelete(10051, 10051);
                HoLogicDelete(10056, 10056);
                // Each range is inclusive; 10069 to 10072 removes four codes.
                HoLogicDelete(10069, 10072);
                HoLogicDelete(10080, 10083);
                HoLogicDelete(10094, 10102);
                HoLogicDelete(10104, 10107);
                HoLogicDelete(10110, 10112);
                HoLogicDelete(10117, 10117);
                if (value == "A01")
                {
                    AddHoLogic(10094);
                }
                else if (value == "A02")
                {
                    AddHoLogic(10095);
                }
                else if (value == "A03")
                {
                    AddHoLogic(10096);
                }
                else if (value == "A04")
                {
                    AddHoLogic(10097);
                }
                else if (value == "A05")
                {
                    AddHoLogic(10098);
                }
                else if (value == "A06")
                {
                    // A06 is stored as the A05 code plus 10114, matching how the getter promotes
                    // any A rule when 10114 is present; B08 below does the same with the B06 code.
                    AddHoLogic(10098);
                    AddHoLogic(10114);
                }
                else if (value == "B01")
                {
                    AddHoLogic(10110);
                }
                else if (value == "B02")
                {
                    AddHoLogic(10111);
                }
                else if (value == "B03")
                {
                    AddHoLogic(10112);
                }
                else if ((value == "B04") || (value == "B10"))
                {
                    // B04 and B10 share code 10100; the getter tells them apart only by ho_kaishi.
                    AddHoLogic(10100);
                }
                else if (value == "B05")
                {
                    AddHoLogic(10101);
                }
                else if (value == "B06")
                {
                    AddHoLogic(10102);
                }
                else if (value == "B07")
                {
                    // B07 also stores 10102, but the getter tests 10049 before the B06 rule, so
                    // the value reads back as B07.
                    AddHoLogic(10102);
                    AddHoLogic(10049);
                }
                else if (value == "B08")
                {
                    AddHoLogic(10102);
                    AddHoLogic(10114);
                }
                else if (value == "B09")
                {
                    AddHoLogic(10117);
                }
            }
        }

        /// <summary>
        /// Removes each code from start to end inclusive, and a start above end removes nothing.
        /// IndexOf finds only the first occurrence, so a code that appears twice, which can happen
        /// after ImportSeStr appends, keeps one copy. end must be below ushort.MaxValue: at 65535
        /// the ushort counter wraps to 0 and i &lt;= end never becomes false.
        /// </summary>
        public void HoLogicDelete(ushort start, ushort end)
        {
            for (ushort i = start; i <= end; i++)
            {
                int index = ho_logic.IndexOf(i);
                if (index != -1)
                {
                    ho_logic.RemoveAt(index);
                }
            }
        }

        /// <summary>
        /// Adds a code only if it is absent and then re-sorts, so codes added this way keep
        /// ho_logic ascending and free of repeats. Codes appended by ImportSeStr keep their input
        /// order until the next sort here.
        /// </summary>
        public void AddHoLogic(ushort logic)
        {
            if (!ho_logic.Contains(logic))
            {
                ho_logic.Add(logic);
                ho_logic.Sort();
            }
        }

        /// <summary>
        /// Each HOBUF gets its own CHobetu, and Clone gives the copy a new one, so changing one
        /// record's number does not reach the other.
        /// </summary>
        public CHobetu ho_shurui = new CHobetu();

        /// <summary>
        /// `FbN
        /// </summary>
        public byte[] ho_check = new byte[3];

        /// <summary>
        /// \Ί݊
        /// </summary>
        public byte[] ho_reserve = new byte[MAX_HO_RESERVE];

        /// <summary>
        /// ³N[hQ
        /// </summary>
        public byte[] ho_seikyu = new byte[MAX_HO_SEIKYU];

        /// <summary>
        /// Oq
        /// </summary>
        public List<ushort> ho_logic = new List<ushort>();

        /// <summary>
        /// Clone copies exactly MAX_HO_LOGIC (10) bytes from it, so the array must stay at least
        /// that long.
        /// </summary>
        public byte[] ho_data = new byte[MAX_HO_LOGIC];

        /// <summary>
        /// W݌Ix
        /// </summary>
        public DateTime gendoKaishibi = new DateTime();
        /// <summary>
        /// These dates default to year 1 and are never set by ImportSeStr. ExportSeStr writes each
        /// one only when its year is 1900 or later and deletes its tag otherwise.
        /// </summary>
        public DateTime gendoShuryobi = new DateTime();
        public DateTime gendoCertificate = new DateTime();
        public DateTime choukiCertificate = new DateTime();
        public DateTime choukiKaishibi = new DateTime();
        public DateTime choukiShuryobi = new DateTime();
        public DateTime koureiKaishibi = new DateTime();
        public DateTime koureiShuryobi = new DateTime();
        public DateTime koureiCertificate = new DateTime();
        public DateTime hihoCertificate = new DateTime();

        /// <summary>
        /// ExportSeStr writes these to the _5 tags only when the year is after 1900; unlike the
        /// dates above, no tag is deleted when they are unset.
        /// </summary>
        public DateTime shikakukaishi = new DateTime();
        public DateTime shikakushuuryou = new DateTime();

        /// <summary>
        /// Clone gives the copy a new list that holds the same HOBUFSeiho objects, so editing an
        /// entry through either record changes it for both.
        /// </summary>
        public List<HOBUFSeiho> seihoList = new List<HOBUFSeiho>();
        public byte[] ho_checkrireki = new byte[3];      /* `FbN */

        public HOBUF()
        {
        }

        /// <summary>
        /// Parses a tagged string straight away; a null or empty string leaves every field at its
        /// initial value.
        /// </summary>
        public HOBUF(string sestr)
        {
            ImportSeStr(sestr);
        }

        /// <summary>
        /// Replaces the caller's variable with a new object. MemberwiseClone copies every field
        /// first, then the arrays, lists and ho_shurui are swapped for new copies so that later
        /// changes to them stay separate. Strings and DateTime values need no copy. hobetuno and
        /// kazoku are the only instance fields of CHobetu, so copying those two reproduces it. The
        /// array copies use fixed lengths, so each array must still have its declared size.
        /// </summary>
        public void Clone(ref HOBUF to)
        {
            to = (HOBUF)MemberwiseClone();
            to.ho_shurui = new CHobetu();
            to.ho_shurui.hobetuno = this.ho_shurui.hobetuno;
            to.ho_shurui.kazoku = this.ho_shurui.kazoku;
            to.ho_hihono = this.ho_hihono;
            to.ho_check = new byte[3];
            Array.Copy(this.ho_check, to.ho_check, 3);
            to.ho_reserve = new byte[MAX_HO_RESERVE];
            Array.Copy(this.ho_reserve, to.ho_reserve, MAX_HO_RESERVE);
            to.ho_seikyu = new byte[MAX_HO_SEIKYU];
            Array.Copy(this.ho_seikyu, to.ho_seikyu, MAX_HO_SEIKYU);
            to.ho_logic = new List<ushort>();
            to.ho_logic.AddRange(this.ho_logic);
            to.ho_data = new byte[MAX_HO_LOGIC];
            Array.Copy(this.ho_data, to.ho_data, MAX_HO_LOGIC);
            to.ho_checkrireki = new byte[3];
            Array.Copy(this.ho_checkrireki, to.ho_checkrireki, 3);
            to.seihoList = new List<HOBUFSeiho>();
            to.seihoList.AddRange(this.seihoList);
        }

        /// <summary>
        /// Resets exactly the fields that ImportSeStr parses. It must run before an object is
        /// reused for a new import, because the import appends to ho_logic. Other fields stay as
        /// they are, such as ho_jikoritu2, ho_flag, the certificate dates, seihoList and the byte
        /// arrays. ho_jikoritu becomes 128, which GetJikoritsu returns unchanged.
        /// </summary>
        public void Clear()
        {
            ho_shurui.setHobetu(0);
            ho_no = "";
            ho_hihono = "";
            ho_kaishi = new DateTime();
            ho_shuuryou = new DateTime();
            ho_jikoritu = MAX_ADDRESS_LEN;
            ho_genmen = 0;
            ho_genritu = 0;
            ho_genno = "";
            ho_jikogen = 0;
            ho_jikogen2 = 0;
            ho_gengaku = 0;
            ho_kansan = 0;
            ho_seq = 0;
            hrecno = 0;
            ho_logic.Clear();
            ho_hihoname = "";
            ho_hokenshaname = "";
        }

        /// <summary>
        /// Null or empty input returns at once with no field changed. Otherwise each tag overwrites
        /// its field. The two date tags are parsed only when present; a parse failure is logged and
        /// keeps the previous date. The certificate, period and seiho dates written by ExportSeStr
        /// are not read here, so they do not survive a round trip through the string.
        /// </summary>
        public void ImportSeStr(string sestr)
        {
            if (string.IsNullOrEmpty(sestr))
            {
                return;
            }

            ts = new TagStream(sestr);
            // The tag holds the packed value from CHobetu.getHobetu, and setHobetu splits it back
            // into number and family flag: 79 gives hobetuno 39 and kazoku 1.
            ho_shurui.setHobetu(Util.ToUInt(ts.GetValue("TG_H_HO_SHURUI")));
            ho_no = ts.GetValue("TG_H_HO_NO");
            ho_hihono = ts.GetValue("TG_H_HO_HIHONO");
            string stemp;

            stemp = ts.GetValue("TG_H_HO_KAISHI");
            if (stemp != null)
            {
                try
                {
                    ho_kaishi = Util.ToDateTime(stemp);
                }
                catch (Exception e)
                {
                    Logger.ErrOut("ho_kaishi conv error value=" + stemp + " errmsg=" + e.Message);
                }
            }
            stemp = ts.GetValue("TG_H_HO_SHUURYOU");
            if (stemp != null)
            {
                try
                {
                    ho_shuuryou = Util.ToDateTime(stemp);
                }
                catch (Exception e)
                {
                    Logger.ErrOut("ho_shuuryou conv error value=" + stemp + " errmsg=" + e.Message);
                }
            }

            ho_jikoritu = Util.ToByte(ts.GetValue("TG_H_HO_JIKORITU"));
            ho_genmen = Util.ToByte(ts.GetValue("TG_H_HO_GENMEN"));
            ho_genritu = Util.ToByte(ts.GetValue("TG_H_HO_GENRITU"));
            ho_genno = ts.GetValue("TG_H_HO_GENNO");
            ho_jikogen = Util.ToUInt(ts.GetValue("TG_H_HO_JIKOGEN"));
            ho_jikogen2 = Util.ToUInt(ts.GetValue("TG_H_HO_JIKOGE2"));
            ho_gengaku = Util.ToUInt(ts.GetValue("TG_H_HO_GENGAKU"));
            ho_kansan = Util.ToFloat(ts.GetValue("TG_H_HO_KANSAN"));
            ho_seq = Util.ToByte(ts.GetValue("TG_H_HO_SEQ"));
            hrecno = Util.ToUInt(ts.GetValue("TG_H_HO_RECNO"));

            // Codes are space-separated and a 0 ends the list. Empty tokens and an absent tag are
            // skipped, and ushort.Parse throws on any non-numeric token. Codes are appended to
            // what is already in ho_logic, so a second import duplicates them unless Clear runs
            // first.
            string[] hologgen = (ts.GetValue("TG_H_HO_LOGIC") ?? "").Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
            foreach (string hoittem in hologgen)
            {
                ushort hoit = ushort.Parse(hoittem);
                if (hoit == 0)
                {
                    break;
                }
                ho_logic.Add(hoit);
            }
            ho_hihoname = ts.GetValue("TG_H_HO_HIHONAME");
            ho_hokenshaname = ts.GetValue("TG_H_HO_HONAME");
        }

        /// <summary>
        /// Builds a fresh TagStream each time, so only tags set here reach the output, and the
        /// DeleteTag calls act on this new stream. Dates are written as year, month and day
        /// separated by spaces, without leading zeros.
        /// </summary>
        public string ExportSeStr()
        {
            ts = new TagStream();

            ts.SetValue("TG_H_HO_SHURUI", ho_shurui.getHobetu().ToString());
            ts.SetValue("TG_H_HO_NO", ho_no, true);
            ts.SetValue("TG_H_HO_HIHONO", ho_hihono, true);
            // A start date in year 1900 or earlier, including the default year 1, is written as
            // fixed placeholder text; the end date below uses different placeholder text.
            if (ho_kaishi.Year <= 1900)
            {
                ts.SetValue("TG_H_HO_KAISHI", "1900 0 0");
            }
            else
            {
                ts.SetValue("TG_H_HO_KAISHI", ho_kaishi.ToString("yyyy M d"));
            }
            if (ho_shuuryou.Year <= 1900)
            {
                ts.SetValue("TG_H_HO_SHUURYOU", "2155 255 255");
            }
            else
            {
                ts.SetValue("TG_H_HO_SHUURYOU", ho_shuuryou.ToString("yyyy M d"));
            }

            if (shikakukaishi.Year > 1900)
            {
                ts.SetValue("TG_H_HO_KAISHI_5", shikakukaishi.ToString("yyyy M d"));
            }
            if (shikakushuuryou.Year > 1900)
            {
                ts.SetValue("TG_H_HO_SHUURYOU_5", shikakushuuryou.ToString("yyyy M d"));
            }

            ts.SetValue("TG_H_HO_JIKORITU", ho_jikoritu.ToString());
            ts.SetValue("TG_H_HO_GENMEN", ho_genmen.ToString());
            ts.SetValue("TG_H_HO_GENRITU", ho_genritu.ToString());
            ts.SetValue("TG_H_HO_GENNO", ho_genno, true);
            ts.SetValue("TG_H_HO_JIKOGEN", ho_jikogen.ToString());
            ts.SetValue("TG_H_HO_JIKOGE2", ho_jikogen2.ToString());
            ts.SetValue("TG_H_HO_GENGAKU", ho_gengaku.ToString());
            ts.SetValue("TG_H_HO_KANSAN", ho_kansan.ToString());
            ts.SetValue("TG_H_HO_SEQ", ho_seq.ToString());
            ts.SetValue("TG_H_HO_RECNO", hrecno.ToString());
            // Codes are joined with single spaces in list order, with no trailing 0, and an empty
            // list writes an empty value. ImportSeStr stops at a 0 or at the end, so both forms
            // read back the same.
            string loggen = "";
            foreach (ushort log in ho_logic)
            {
                if (loggen != "")
                {
                    loggen += " ";
                }
                loggen += log;
            }
            ts.SetValue("TG_H_HO_LOGIC", loggen);
            ts.SetValue("TG_H_HO_HIHONAME", ho_hihoname, true);
            ts.SetValue("TG_H_HO_HONAME", ho_hokenshaname, true);

            // gendoCertificate is written under two tags, here and as TG_H_HO_KOUFU_2 below;
            // choukiCertificate likewise appears as both TG_H_HO_CHOKIKAISHI and TG_H_HO_KOUFU_3.
            if (gendoCertificate.Year >= 1900)
                ts.SetValue("TG_H_HO_GENDOKAISHI", gendoCertificate.ToString("yyyy M d"));
            else
                ts.DeleteTag("TG_H_HO_GENDOKAISHI");
            if (choukiCertificate.Year >= 1900)
                ts.SetValue("TG_H_HO_CHOKIKAISHI", choukiCertificate.ToString("yyyy M d"));
            else
                ts.DeleteTag("TG_H_HO_CHOKIKAISHI");
            if (hihoCertificate.Year >= 1900)
                ts.SetValue("TG_H_HO_KOUFU", hihoCertificate.ToString("yyyy M d"));
            else
                ts.DeleteTag("TG_H_HO_KOUFU");
            if (koureiCertificate.Year >= 1900)
                ts.SetValue("TG_H_HO_KOUFU_1", koureiCertificate.ToString("yyyy M d"));
            else
                ts.DeleteTag("TG_H_HO_KOUFU_1");
            if (koureiKaishibi.Year >= 1900)
                ts.SetValue("TG_H_HO_KAISHI_1", koureiKaishibi.ToString("yyyy M d"));
            else
                ts.DeleteTag("TG_H_HO_KAISHI_1");
            if (koureiShuryobi.Year >= 1900)
                ts.SetValue("TG_H_HO_SHUURYOU_1", koureiShuryobi.ToString("yyyy M d"));
            else
                ts.DeleteTag("TG_H_HO_SHUURYOU_1");

            if (gendoCertificate.Year >= 1900)
                ts.SetValue("TG_H_HO_KOUFU_2", gendoCertificate.ToString("yyyy M d"));
            else
                ts.DeleteTag("TG_H_HO_KOUFU_2");
            if (gendoKaishibi.Year >= 1900)
                ts.SetValue("TG_H_HO_KAISHI_2", gendoKaishibi.ToString("yyyy M d"));
            else
                ts.DeleteTag("TG_H_HO_KAISHI_2");
            if (gendoShuryobi.Year >= 1900)
                ts.SetValue("TG_H_HO_SHUURYOU_2", gendoShuryobi.ToString("yyyy M d"));
            else
                ts.DeleteTag("TG_H_HO_SHUURYOU_2");

            if (choukiCertificate.Year >= 1900)
                ts.SetValue("TG_H_HO_KOUFU_3", choukiCertificate.ToString("yyyy M d"));
            else
                ts.DeleteTag("TG_H_HO_KOUFU_3");
            if (choukiKaishibi.Year >= 1900)
                ts.SetValue("TG_H_HO_KAISHI_3", choukiKaishibi.ToString("yyyy M d"));
            else
                ts.DeleteTag("TG_H_HO_KAISHI_3");
            if (choukiShuryobi.Year >= 1900)
                ts.SetValue("TG_H_HO_SHUURYOU_3", choukiShuryobi.ToString("yyyy M d"));
            else
                ts.DeleteTag("TG_H_HO_SHUURYOU_3");

            // seihoIdx must be -1 or a valid index whenever seihoList has entries; with an empty
            // list the index is not read and the _4 tags are left out.
            if ((seihoIdx!=-1) && (seihoList.Count>0))
            {
                if (seihoList[seihoIdx].seihoKaishi.Year >= 1900)
                    ts.SetValue("TG_H_HO_KAISHI_4", seihoList[seihoIdx].seihoKaishi.ToString("yyyy M d"));
                else
                    ts.DeleteTag("TG_H_HO_KAISHI_4");
                if (seihoList[seihoIdx].seihoShuryo.Year >= 1900)
                    ts.SetValue("TG_H_HO_SHUURYOU_4", seihoList[seihoIdx].seihoShuryo.ToString("yyyy M d"));
                else
                    ts.DeleteTag("TG_H_HO_SHUURYOU_4");
            }
            else
            {
                ts.DeleteTag("TG_H_HO_KAISHI_4");
                ts.DeleteTag("TG_H_HO_SHUURYOU_4");

            }
            return ts.OutString();
        }

        /// <summary>
        /// Values above 128 have 128 taken off, so 150 gives 22; 128 and below are returned
        /// unchanged.
        /// </summary>
        public byte GetJikoritsu()
        {
            if (ho_jikoritu > MAX_ADDRESS_LEN)
            {
                return (byte)(ho_jikoritu - 128);
            }
            else
            {
                return ho_jikoritu;
            }
        }

        /// <summary>
        /// Treats bit 0x10 of ho_genmen as a flag. The setter changes only that bit: with ho_genmen
        /// 0x03, true gives 0x13 and false gives 0x03 again.
        /// </summary>
        public bool Marucho
        {
            get
            {
                if ((ho_genmen & 0x10) != 0)
                {
                    return true;
                }
                return false;
            }
            set
            {
                if (value)
                {
                    this.ho_genmen = (byte)(0x10 | this.ho_genmen);
                }
                else
                {
                    this.ho_genmen = (byte)(~0x10 & this.ho_genmen);
                }
            }
        }
    }

    /// <summary>
    /// 種別番号クラス
    /// </summary>
    public class CHobetu
    {
        /// <summary>
        /// 種別番号
        /// </summary>
        public uint hobetuno;

        /// <summary>
        /// 家族フラグ
        /// </summary>
        public int kazoku;

        /// <summary>
        /// Static table from number to kind, shared by every CHobetu and filled by Init; a later
        /// entry for the same number overwrites an earlier one.
        /// </summary>
        private static Dictionary<int, int> dictShurui = new Dictionary<int, int>();
        private static int hobetusize = 4;

        /// <summary>
        /// These SBFutan.dll entry points supply the table size and, for each index, the number and
        /// its kind. The DLL must be loadable when getShurui first runs, or the native call throws.
        /// </summary>
        [System.Runtime.InteropServices.DllImport("SBFutan.dll")]
        private static extern int SBF_HN_GetNumber();

        [System.Runtime.InteropServices.DllImport("SBFutan.dll")]
        private static extern int SBF_HN_GetHobetu(int no);

        [System.Runtime.InteropServices.DllImport("SBFutan.dll")]
        private static extern byte SBF_HN_GetHoshurui2(int no);

        /// <summary>
        /// Packs the number and flag into one value: hobetuno 39 with kazoku 1 gives 79. kazoku
        /// must be 0 or 1 for setHobetu to split the value back the same way.
        /// </summary>
        public uint getHobetu()
        {
            return (uint)((hobetuno << 1) + kazoku);
        }

        /// <summary>
        /// The high bits become hobetuno and the lowest bit becomes kazoku, so 78 gives 39 and 0.
        /// </summary>
        public void setHobetu(uint value)
        {
            hobetuno = value >> 1;
            kazoku = (int)value % 2;
        }

        public uint Hobetu
        {
            get
            {
                return hobetuno;
            }
        }

        /// <summary>
        /// Loads the table on first use and returns 0 for a number it does not hold. A cleared
        /// record (Clear sets 0) therefore reads as kind 0 unless the table lists number 0.
        /// </summary>
        public short getShurui()
        {
            Init();
            if (!dictShurui.ContainsKey((int)hobetuno))
            {
                return 0;
            }
            return (short)dictShurui[(int)hobetuno];
        }

        /// <summary>
        /// True only for kinds 1, 2, 3 and 12; an unknown number gives kind 0 and so false.
        /// </summary>
        public bool IsShuhoken()
        {
            short shurui = getShurui();
            if (shurui == 1 || shurui == 2 || shurui == 3 || shurui == 12)
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// A kind without a label, including 0 for an unknown number, comes back as its number in
        /// text.
        /// </summary>
        public string getShuruiStr()
        {
            short shurui = getShurui();
            switch (shurui)
            {
                case 1:
                    return "国保";
                case 2:
                    return "協会けんぽ";
                case 3:
                    return "退職者国保";
                case 5:
                    return "国公費";
                case 10:
                    return "その他";
                case 11:
                    return "地域公費";
                case 12:
                    return "後期高齢";
                default:
                    return shurui.ToString();
            }
        }

        /// <summary>
        /// Skips the load once the table holds any entry; if the DLL reports no entries, the load
        /// is tried again on every call.
        /// </summary>
        private static void Init()
        {
            if (dictShurui.Count > 0)
            {
                return;
            }

            // Indexes run from 0 to the count minus 1, and for each one the number and its kind
            // are read as a pair.
            int max = SBF_HN_GetNumber();
            for (int i = 0; i < max; i++)
            {
                int hobetu = SBF_HN_GetHobetu(i);
                int shurui = SBF_HN_GetHoshurui2(i);
                dictShurui[hobetu] = shurui;
            }
        }
    }

    /// <summary>
    /// Plain record of text fields and two dates; ExportSeStr reads only seihoKaishi and
    /// seihoShuryo from it.
    /// </summary>
    public class HOBUFSeiho
    {
        public string sTicketType;
        public string sIssueNumber;
        public string sMedicalTreatmentMonth;
        public string sDesignatedMedicalInstitutionCode;
        public string sDesignatedMedicalInstitutionFlag;
        public string sDesignatedMedicalInstitutionName;
        public string sPrescriptionIssuerMedicalInstitutionCode;
        public string sPrescriptionIssuerMedicalInstitutionName;
        public string sInjuryName1;
        public string sInjuryName2;
        public string sInjuryName3;
        public string sMedicalTreatmentType;
        public int sSelfPayAmount = 0;
        public string sDistrictContactName;
        public string sHandlingContactName;
        public string sSingleOrCombinedUse;
        public string sStatusOfSocialInsurance;
        public string sConsistencyFlag;
        public string sStatusOfInfecton;
        public string sStatusOfElderlyMedicalCare;
        public string sStatusOfPrefecturalExpenses;
        public string sRemarks1;
        public string sRemarks2;
        public string sRemarks3;

        /// <summary>
        /// The default year 1 counts as unset: ExportSeStr writes these only when the year is 1900
        /// or later.
        /// </summary>
        public DateTime seihoKaishi = new DateTime();
        public DateTime seihoShuryo = new DateTime();
    }
}
