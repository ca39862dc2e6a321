/* Stand-in for kernel32.dll's private-profile (ini file) functions, as 003 (IniFile.vb), 004
   (Utility/Fuction.cs) and 007 (IniFile.cs) declare them: ANSI strings, which Mono passes as UTF-8.
   Mono finds these "A" names also for the declarations without the A (004, 007). The work is done in
   profile.h. A VB Declare passes its String parameters as VBByRefStr (003 also says so), and Mono's copy
   back of those after the call throws for Nothing and for text that isn't ASCII (the call itself is
   made); declared <MarshalAs(UnmanagedType.LPStr)> ByVal they pass as plain ANSI strings. */
#include "profile.h"

int GetPrivateProfileStringA(const char *app, const char *key, const char *def, char *out, int size, const char *file)
{
    return profile_get(file, app, key, def, out, size);
}

int WritePrivateProfileStringA(const char *app, const char *key, const char *value, const char *file)
{
    return profile_write(file, app, key, value);
}

int GetPrivateProfileIntA(const char *app, const char *key, int def, const char *file)
{
    return profile_get_int(file, app, key, def);
}
