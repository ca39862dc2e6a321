// Stand-in for the Windows Script Host shortcut object (IWshRuntimeLibrary.IWshShortcut, WshShortcut):
// reads and writes shortcut (.lnk) files in the Windows shell link format: the target in the link
// info (in code page 932 and in UTF-16), the working folder and the arguments in the string data.
// A shortcut whose target is not changed keeps its ID list, link info and extra data as read.
using System;
using System.IO;
using System.Text;

namespace IWshRuntimeLibrary
{
    /// <summary>
    /// Only these members of the Windows Script Host's IWshShortcut are here; Description,
    /// IconLocation, Hotkey, WindowStyle, RelativePath, FullName and Load are not.
    /// </summary>
    public interface IWshShortcut
    {
        string TargetPath { get; set; }
        string Arguments { get; set; }
        string WorkingDirectory { get; set; }
        void Save();
    }

    public class WshShortcut : IWshShortcut
    {
        const uint HasIDList = 0x1, HasLinkInfo = 0x2, HasName = 0x4, StringBits = 0x7C, IsUnicode = 0x80, HasExpString = 0x200;
        /// <summary>
        /// ANSI strings are read in code page 932 and targets are written with it whatever the
        /// system, where Windows uses the system's ANSI code page.
        /// </summary>
        static readonly Encoding Ansi = Encoding.GetEncoding(932);
        static readonly byte[] LinkClsid = { 0x01, 0x14, 0x02, 0, 0, 0, 0, 0, 0xC0, 0, 0, 0, 0, 0, 0, 0x46 };

        private readonly string path;
        private readonly byte[] header = new byte[0x4C];
        private uint flags;
        private byte[] targetData = new byte[0];
        private byte[] extraData = new byte[0];
        private string readTarget = "";
        // The string data in file order: name, relative path, working folder, arguments, icon location.
        private readonly string[] strings = { "", "", "", "", "" };

        public WshShortcut(string pathLink)
        {
            path = pathLink;
            header[0] = 0x4C;
            Array.Copy(LinkClsid, 0, header, 4, 16);
            header[60] = 1;
            TargetPath = "";
            if (File.Exists(path)) Read(File.ReadAllBytes(path));
        }

        public string TargetPath { get; set; }

        public string Arguments
        {
            get { return strings[3]; }
            set { strings[3] = value ?? ""; }
        }

        public string WorkingDirectory
        {
            get { return strings[2]; }
            set { strings[2] = value ?? ""; }
        }

        private void Read(byte[] b)
        {
            if (b.Length < 0x4C || BitConverter.ToUInt32(b, 0) != 0x4C)
                throw new InvalidDataException(path + " is not a shortcut file");
            Array.Copy(b, header, 0x4C);
            flags = BitConverter.ToUInt32(b, 20);
            int pos = 0x4C;
            // The ID list is skipped, not read, so a shortcut whose target is given only by its ID
            // list reads with an empty TargetPath here, where the Windows Script Host gives the
            // path the list names.
            if ((flags & HasIDList) != 0) pos += 2 + BitConverter.ToUInt16(b, pos);
            if ((flags & HasLinkInfo) != 0)
            {
                TargetPath = ReadLinkInfo(b, pos);
                pos += (int)BitConverter.ToUInt32(b, pos);
            }
            targetData = Slice(b, 0x4C, pos);
            bool unicode = (flags & IsUnicode) != 0;
            for (int i = 0; i < strings.Length; i++)
            {
                if ((flags & (HasName << i)) == 0) continue;
                int count = BitConverter.ToUInt16(b, pos) * (unicode ? 2 : 1);
                strings[i] = (unicode ? Encoding.Unicode : Ansi).GetString(b, pos + 2, count);
                pos += 2 + count;
            }
            int extra = pos;
            for (uint size; pos + 8 <= b.Length && (size = BitConverter.ToUInt32(b, pos)) >= 8; pos += (int)size)
            {
                // The environment variable block holds the target when it is given as %VARIABLE%\...
                if (BitConverter.ToUInt32(b, pos + 4) == 0xA0000001 && (flags & HasExpString) != 0)
                {
                    string target = CString(b, pos + 268, true);
                    TargetPath = Environment.ExpandEnvironmentVariables(target != "" ? target : CString(b, pos + 8, false));
                }
            }
            extraData = Slice(b, extra, pos);
            readTarget = TargetPath;
        }

        private static string ReadLinkInfo(byte[] b, int at)
        {
            Func<int, int> field = offset => (int)BitConverter.ToUInt32(b, at + offset);
            bool unicode = field(4) >= 0x24;
            string suffix = unicode && field(32) != 0 ? CString(b, at + field(32), true) : CString(b, at + field(24), false);
            if ((field(8) & 1) != 0)
                return (unicode && field(28) != 0 ? CString(b, at + field(28), true) : CString(b, at + field(16), false)) + suffix;
            if ((field(8) & 2) != 0)
            {
                int net = at + field(20);
                int nameOffset = BitConverter.ToInt32(b, net + 8);
                string name = nameOffset > 0x14 ? CString(b, net + BitConverter.ToInt32(b, net + 20), true) : CString(b, net + nameOffset, false);
                return suffix == "" ? name : name + "\\" + suffix;
            }
            return "";
        }

        /// <summary>Writes the shortcut file. A changed target gets new link info, and the ID list, the
        /// relative path and the extra data that pointed at the old target are left out.</summary>
        public void Save()
        {
            bool keep = TargetPath == readTarget;
            if (!keep) strings[1] = "";
            uint f = keep ? (flags & ~StringBits) | IsUnicode : (TargetPath != "" ? HasLinkInfo : 0) | IsUnicode;
            for (int i = 0; i < strings.Length; i++)
                if (strings[i] != "") f |= HasName << i;
            BitConverter.GetBytes(f).CopyTo(header, 20);
            using (var w = new BinaryWriter(File.Create(path)))
            {
                w.Write(header);
                w.Write(keep ? targetData : LinkInfo(TargetPath));
                foreach (string s in strings)
                {
                    if (s == "") continue;
                    w.Write((ushort)s.Length);
                    w.Write(Encoding.Unicode.GetBytes(s));
                }
                w.Write(keep ? extraData : new byte[0]);
                w.Write(0u);
            }
            flags = f;
            readTarget = TargetPath;
        }

        private static byte[] LinkInfo(string target)
        {
            if (target == "") return new byte[0];
            byte[] ansi = Ansi.GetBytes(target + "\0"), unicode = Encoding.Unicode.GetBytes(target + "\0");
            // Volume ID: its size, a fixed drive, no serial number, an empty label.
            byte[] volume = { 0x11, 0, 0, 0, 3, 0, 0, 0, 0, 0, 0, 0, 0x10, 0, 0, 0, 0 };
            int basePath = 0x24 + volume.Length, suffix = basePath + ansi.Length, unicodeBase = suffix + 1, unicodeSuffix = unicodeBase + unicode.Length;
            var m = new MemoryStream();
            var w = new BinaryWriter(m);
            foreach (int v in new[] { unicodeSuffix + 2, 0x24, 1, 0x24, basePath, 0, suffix, unicodeBase, unicodeSuffix }) w.Write(v);
            w.Write(volume);
            w.Write(ansi);
            w.Write((byte)0);
            w.Write(unicode);
            w.Write((ushort)0);
            return m.ToArray();
        }

        private static string CString(byte[] b, int at, bool unicode)
        {
            int end = at;
            if (unicode) { while (end + 1 < b.Length && (b[end] != 0 || b[end + 1] != 0)) end += 2; }
            else { while (end < b.Length && b[end] != 0) end++; }
            return (unicode ? Encoding.Unicode : Ansi).GetString(b, at, end - at);
        }

        private static byte[] Slice(byte[] b, int from, int to)
        {
            var s = new byte[to - from];
            Array.Copy(b, from, s, 0, s.Length);
            return s;
        }
    }
}
