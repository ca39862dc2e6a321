/*
 * Contract for a master table that is loaded from a file path through Init.
 */
namespace RecednChecker.Master
{
    public interface IMaster
    {
        void Init(string path);
    }
}
