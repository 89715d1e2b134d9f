using System;
using System.Drawing;

namespace Evviria.PDF.Printing
{
    /// <summary>
    /// A PDF document to be printed, read with PDFium.
    /// </summary>
    public partial class InputPdf
    {
        /// <summary>
        /// Loads the PDF file.
        /// </summary>
        /// <param name="fileName">The name of the PDF file.</param>
        /// <exception cref="DocumentLoadException">The file cannot be opened or is not a PDF.</exception>
        public unsafe InputPdf(string fileName)
        {
            Pdfium.EnsureInitialized();
            this.document = (void*)Pdfium.FPDF_LoadDocument(fileName, null);
            if (this.document == null)
            {
                throw this.CreateLoadException((int)Pdfium.FPDF_GetLastError());
            }
            this.pages = new InputPdfPageList(this, Pdfium.FPDF_GetPageCount(new IntPtr(this.document)));
        }

        ~InputPdf()
        {
            this.Dispose(false);
        }

        /// <summary>
        /// Gets the document's Title metadata; empty when it has none.
        /// </summary>
        public unsafe string Title
        {
            get
            {
                return Pdfium.GetMetaText(new IntPtr(this.document), "Title");
            }
        }

        /// <summary>
        /// Closes the pages, then the document. A second call does nothing.
        /// </summary>
        private unsafe void CloseDocument()
        {
            if (this.document != null)
            {
                for (int index = 0; index < this.pages.Count; index++)
                {
                    this.pages[index].Dispose();
                }
                Pdfium.FPDF_CloseDocument(new IntPtr(this.document));
                this.document = null;
            }
        }

        /// <summary>
        /// Renders the page at (x, y, width, height) of the device context's printable area.
        /// On Windows this is FPDF_RenderPage on the HDC; here the rendered bitmap goes to the
        /// stand-in device context.
        /// </summary>
        /// <param name="rotation">0 to 3 quarter turns clockwise.</param>
        /// <param name="flags">1 prints annotations (FPDF_ANNOT).</param>
        internal static unsafe void RenderPage(IntPtr hdc, void* page, int x, int y, int width, int height, int rotation, int flags)
        {
            using (Bitmap bitmap = Pdfium.RenderPage(new IntPtr(page), width, height, rotation, flags))
            {
                StandInDeviceContext.DrawBitmap(hdc, bitmap, x, y);
            }
        }
    }
}
