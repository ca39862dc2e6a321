/*
 * A checkable unit that gathers PelsaliaRecord lines added one at a time.
 */
namespace RecednChecker
{
    public interface IReceipt : ICheckable
    {
        void Add(PelsaliaRecord dr);
    }
}
