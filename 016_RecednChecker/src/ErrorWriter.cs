/*
 * Declares the sink that checks report each error to, with its location and message.
 */
namespace RecednChecker
{
    public interface ErrorWriter
    {
        void ErrorOut(ErrorID id, int ShinryoTsuki, int PaperID, int line, int pidnum, string pname, string RSikibetsu, int column, string errmsg, string handling);
    }
}
