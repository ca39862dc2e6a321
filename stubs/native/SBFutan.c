/*
 * Stand-in for the maker's SBFutan.dll: its insurance-kind table, as read by 014_OnLineSK's
 * CHobetu (HOBUF.cs). Each entry pairs a law number (法別番号, the first two digits of an
 * insurer or public-expense payer number) with its kind (保険種類):
 *   2 employee insurance (協会けんぽ and the other employee schemes), 3 retired persons' national
 *   health insurance, 5 national public expense (国公費), 11 local public expense (地域公費),
 *   12 latter-stage elderly (後期高齢).
 * Built by stubs/native/native.proj into bin/libSBFutan.so; a caller maps SBFutan.dll onto it
 * with <dllmap> in its .config.
 */

struct hobetu_kind {
	int hobetu;
	unsigned char kind;
};

static const struct hobetu_kind table[] = {
	/* employee insurance */
	{ 1, 2 }, { 2, 2 }, { 3, 2 }, { 4, 2 }, { 6, 2 }, { 7, 2 },
	{ 31, 2 }, { 32, 2 }, { 33, 2 }, { 34, 2 }, { 63, 2 }, { 72, 2 }, { 73, 2 }, { 74, 2 }, { 75, 2 },
	/* retired persons (national health insurance) */
	{ 67, 3 },
	/* latter-stage elderly */
	{ 39, 12 },
	/* national public expense */
	{ 10, 5 }, { 11, 5 }, { 12, 5 }, { 13, 5 }, { 14, 5 }, { 15, 5 }, { 16, 5 }, { 17, 5 },
	{ 18, 5 }, { 19, 5 }, { 20, 5 }, { 21, 5 }, { 22, 5 }, { 23, 5 }, { 24, 5 }, { 25, 5 },
	{ 28, 5 }, { 29, 5 }, { 30, 5 }, { 38, 5 }, { 51, 5 }, { 52, 5 }, { 53, 5 }, { 54, 5 },
	{ 62, 5 }, { 66, 5 }, { 79, 5 },
	/* local public expense */
	{ 80, 11 }, { 81, 11 }, { 82, 11 }, { 83, 11 }, { 84, 11 }, { 85, 11 }, { 86, 11 },
	{ 87, 11 }, { 88, 11 }, { 89, 11 }, { 90, 11 }, { 91, 11 }, { 92, 11 }, { 93, 11 },
	{ 94, 11 }, { 95, 11 }, { 96, 11 }, { 97, 11 }, { 98, 11 }, { 99, 11 },
};

#define TABLE_SIZE ((int)(sizeof(table) / sizeof(table[0])))

/* Number of entries in the table. */
int SBF_HN_GetNumber(void)
{
	return TABLE_SIZE;
}

/* Law number of entry no, 0 outside the table. */
int SBF_HN_GetHobetu(int no)
{
	if (no < 0 || no >= TABLE_SIZE)
		return 0;
	return table[no].hobetu;
}

/* Kind of entry no, 0 outside the table. */
unsigned char SBF_HN_GetHoshurui2(int no)
{
	if (no < 0 || no >= TABLE_SIZE)
		return 0;
	return table[no].kind;
}
