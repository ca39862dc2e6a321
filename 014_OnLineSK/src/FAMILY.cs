namespace OnLineSK
{
    /// <summary>
    /// Family member of a patient (PERB.afamily), copied by PERB.Clone.
    /// </summary>
    public class FAMILY
    {
        public FAMILY Clone()
        {
            return (FAMILY)this.MemberwiseClone();
        }
    }
}
