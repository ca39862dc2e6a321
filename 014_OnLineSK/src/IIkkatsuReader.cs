namespace OnLineSK
{
    /// <summary>
    /// Reader of a bulk (ikkatsu) reply, whose files are kept in the bulk storage folder.
    /// </summary>
    public interface IIkkatsuReader
    {
        void CopyToHozonFolder(string orgFile, string multiFolder);
        void MoveToHozonFolder(string orgFile, string multiFolder);
    }
}
