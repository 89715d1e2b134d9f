using System;
using System.Runtime.InteropServices;

namespace Evviria.PDF.Viewer
{
    /// <summary>
    /// The PDFium outline calls only the navigation panel needs.
    /// </summary>
    internal static class BookmarkNativeMethods
    {
        [DllImport("pdfium")]
        internal static extern IntPtr FPDFBookmark_GetFirstChild(IntPtr document, IntPtr bookmark);

        [DllImport("pdfium")]
        internal static extern IntPtr FPDFBookmark_GetNextSibling(IntPtr document, IntPtr bookmark);

        [DllImport("pdfium")]
        internal static extern uint FPDFBookmark_GetTitle(IntPtr bookmark, byte[] buffer, uint bufferLength);

        [DllImport("pdfium")]
        internal static extern IntPtr FPDFBookmark_GetDest(IntPtr document, IntPtr bookmark);

        [DllImport("pdfium")]
        internal static extern int FPDFDest_GetDestPageIndex(IntPtr document, IntPtr dest);
    }
}
