// Stand-in for the maker's DrsUtil COM server: ProgId DrsUtilCom.DrsUtil (002 drsutil.vb, henkanfunction.vb,
// Form1.3.vb, late bound) and its interop DRSUTILCOMLib.DrsUtil / DrsUtilClass (016 RecdnInfo.cs,
// MakeViewerFile.cs). The members those callers use: the KIGEN date (the packing of 002's henkanfunction.vb
// DateToKigen/KigenToDate, the same as stubs/native/drsutil.c) and the unit names behind KU_TANNI codes.
using System.Runtime.InteropServices;

namespace DRSUTILCOMLib
{
    [ProgId("DrsUtilCom.DrsUtil")]
    public class DrsUtil
    {
        // The units by code (KU_TANNI holds the code); code 0 is no unit.
        static readonly string[] Tanni = { "", "錠", "カプセル", "包", "g", "mg", "mL", "本", "枚", "個", "瓶", "管", "袋",
            "キット", "筒", "シート", "μg", "単位", "cm", "cm2", "回", "日分", "滴", "噴霧", "吸入", "バイアル", "アンプル", "L", "kg", "調剤" };

        // Bits 8-15: the low byte of the month count from January 1995; bits 3-7: the day; bits 0-2: the
        // count's high bits.
        public int makeKIGEN(int year, int month, int day)
        {
            int count = (year - 1995) * 12 + month - 1;
            return (count & 255) * 256 + day * 8 + (count & 65280) / 256;
        }

        // A 7 in bits 0-2 reads as 0 (a KIGEN made from "the day before" a first of the month).
        public void fromKIGEN(int kigen, out int year, out int month, out int day)
        {
            int high = kigen & 7;
            if (high == 7) high = 0;
            int count = high * 256 + (kigen & 65280) / 256;
            year = count / 12 + 1995;
            month = count % 12 + 1;
            day = (kigen & 248) / 8;
        }

        public int DRSGetTanniCount() { return Tanni.Length; }

        // size is the caller's buffer; every name is shorter than the sizes the callers give.
        public string DRSGetTanniChar(int code, int size = 0)
        {
            return code >= 0 && code < Tanni.Length ? Tanni[code] : "";
        }
    }

    public class DrsUtilClass : DrsUtil { }
}
