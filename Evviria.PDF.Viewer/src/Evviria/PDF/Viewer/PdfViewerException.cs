using System;

namespace Evviria.PDF.Viewer
{
    /// <summary>
    /// The exception the viewer and its tool strip raise for their own errors. The constructors
    /// are internal, so only library code creates it.
    /// </summary>
    public class PdfViewerException : Exception
    {
        internal PdfViewerException(string message)
            : base(message)
        {
        }

        internal PdfViewerException(string message, Exception innerException)
            : base(message, innerException)
        {
        }
    }
}
