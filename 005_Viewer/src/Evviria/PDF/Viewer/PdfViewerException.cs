using System;

namespace Evviria.PDF.Viewer
{
    /// <summary>
    /// The exception the viewer and its tool strip raise for their own errors.
    /// </summary>
    public class PdfViewerException : Exception
    {
        public PdfViewerException(string message)
            : base(message)
        {
        }

        public PdfViewerException(string message, Exception innerException)
            : base(message, innerException)
        {
        }
    }
}
