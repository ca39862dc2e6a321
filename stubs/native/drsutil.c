/*
 * Stand-in for the maker's drsutil.dll (libdrsutil.so here), the functions the parts declare:
 *   makeKIGEN, fromKIGEN        the 16-bit KIGEN date (017 MainForm.YakkaHenkou.vb, MainForm.RepairGenRec.vb);
 *   GetShouhizeiRateByCvisit    the consumption-tax rate on a visit date (019 SBL997ShouhizeiHP_HKS202410).
 * The KIGEN packing is the one 002's henkanfunction.vb DateToKigen/KigenToDate computes: bits 8-15 hold the
 * low byte of the month count from January 1995, bits 3-7 the day, bits 0-2 the count's high bits (7 reads as 0).
 */
#include <stdio.h>

int makeKIGEN(int year, int month, int day)
{
    int count = (year - 1995) * 12 + month - 1;
    return (count & 255) * 256 + day * 8 + (count & 65280) / 256;
}

void fromKIGEN(int kigen, int *year, int *month, int *day)
{
    int high = kigen & 7;
    int count;
    if (high == 7) high = 0;
    count = high * 256 + (kigen & 65280) / 256;
    *year = count / 12 + 1995;
    *month = count % 12 + 1;
    *day = (kigen & 248) / 8;
}

/* The rate in percent from each date on: kind 0 the standard rate, kind 1 the reduced one. */
static const struct { unsigned kind; int from; int rate; } rates[] = {
    { 0, 19890401, 3 }, { 0, 19970401, 5 }, { 0, 20140401, 8 }, { 0, 20191001, 10 },
    { 1, 20191001, 8 },
};

/* comeh is a cvisit: ((year - 1985) * 12 + month - 1) * 256 + day * 8. Writes the rate ("10"), or "-1" when
   no rate was in force that day; returns 0, or -1 for "-1". */
int GetShouhizeiRateByCvisit(unsigned n, unsigned comeh, char *retStr, int size)
{
    int months = comeh >> 8, rate = -1;
    int date = (1985 + months / 12) * 10000 + (months % 12 + 1) * 100 + (int)((comeh & 255) >> 3);
    unsigned i;
    for (i = 0; i < sizeof rates / sizeof rates[0]; i++)
        if (rates[i].kind == n && rates[i].from <= date) rate = rates[i].rate;
    if (retStr != NULL && size > 0) snprintf(retStr, size, "%d", rate);
    return rate < 0 ? -1 : 0;
}
