namespace OnLineSK
{
    /// <summary>
    /// An error result kept in OnLineSKBase's error pool and read back by GetErrorMsg; an empty
    /// code means no error.
    /// </summary>
    public interface IError
    {
        string ErrorCode { get; }
        string ErrorMessage { get; }
    }
}
