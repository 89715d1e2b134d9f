using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.Runtime.InteropServices;

namespace Evviria.PDF
{
    /// <summary>
    /// The PDFium calls that the Printing, Rasterizer and Viewer libraries share. This file is
    /// compiled into each of them (Directory.Build.props links it), so each keeps it internal.
    /// </summary>
    internal static class Pdfium
    {
        /// <summary>
        /// FPDF_ANNOT: render annotations.
        /// </summary>
        internal const int FPDF_ANNOT = 0x01;

        /// <summary>
        /// FPDF_RENDER_NO_SMOOTHTEXT | FPDF_RENDER_NO_SMOOTHIMAGE | FPDF_RENDER_NO_SMOOTHPATH.
        /// </summary>
        internal const int FPDF_NO_SMOOTHING = 0x1000 | 0x2000 | 0x4000;

        private const int FPDFBitmap_BGRA = 4;

        private static readonly object initLock = new object();

        private static bool initialized;

        [DllImport("pdfium")]
        private static extern void FPDF_InitLibrary();

        [DllImport("pdfium")]
        internal static extern IntPtr FPDF_LoadDocument([MarshalAs(UnmanagedType.LPStr)] string filePath, [MarshalAs(UnmanagedType.LPStr)] string password);

        [DllImport("pdfium")]
        internal static extern void FPDF_CloseDocument(IntPtr document);

        [DllImport("pdfium")]
        internal static extern uint FPDF_GetLastError();

        [DllImport("pdfium")]
        internal static extern int FPDF_GetPageCount(IntPtr document);

        [DllImport("pdfium")]
        internal static extern IntPtr FPDF_LoadPage(IntPtr document, int pageIndex);

        [DllImport("pdfium")]
        internal static extern void FPDF_ClosePage(IntPtr page);

        [DllImport("pdfium")]
        internal static extern double FPDF_GetPageWidth(IntPtr page);

        [DllImport("pdfium")]
        internal static extern double FPDF_GetPageHeight(IntPtr page);

        [DllImport("pdfium")]
        private static extern uint FPDF_GetMetaText(IntPtr document, [MarshalAs(UnmanagedType.LPStr)] string tag, byte[] buffer, uint bufferLength);

        [DllImport("pdfium")]
        private static extern IntPtr FPDFBitmap_CreateEx(int width, int height, int format, IntPtr firstScan, int stride);

        [DllImport("pdfium")]
        private static extern void FPDFBitmap_FillRect(IntPtr bitmap, int left, int top, int width, int height, uint color);

        [DllImport("pdfium")]
        private static extern void FPDFBitmap_Destroy(IntPtr bitmap);

        [DllImport("pdfium")]
        private static extern void FPDF_RenderPageBitmap(IntPtr bitmap, IntPtr page, int startX, int startY, int sizeX, int sizeY, int rotate, int flags);

        /// <summary>
        /// Initializes PDFium once per process, before the first document is loaded.
        /// </summary>
        internal static void EnsureInitialized()
        {
            lock (initLock)
            {
                if (!initialized)
                {
                    FPDF_InitLibrary();
                    initialized = true;
                }
            }
        }

        /// <summary>
        /// Reads a metadata entry (Title, Author, ...) of the document; empty when it has none.
        /// </summary>
        internal static string GetMetaText(IntPtr document, string tag)
        {
            uint length = FPDF_GetMetaText(document, tag, null, 0);
            if (length <= 2)
            {
                return string.Empty;
            }
            byte[] buffer = new byte[length];
            FPDF_GetMetaText(document, tag, buffer, length);
            // UTF-16LE with a terminating null.
            return System.Text.Encoding.Unicode.GetString(buffer, 0, (int)length - 2);
        }

        /// <summary>
        /// Renders a page on white into a new 32-bit bitmap of the given size.
        /// </summary>
        /// <param name="page">An FPDF_PAGE handle.</param>
        /// <param name="width">Bitmap width in pixels.</param>
        /// <param name="height">Bitmap height in pixels.</param>
        /// <param name="rotate">0 to 3 quarter turns clockwise.</param>
        /// <param name="flags">FPDF_RenderPageBitmap flags.</param>
        internal static Bitmap RenderPage(IntPtr page, int width, int height, int rotate, int flags)
        {
            Bitmap bitmap = new Bitmap(Math.Max(width, 1), Math.Max(height, 1), PixelFormat.Format32bppArgb);
            BitmapData data = bitmap.LockBits(new Rectangle(0, 0, bitmap.Width, bitmap.Height), ImageLockMode.ReadWrite, PixelFormat.Format32bppArgb);
            try
            {
                // PDFium writes BGRA, the byte order of Format32bppArgb, straight into the bitmap.
                IntPtr pdfBitmap = FPDFBitmap_CreateEx(bitmap.Width, bitmap.Height, FPDFBitmap_BGRA, data.Scan0, data.Stride);
                try
                {
                    FPDFBitmap_FillRect(pdfBitmap, 0, 0, bitmap.Width, bitmap.Height, 0xFFFFFFFF);
                    FPDF_RenderPageBitmap(pdfBitmap, page, 0, 0, bitmap.Width, bitmap.Height, rotate, flags);
                }
                finally
                {
                    FPDFBitmap_Destroy(pdfBitmap);
                }
            }
            finally
            {
                bitmap.UnlockBits(data);
            }
            return bitmap;
        }
    }
}
