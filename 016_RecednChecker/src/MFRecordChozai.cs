/*
 * MF record variant with the same field layout and parsing.
 */
namespace RecednChecker
{
    public class MFRecordChozai : MFRecord
    {
        internal MFRecordChozai(string line, int lineNo)
            : base(line, lineNo)
        {
        }

    }
}
