/*
 * Flags enum of field value kinds; each member is a separate bit, so kinds can be combined.
 */
using System;

namespace RecednChecker
{
    [Flags]
    public enum FieldType
    {
        EISUU = 1,
        SUUJI = 2,
        KANJI = 4,
        GYYMMDD = 8,
        GYYMM = 16,
        YYYYMMDD = 32,
        YYYYMM = 64,
    }
}
