// Stand-in for the maker's DRS logon COM server (interop DrslgonLib), written from its callers: 018
// ResDicCS.cs, SBReadCmtDLLCS.cs and SBAddCmt.cs make a DrsLogonClass and read userNo, the number of the
// user logged on to DRS on this machine, which keys that user's saved comment choices. There is no DRS
// logon here: the session's user number is the environment variable DRS_LOGON_USER (0, no one logged on,
// when it is unset or not a number).
using System;
using System.Runtime.InteropServices;

namespace DrslgonLib
{
    public interface DrsLogon
    {
        short userNo { get; }
    }

    [ComVisible(true)]
    public class DrsLogonClass : DrsLogon
    {
        public short userNo
        {
            get
            {
                short n;
                return short.TryParse(Environment.GetEnvironmentVariable("DRS_LOGON_USER"), out n) ? n : (short)0;
            }
        }
    }
}
