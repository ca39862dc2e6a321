using System;
using System.Globalization;
using System.IO;
using System.Threading;
using System.Xml;

namespace OnLineSK
{
    /// <summary>
    /// Helpers shared by the readers, writers and buffers: reading values out of the reply XML,
    /// converting the tag-string values of PERB and HOBUF, the storage folders and the ZIP replies.
    /// </summary>
    public static class Util
    {
        /// <summary>
        /// 比較モード (OnLineSKBase.SetCompareMode)
        /// </summary>
        private static int compareMode = 0;

        public static void SetComparMode(int mode)
        {
            compareMode = mode;
        }

        #region XMLの値

        /// <summary>
        /// Text of the node found by xpath under node, or null when node or the element is missing.
        /// </summary>
        public static string NodeValueStr(XmlNode node, string xpath)
        {
            if (node == null)
            {
                return null;
            }
            XmlNode n = node.SelectSingleNode(xpath);
            if (n == null)
            {
                return null;
            }
            return n.InnerText;
        }

        public static string NodeValueStr(XmlNode node, string xpath, string defaultValue)
        {
            string str = NodeValueStr(node, xpath);
            return (str == null) ? defaultValue : str;
        }

        /// <summary>
        /// The element as a number; a missing or non-numeric element gives defaultValue.
        /// </summary>
        public static int NodeValueInt(XmlNode node, string xpath, int defaultValue)
        {
            int value;
            if (int.TryParse(NodeValueStr(node, xpath), out value))
            {
                return value;
            }
            return defaultValue;
        }

        /// <summary>
        /// The element as a yyyyMMdd date; a missing or malformed element gives defaultValue.
        /// </summary>
        public static DateTime NodeValueDateTimeYYYYMMDD(XmlNode node, string xpath, DateTime defaultValue)
        {
            DateTime value;
            string str = NodeValueStr(node, xpath);
            if (str != null && DateTime.TryParseExact(str.Trim(), "yyyyMMdd", CultureInfo.InvariantCulture, DateTimeStyles.None, out value))
            {
                return value;
            }
            return defaultValue;
        }

        /// <summary>
        /// Whether a MedicalSubsidies node is a national public subsidy (国公費), by the kind that
        /// the insurance-kind table gives the law number (the first two digits of its insurer number).
        /// </summary>
        public static bool IsKuniKouhiNode(XmlNode node)
        {
            string no = NodeValueStr(node, "MedicalSubsidyInsurerNumber", "").Trim();
            uint hobetu;
            if (no.Length < 2 || !uint.TryParse(no.Substring(0, 2), out hobetu))
            {
                return false;
            }
            CHobetu ch = new CHobetu();
            ch.setHobetu(hobetu << 1);
            return ch.getShurui() == 5;
        }

        /// <summary>
        /// Compares two names leaving out half- and full-width spaces; with narrow the width of
        /// letters, digits and kana does not count either.
        /// </summary>
        public static bool IsSameWithoutSpaceHankaku(string str1, string str2, bool narrow)
        {
            string s1 = (str1 ?? "").Replace(" ", "").Replace("　", "");
            string s2 = (str2 ?? "").Replace(" ", "").Replace("　", "");
            if (narrow)
            {
                s1 = s1.Normalize(System.Text.NormalizationForm.FormKC);
                s2 = s2.Normalize(System.Text.NormalizationForm.FormKC);
            }
            return s1 == s2;
        }

        #endregion

        #region タグ文字列の値

        public static byte ToByte(string str)
        {
            byte value;
            byte.TryParse(str, out value);
            return value;
        }

        public static uint ToUInt(string str)
        {
            uint value;
            uint.TryParse(str, out value);
            return value;
        }

        public static float ToFloat(string str)
        {
            float value;
            float.TryParse(str, NumberStyles.Float, CultureInfo.InvariantCulture, out value);
            return value;
        }

        /// <summary>
        /// A tag-string date, "yyyy M d" with an optional "H m s"; the unset forms "1900 0 0" and
        /// "2155 255 255" (and an empty value) give the default DateTime. A day that does not exist in
        /// its month throws.
        /// </summary>
        public static DateTime ToDateTime(string str)
        {
            if (string.IsNullOrEmpty(str))
            {
                return new DateTime();
            }
            string[] parts = str.Trim().Split(new char[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
            int[] v = new int[6];
            for (int i = 0; i < parts.Length && i < 6; i++)
            {
                v[i] = int.Parse(parts[i]);
            }
            if (v[0] < 1 || v[1] < 1 || v[1] > 12 || v[2] < 1)
            {
                return new DateTime();
            }
            return new DateTime(v[0], v[1], v[2], v[3], v[4], v[5]);
        }

        #endregion

        #region フォルダ

        /// <summary>
        /// The present time as the folder's file system stamps it: replies are told from older files
        /// by their write time, and the result folder is usually a share on the eligibility terminal
        /// with its own clock. No folder, or one that cannot be written, gives the local time.
        /// </summary>
        public static DateTime GetStartDate(string folder)
        {
            if (string.IsNullOrEmpty(folder))
            {
                return DateTime.Now;
            }
            string tmp = folder + "\\OnLineSK_" + Guid.NewGuid().ToString("N") + ".tmp";
            try
            {
                File.WriteAllText(tmp, "");
                DateTime dt = File.GetLastWriteTime(tmp);
                File.Delete(tmp);
                return dt;
            }
            catch (Exception)
            {
                return DateTime.Now;
            }
        }

        /// <summary>
        /// The patient's folder under a storage folder (folder\pidnum), or "" without a storage folder.
        /// </summary>
        public static string MakeHozonFolder(string folder, int pidnum)
        {
            if (string.IsNullOrEmpty(folder))
            {
                return "";
            }
            return folder + "\\" + pidnum.ToString();
        }

        /// <summary>
        /// Unpacks a reply ZIP into folder through the shell and gives the name of the XML it holds.
        /// The shell copies in the background, so this waits until the file is there.
        /// </summary>
        public static void ExtractZipFile(string zipFile, string folder, out string xmlName)
        {
            xmlName = "";
            using (ShellObject shell = new ShellObject())
            using (FolderObject zip = shell.NameSpace(zipFile))
            using (FolderObject dest = shell.NameSpace(folder))
            using (FolderItemsObject items = zip.Items())
            {
                for (int i = 0; i < items.Count; i++)
                {
                    using (FolderItemObject item = items.Item(i))
                    {
                        string name = Path.GetFileName(item.Path.Replace('\\', '/'));
                        if (name.EndsWith(".xml", StringComparison.OrdinalIgnoreCase))
                        {
                            xmlName = name;
                        }
                    }
                }
                if (xmlName == "")
                {
                    throw new IOException(zipFile + " にXMLファイルがありません");
                }
                // 4: 進行状況を表示しない, 16: すべて「はい」
                dest.CopyHere(items, 4 | 16);
            }
            string extracted = folder + "\\" + xmlName;
            for (int i = 0; i < 100 && !File.Exists(extracted); i++)
            {
                Thread.Sleep(100);
            }
            if (!File.Exists(extracted))
            {
                throw new IOException(zipFile + " の展開に失敗しました");
            }
        }

        #endregion
    }
}
