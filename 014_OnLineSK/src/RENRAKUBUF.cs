/*
 * Holds one contact entry; Clone makes a shallow copy, which is enough because its fields are a
 * uint and strings.
 */
namespace OnLineSK
{
    public class RENRAKUBUF
    {
        public uint Recno;
        public string rtype;
        public string rcontact;

        public RENRAKUBUF Clone()
        {
            return (RENRAKUBUF)this.MemberwiseClone();
        }
    }
}
