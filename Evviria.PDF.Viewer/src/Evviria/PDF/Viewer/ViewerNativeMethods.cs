/*
 * Declares the PDFium entry points that the viewer calls directly, each imported from the native
 * pdfium library. A text page from FPDFText_LoadPage feeds the character, text, rectangle and
 * search calls and is released with FPDFText_ClosePage. A search handle from FPDFText_FindStart is
 * advanced with FPDFText_FindNext, read through its result index and count, and closed with
 * FPDFText_FindClose. The device and page calls convert between pixels and page coordinates for a
 * page drawn at a given origin, size and rotation. The outline is walked as a tree through
 * first-child and next-sibling links.
 */
using System;
using System.Runtime.InteropServices;

namespace Evviria.PDF.Viewer
{
    /// <summary>
    /// The PDFium calls only the viewer needs: text of a page, its search, coordinates, and the
    /// outline.
    /// </summary>
    internal static class ViewerNativeMethods
    {
        [DllImport("pdfium")]
        internal static extern IntPtr FPDFText_LoadPage(IntPtr page);

        [DllImport("pdfium")]
        internal static extern void FPDFText_ClosePage(IntPtr textPage);

        /// <summary>
        /// x and y are page coordinates, and the result is a negative value when no character lies
        /// within the tolerances.
        /// </summary>
        [DllImport("pdfium")]
        internal static extern int FPDFText_GetCharIndexAtPos(IntPtr textPage, double x, double y, double xTolerance, double yTolerance);

        /// <summary>
        /// PDFium writes UTF-16LE code units plus a terminating null, so result needs (count + 1) *
        /// 2 bytes. The return value counts the characters written, including that null.
        /// </summary>
        [DllImport("pdfium")]
        internal static extern int FPDFText_GetText(IntPtr textPage, int startIndex, int count, byte[] result);

        /// <summary>
        /// A run of characters can span several boxes. FPDFText_GetRect then reads them by index,
        /// from 0 up to this count minus one.
        /// </summary>
        [DllImport("pdfium")]
        internal static extern int FPDFText_CountRects(IntPtr textPage, int startIndex, int count);

        [DllImport("pdfium")]
        internal static extern bool FPDFText_GetRect(IntPtr textPage, int rectIndex, out double left, out double top, out double right, out double bottom);

        /// <summary>
        /// flags: FPDF_MATCHCASE 1, FPDF_MATCHWHOLEWORD 2 (the values of MatchOptions).
        /// </summary>
        [DllImport("pdfium")]
        internal static extern IntPtr FPDFText_FindStart(IntPtr textPage, byte[] findWhat, ulong flags, int startIndex);

        [DllImport("pdfium")]
        internal static extern bool FPDFText_FindNext(IntPtr handle);

        [DllImport("pdfium")]
        internal static extern int FPDFText_GetSchResultIndex(IntPtr handle);

        [DllImport("pdfium")]
        internal static extern int FPDFText_GetSchCount(IntPtr handle);

        [DllImport("pdfium")]
        internal static extern void FPDFText_FindClose(IntPtr handle);

        /// <summary>
        /// rotate counts quarter turns, as in rendering. Passing the same start, size and rotation
        /// that the page was drawn with makes this the inverse of FPDF_PageToDevice.
        /// </summary>
        [DllImport("pdfium")]
        internal static extern bool FPDF_DeviceToPage(IntPtr page, int startX, int startY, int sizeX, int sizeY, int rotate, int deviceX, int deviceY, out double pageX, out double pageY);

        [DllImport("pdfium")]
        internal static extern bool FPDF_PageToDevice(IntPtr page, int startX, int startY, int sizeX, int sizeY, int rotate, double pageX, double pageY, out int deviceX, out int deviceY);

        [DllImport("pdfium")]
        internal static extern IntPtr FPDFBookmark_GetFirstChild(IntPtr document, IntPtr bookmark);

        [DllImport("pdfium")]
        internal static extern IntPtr FPDFBookmark_GetNextSibling(IntPtr document, IntPtr bookmark);

        /// <summary>
        /// The return value is the title's length in bytes, as UTF-16LE with a terminating null. A
        /// null or too-short buffer gets only the length, so callers call twice, as
        /// Pdfium.GetMetaText does for metadata.
        /// </summary>
        [DllImport("pdfium")]
        internal static extern uint FPDFBookmark_GetTitle(IntPtr bookmark, byte[] buffer, uint bufferLength);

        [DllImport("pdfium")]
        internal static extern IntPtr FPDFBookmark_GetDest(IntPtr document, IntPtr bookmark);

        [DllImport("pdfium")]
        internal static extern int FPDFDest_GetDestPageIndex(IntPtr document, IntPtr dest);
    }
}
