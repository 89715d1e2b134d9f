using System;

namespace Evviria.PDF.Printing
{
    /// <summary>
    /// The native calls of the library: PDFium pages, and the GDI printer device context, which
    /// the stand-in in stubs/ answers here.
    /// </summary>
    internal static class NativeMethods
    {
        /// <summary>
        /// FPDF_LoadPage.
        /// </summary>
        internal static unsafe void* LoadPage(void* document, int index)
        {
            return (void*)Pdfium.FPDF_LoadPage(new IntPtr(document), index);
        }

        /// <summary>
        /// FPDF_ClosePage.
        /// </summary>
        internal static unsafe void ClosePage(void* page)
        {
            Pdfium.FPDF_ClosePage(new IntPtr(page));
        }

        /// <summary>
        /// FPDF_GetPageHeight.
        /// </summary>
        internal static unsafe double GetPageHeight(void* page)
        {
            return Pdfium.FPDF_GetPageHeight(new IntPtr(page));
        }

        /// <summary>
        /// FPDF_GetPageWidth.
        /// </summary>
        internal static unsafe double GetPageWidth(void* page)
        {
            return Pdfium.FPDF_GetPageWidth(new IntPtr(page));
        }

        /// <summary>
        /// GetDeviceCaps.
        /// </summary>
        internal static int GetDeviceCaps(IntPtr hdc, int index)
        {
            return StandInDeviceContext.FromHandle(hdc).GetDeviceCaps(index);
        }

        /// <summary>
        /// ResetDC with the DEVMODE.
        /// </summary>
        internal static void ResetDC(IntPtr hdc, DevMode devMode)
        {
            StandInDeviceContext.FromHandle(hdc).ResetDC(devMode);
        }

        /// <summary>
        /// StartPage.
        /// </summary>
        internal static void StartPage(IntPtr hdc)
        {
            StandInDeviceContext.FromHandle(hdc).StartPage();
        }

        /// <summary>
        /// EndPage.
        /// </summary>
        internal static void EndPage(IntPtr hdc)
        {
            StandInDeviceContext.FromHandle(hdc).EndPage();
        }

        /// <summary>
        /// CreateDC for the printer with the DEVMODE.
        /// </summary>
        internal static IntPtr CreatePrinterHdc(string printerName, DevMode devMode)
        {
            return StandInDeviceContext.CreateDC(printerName, devMode);
        }

        /// <summary>
        /// StartDoc with the document name.
        /// </summary>
        internal static void StartDoc(IntPtr hdc, string documentName)
        {
            StandInDeviceContext.FromHandle(hdc).StartDoc(documentName);
        }

        /// <summary>
        /// EndDoc.
        /// </summary>
        internal static void EndDoc(IntPtr hdc)
        {
            StandInDeviceContext.FromHandle(hdc).EndDoc();
        }

        /// <summary>
        /// DeleteDC.
        /// </summary>
        internal static void DeletePrinterHdc(IntPtr hdc)
        {
            StandInDeviceContext.DeleteDC(hdc);
        }

        /// <summary>
        /// FaxStartPrintJob: the fax context, the fax id and the device context of the fax.
        /// </summary>
        internal static unsafe IntPtr FaxStartPrintJob(string printerName, string documentName, _FaxOptions* faxOptions, out int faxId, out IntPtr hdc)
        {
            return StandInFaxService.StartPrintJob(printerName, documentName, faxOptions, out faxId, out hdc);
        }

        /// <summary>
        /// FaxPrintCoverPage.
        /// </summary>
        internal static unsafe void FaxPrintCoverPage(IntPtr faxContext, _FaxCoverPageInfo* coverPageInfo)
        {
            StandInFaxService.PrintCoverPage(faxContext, coverPageInfo);
        }

        /// <summary>
        /// FaxFreeBuffer on the fax context.
        /// </summary>
        internal static void FreeFaxContext(IntPtr faxContext)
        {
            StandInFaxService.FreeBuffer(faxContext);
        }
    }
}
