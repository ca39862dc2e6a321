// Stand-in for the maker's DBF table engine as its callers bind it: early bound through the type
// library PantbLib (PantbAtlCtrl / PantbAtlCtrlClass, 020) and late bound by the ProgId
// pantb32.CPantbCtrl (002, 017, 020's PantbObject). Both are the one engine, PantbEngine.
using System.Runtime.InteropServices;

namespace PantbLib
{
    public interface PantbAtlCtrl
    {
        short OpenDB(string Tablename, string IndexNames);
        short CloseDB();
        string GetFieldInfo();
        int GetRecordNumInTable();
        short AttachIndex(string indexname);
        short SetKeyValueAndKeyLength(string keyValue, short keyLength);
        short Select(short mode);
        short MoveTop();
        short MoveNext();
        short GetDeleteMark();
        short SetDeleteMark(short inVal);
        short Add();
        short StoreToDB(short mode);
        short Zap();
        short CreateIndexEx(string szNdxName, string szFieldNames, string command);
        short CreateTable2(string szDbfName, string szFieldData);
        int GetM16ReadBuf();
        short SetM16ReadBuf(int in_ptr);
    }

    [ComVisible(true)]
    public class PantbAtlCtrlClass : PantbEngine, PantbAtlCtrl
    {
    }
}

namespace pantb32
{
    [ComVisible(true)]
    [ProgId("pantb32.CPantbCtrl")]
    public class CPantbCtrl : PantbLib.PantbEngine
    {
    }
}
