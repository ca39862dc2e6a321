/*
 * Holds values shared across the program in one static class: line and tab separators, an encoding
 * name, the running assembly's folder and name, integer constants for UKE records, a shared logger
 * and a minimum date. The integer constants are grouped by record prefix (IR, RE, SI, IY, TO, CO),
 * and different groups reuse the same numbers. AppPath, AppName, Logger and Min_Datetime are
 * mutable statics that every caller shares.
 */
using System;
using System.Reflection;
using System.IO;
using System.Windows.Forms;

using renmeTia;

namespace Utility
{
    /// <summary>
    /// 定数を保持するクラス
    /// </summary>
    class Const
    {
        public const string CrLf = "\r\n";
        public const string Tab = "\t";
        public const string Shift_JIS = "Shift_JIS";
        /// <summary>
        /// Computed once at type initialization from the location of the assembly that contains
        /// Const. This can differ from the process's current working directory.
        /// </summary>
        public static string AppPath = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
        public static string AppName = Assembly.GetExecutingAssembly().GetName().Name;
        /// <summary>
        /// UKE_RecType (0) and UKE_Code (3) carry no group prefix. Per-group values overlap:
        /// CommentCode1 is 7 for SI and IY, 11 for TO, and 3 for CO.
        /// </summary>
        public const int UKE_RecType = 0;
        public const int UKE_Code = 3;
        public const int UKE_IR_ShiharaiKikan = 1;
        public const int UKE_IR_HospCode = 4;
        public const int UKE_IR_HospName = 6;
        public const int UKE_IR_SeiYM = 7;
        public const int UKE_RE_ReceiptNo = 1;
        public const int UKE_RE_Name = 4;
        public const int UKE_RE_Sex = 5;
        public const int UKE_RE_Birthday = 6;
        public const int UKE_RE_Id = 13;
        public const int UKE_RE_Kana = 36;
        public const int UKE_SI_ShinryoShikibetsu = 1;
        public const int UKE_SI_CommentCode1 = 7;
        public const int UKE_SI_CommentString1 = 8;
        public const int UKE_SI_CommentCode2 = 9;
        public const int UKE_SI_CommentString2 = 10;
        public const int UKE_SI_CommentCode3 = 11;
        public const int UKE_SI_CommentString3 = 12;
        public const int UKE_IY_ShinryoShikibetsu = 1;
        public const int UKE_IY_CommentCode1 = 7;
        public const int UKE_IY_CommentString1 = 8;
        public const int UKE_IY_CommentCode2 = 9;
        public const int UKE_IY_CommentString2 = 10;
        public const int UKE_IY_CommentCode3 = 11;
        public const int UKE_IY_CommentString3 = 12;
        public const int UKE_TO_ShinryoShikibetsu = 1;
        public const int UKE_TO_CommentCode1 = 11;
        public const int UKE_TO_CommentString1 = 12;
        public const int UKE_TO_CommentCode2 = 13;
        public const int UKE_TO_CommentString2 = 14;
        public const int UKE_TO_CommentCode3 = 15;
        public const int UKE_TO_CommentString3 = 16;
        public const int UKE_CO_ShinryoShikibetsu = 1;
        public const int UKE_CO_CommentCode1 = 3;
        public const int UKE_CO_CommentString1 = 4;

        /// <summary>
        /// Starts as null, so it must be assigned before any call through it.
        /// </summary>
        public static Log Logger = null;                    // ログ出力
        /// <summary>
        /// Parsed once when the class is first initialized.
        /// </summary>
        public static DateTime Min_Datetime = DateTime.Parse("1900/01/01 00:00:00");
    }
}
