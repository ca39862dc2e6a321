/*
 * Record type for TI lines with an empty field layout and no checks beyond the base class.
 */
namespace RecednChecker
{
    public class TIRecord : PelsaliaRecord
    {
        /// <summary>
        /// Holds no FieldDef entries, so Defs returns an empty collection.
        /// </summary>
        private readonly FieldDefCollection _defs = new FieldDefCollection(new FieldDef[]{
            
        });

        public override FieldDefCollection Defs
        {
            get
            {
                return _defs;
            }
        }

        internal TIRecord(string line, int lineNo)
            : base(line,lineNo)
        {
        }

        public override string GetShikibetsu()
        {
            return "TI";
        }

    }
}
