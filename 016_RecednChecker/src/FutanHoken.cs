/*
 * Flags for which payer bears a charge: NONE is zero and each of the others is a single bit.
 */
using System;

namespace RecednChecker
{
    [Flags]
    public enum FutanHoken
    {
        NONE = 0,
        SHUHOKEN = 1,
        KOUHI1 = 2,
        KOUHI2 = 4,
        KOUHI3 = 8,
        KOUHI4 = 16,
    }
}
