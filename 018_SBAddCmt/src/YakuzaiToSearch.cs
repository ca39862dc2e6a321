/*
 * Settings that CheckKouseishinYakuzai reads, choosing by shurui and comparing counts with
 * shuruiSuu.
 */
namespace SBAddCmt
{
    public class YakuzaiToSearch
    {
        public kYakuzaiShurui shurui;
        public string YJCode;
        public int shuruiSuu;
        public kGreater greater;
    }
}
