// Stand-in for the maker's shared C# libraries DRSCS and DealUtilCS, as source compiled into the part that
// imports them (018 SBAddCmtCS.cs and Funcs.cs; see 018_SBAddCmt/src/SBAddCmt.csproj). Only what is used:
// DRSCS.eFlag.Branch, the number of key fields of a master select by item and branch (price position):
// id3, ncode and seq, as 018 hands it to OLEMAS32's SetCId3NcodeSeqTandoku. 018 imports DealUtilCS and uses
// nothing of it.
namespace DRSCS
{
    public enum eFlag
    {
        Branch = 3,
    }
}

namespace DealUtilCS
{
}
