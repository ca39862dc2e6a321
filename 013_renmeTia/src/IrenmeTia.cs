/*
 * Interface, identified to COM by a fixed GUID, for converting Gregorian dates to and from
 * Japanese era strings, listing eras and formatting them.
 */
namespace renmeTia
{
    using System;
    using System.Runtime.InteropServices;

    [Guid("D3DDA196-B300-4C99-9499-59C8566CF04B")]
    public interface IrenmeTia
    {
        string ChangeWareki(string Ymd, bool Alphabet = false, bool ZeroSuppression = false, string Separator = "");
        string[] getGengoList(bool Alphabet = false);
        string ChangeSeireki(string wareki);
        string Format(string Ymd, string fmt);
    }
}
