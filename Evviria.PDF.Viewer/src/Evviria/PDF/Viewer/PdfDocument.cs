using System;

namespace Evviria.PDF.Viewer
{
    /// <summary>
    /// The document a PdfViewer has open.
    /// </summary>
    public class PdfDocument
    {
        private IntPtr handle;
        private string filePath;
        private int pageCount;

        /// <summary>
        /// The path of the open file.
        /// </summary>
        internal string FilePath
        {
            get { return filePath; }
        }

        internal int PageCount
        {
            get { return pageCount; }
        }

        /// <summary>
        /// The FPDF_DOCUMENT; the viewer closes it.
        /// </summary>
        internal IntPtr Handle
        {
            get { return handle; }
        }

        internal PdfDocument(IntPtr handle, string filePath, int pageCount)
        {
            this.handle = handle;
            this.filePath = filePath;
            this.pageCount = pageCount;
        }
    }
}
