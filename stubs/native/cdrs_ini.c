/* Stand-in for the maker's cdrs_ini.dll, which reads and writes the DRS settings file drs.ini:
   DRS_GetProfileString, DRS_WriteProfileString and DRS_GetProfileInt take the file name first and
   otherwise work as the Windows private-profile functions (profile.h). The callers (002 Form1.vb,
   016 DrsIni.cs and RecednChecker.cs, 018 SBAddCmt.cs, 020 MainForm.cs) pass "drs.ini" with no folder:
   it is read from the current folder, the DRS win3 folder that the programs run in (016 sets the
   current folder to its own before each call for that reason). Strings are ANSI (UTF-8 under Mono). */
#include "profile.h"

int DRS_GetProfileString(const char *file, const char *app, const char *key, const char *def, char *out, int size)
{
    return profile_get(file, app, key, def, out, size);
}

int DRS_WriteProfileString(const char *file, const char *app, const char *key, const char *value)
{
    return profile_write(file, app, key, value);
}

int DRS_GetProfileInt(const char *file, const char *app, const char *key, int def)
{
    return profile_get_int(file, app, key, def);
}
