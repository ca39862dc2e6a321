/*
 * Holds an error code and message given at construction and returns them unchanged through two
 * read-only IError properties; neither value is checked.
 */
using System.Windows.Forms;

namespace OnLineSK
{
    public class SimpleError : IError
    {
        private string errorCode;
        private string errorMessage;

        public SimpleError(string errorCode, string errorMessage)
        {
            this.errorCode = errorCode;
            this.errorMessage = errorMessage;
        }

        public string ErrorCode
        {
            get { return errorCode; }
        }
        public string ErrorMessage
        {
            get { return errorMessage; }
        }
    }
}
