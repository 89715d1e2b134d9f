namespace Evviria.PDF.Printing
{
    /// <summary>
    /// Raised when a document needs a password to be loaded.
    /// </summary>
    public class InvalidPasswordException : DocumentLoadException
    {
        internal InvalidPasswordException(string message) : base(message)
        {
        }
    }
}
