/*
 * Represents one comma-separated MF record line. It defines a fixed field layout: a two-character
 * identifier, a two-digit numeric code, then thirty-one optional nine-digit numeric fields. At
 * construction the raw line and line number go to the base class, and the numeric code is also
 * parsed into Kubun. Check adds nothing to the base check, and GetShikibetsu always reports "MF".
 */
using System;

namespace RecednChecker
{
    public class MFRecord : PelsaliaRecord
    {
        /// <summary>
        /// Second comma-separated value as an integer. It stays 0 when the line has fewer than two
        /// values or that value is not a valid int: "MF,3" gives 3, while "MF" or "MF,x" gives 0.
        /// </summary>
        public readonly int Kubun;

        public override FieldDefCollection Defs
        {
            get
            {
                return _defs;
            }
        }

        /// <summary>
        /// Thirty-three definitions in column order. Only the first two are required; the other
        /// thirty-one are optional nine-digit numeric fields. The collection is built per instance,
        /// so each record holds its own copy.
        /// </summary>
        private readonly FieldDefCollection _defs = new FieldDefCollection(
            new FieldDef("レコード識別情報", FieldType.EISUU, 2, true, Necessary.HISSU),
            new FieldDef("窓口負担額の区分", FieldType.SUUJI, 2, true, Necessary.HISSU),
            new FieldDef("予備1", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("予備2", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("予備3", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("予備4", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("予備5", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("予備6", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("予備7", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("予備8", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("予備9", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("予備10", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("予備11", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("予備12", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("予備13", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("予備14", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("予備15", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("予備16", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("予備17", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("予備18", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("予備19", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("予備20", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("予備21", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("予備22", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("予備23", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("予備24", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("予備25", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("予備26", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("予備27", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("予備28", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("予備29", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("予備30", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU),
            new FieldDef("予備31", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU)
            );

        internal MFRecord(string line, int lineNo)
            : base(line, lineNo)
        {
            // A plain split with no quote handling, so a comma inside a value shifts every later
            // column.
            string[] d = line.Split(',');

            if (d.Length > 1)
            {
                // The TryParse result is ignored. On failure the out value is set to 0, so a
                // malformed code is not reported here.
                int.TryParse(d[1], out this.Kubun);
            }
        }

        /// <summary>
        /// No record-specific checks are added; all validation comes from the base implementation.
        /// </summary>
        public override void Check(ErrorWriter ew)
        {
            base.Check(ew);
        }

        /// <summary>
        /// Fixed identifier for this record type; it does not depend on the line's first value.
        /// </summary>
        public override string GetShikibetsu()
        {
            return "MF";
        }
    }
}
