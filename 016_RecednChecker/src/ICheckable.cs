/*
 * Contract for an item that reports its own errors to an ErrorWriter and exposes its line.
 */
namespace RecednChecker
{
    public interface ICheckable
    {
        void Check(ErrorWriter ew);
        int Line { get; }
    }

}
