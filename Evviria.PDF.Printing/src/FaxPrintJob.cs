using System;

namespace Evviria.PDF.Printing
{
    /// <summary> 
    /// Submits a PDF document through one of PDF for Windows SDK's fax services.
    /// </summary>
    /// <remarks>
    /// Most component configuration settings for this class are also available via a FaxOptions object.
    /// </remarks>
    public class FaxPrintJob : PrintJob
    {
        /// <summary>
        /// Native fax context. Both dispose paths free it and reset it to zero, so disposing twice
        /// frees it only once.
        /// </summary>
        IntPtr _faxContext;

        string _faxDocumentName;

        /// <summary>
        /// Every constructor either creates this or throws.
        /// </summary>
        FaxOptions _faxOptions;

        /// <summary>
        /// Initializes a new instance of the <see cref="FaxPrintJob"/> class.
        /// </summary>
        /// <param name="printerName">The name of the printer.</param>
        /// <param name="recipientNumber">A telefone number for the recipient.</param>
        /// <param name="pdfFileName">The name of a PDF file for adding to the <see cref="PrintJob.Pages"/> property.</param>
        /// <param name="startPage">The start page (0-based) in the specified PDF file of the page for the page range to be added to the <see cref="PrintJob.Pages"/> property.</param>
        /// <param name="pageCount">The number of pages in the PDF file for the page range added to the <see cref="PrintJob.Pages"/> property.</param>
        public FaxPrintJob(string printerName, string recipientNumber, string pdfFileName, int startPage, int pageCount) : base(printerName, pdfFileName, startPage, pageCount)
        {
            // The base constructor has already run, creating the printer and possibly opening a
            // PDF. If the fax check or FaxOptions throws, the finally block disposes that base
            // state, because the caller never receives the object. The exception still propagates.
            bool succeeded = false;
            try
            {
                // A printer without fax support is rejected before any fax options exist.
                if (!Printer.Fax)
                {
                    throw new PrintingException("This printer (" + Printer.Name + ") does not support faxing.");
                }
                // Throws for a null or empty recipient number, which also triggers the cleanup
                // below.
                _faxOptions = new FaxOptions(recipientNumber);
                succeeded = true;
            }
            finally
            {
                if (!succeeded)
                {
                    // Calls the base implementation directly, so only PrintJob's own disposing
                    // path runs. Finalization is not suppressed, so the finalizer can still run
                    // the unmanaged path later.
                    base.Dispose(true);
                }
            }
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="FaxPrintJob"/> class.
        /// </summary>
        /// <param name="printerName">The name of the printer.</param>
        /// <param name="recipientNumber">A telefone number for the recipient.</param>
        /// <param name="pdfFileName">The name of a PDF file for adding the <see cref="PrintJob.Pages"/> property.</param>
        public FaxPrintJob(string printerName, string recipientNumber, string pdfFileName) : base(printerName, pdfFileName)
        {
            bool succeeded = false;
            try
            {
                if (!Printer.Fax)
                {
                    throw new PrintingException("This printer (" + Printer.Name + ") does not support faxing.");
                }
                _faxOptions = new FaxOptions(recipientNumber);
                succeeded = true;
            }
            finally
            {
                if (!succeeded)
                {
                    base.Dispose(true);
                }
            }
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="FaxPrintJob"/> class.
        /// </summary>
        /// <param name="printerName">The name of the printer.</param>
        /// <param name="recipientNumber">A telefone number for the recipient.</param>
        /// <param name="inputPdf">An <see cref="InputPdf"/> object for adding to the <see cref="PrintJob.Pages"/> property.</param>
        /// <param name="startPage">The start page (0-based) in current <see cref="InputPdf"/> object of the page for the page range added to the <see cref="PrintJob.Pages"/> property.</param>
        /// <param name="pageCount">The number of pages in the <see cref="InputPdf"/> object for the page range added to the <see cref="PrintJob.Pages"/> property.</param>
        public FaxPrintJob(string printerName, string recipientNumber, InputPdf inputPdf, int startPage, int pageCount) : base(printerName, inputPdf, startPage, pageCount)
        {
            bool succeeded = false;
            try
            {
                if (!Printer.Fax)
                {
                    throw new PrintingException("This printer (" + Printer.Name + ") does not support faxing.");
                }
                _faxOptions = new FaxOptions(recipientNumber);
                succeeded = true;
            }
            finally
            {
                if (!succeeded)
                {
                    base.Dispose(true);
                }
            }
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="FaxPrintJob"/> class.
        /// </summary>
        /// <param name="printerName">The name of the printer.</param>
        /// <param name="recipientNumber">A telefone number for the recipient.</param>
        /// <param name="inputPdf">An <see cref="InputPdf"/> object for adding the Pages property.</param>
        public FaxPrintJob(string printerName, string recipientNumber, InputPdf inputPdf) : base(printerName, inputPdf)
        {
            bool succeeded = false;
            try
            {
                if (!Printer.Fax)
                {
                    throw new PrintingException("This printer (" + Printer.Name + ") does not support faxing.");
                }
                _faxOptions = new FaxOptions(recipientNumber);
                succeeded = true;
            }
            finally
            {
                if (!succeeded)
                {
                    base.Dispose(true);
                }
            }
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="FaxPrintJob"/> class.
        /// </summary>
        /// <param name="printerName">The name of the printer.</param>
        /// <param name="recipientNumber">A telefone number for the recipient.</param>
        public FaxPrintJob(string printerName, string recipientNumber) : base(printerName)
        {
            // This overload opens no PDF, so on failure there is no owned InputPdf to release.
            bool succeeded = false;
            try
            {
                if (!Printer.Fax)
                {
                    throw new PrintingException("This printer (" + Printer.Name + ") does not support faxing.");
                }
                _faxOptions = new FaxOptions(recipientNumber);
                succeeded = true;
            }
            finally
            {
                if (!succeeded)
                {
                    base.Dispose(true);
                }
            }
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="FaxPrintJob"/> class.
        /// </summary>
        /// <param name="printer">An <see cref="Printer"/> object that represents the printer.</param>
        /// <param name="recipientNumber">A telefone number for the recipient.</param>
        /// <param name="pdfFileName">The name of a PDF file for adding to the <see cref="PrintJob.Pages"/> property.</param>
        /// <param name="startPage">The start page (0-based) in the specified PDF file of the page for the page range added to the <see cref="PrintJob.Pages"/> property.</param>
        /// <param name="pageCount">The number of pages in the PDF file for the page range added to the <see cref="PrintJob.Pages"/> property.</param>
        public FaxPrintJob(Printer printer, string recipientNumber, string pdfFileName, int startPage, int pageCount) : base(printer, pdfFileName, startPage, pageCount)
        {
            bool succeeded = false;
            try
            {
                if (!Printer.Fax)
                {
                    throw new PrintingException("This printer (" + Printer.Name + ") does not support faxing.");
                }
                _faxOptions = new FaxOptions(recipientNumber);
                succeeded = true;
            }
            finally
            {
                if (!succeeded)
                {
                    base.Dispose(true);
                }
            }
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="FaxPrintJob"/> class.
        /// </summary>
        /// <param name="printer">An <see cref="Printer"/> object that represents the printer.</param>
        /// <param name="recipientNumber">A telefone number for the recipient.</param>
        /// <param name="inputPdf">An <see cref="InputPdf"/> object for adding to the <see cref="PrintJob.Pages"/> property.</param>
        /// <param name="startPage">The start page (0-based) in current <see cref="InputPdf"/> object of the page for the page range added to the <see cref="PrintJob.Pages"/> property.</param>
        /// <param name="pageCount">The number of pages in the <see cref="InputPdf"/> object for the page range added to the <see cref="PrintJob.Pages"/> property.</param>
        public FaxPrintJob(Printer printer, string recipientNumber, InputPdf inputPdf, int startPage, int pageCount) : base(printer, inputPdf, startPage, pageCount)
        {
            bool succeeded = false;
            try
            {
                if (!Printer.Fax)
                {
                    throw new PrintingException("This printer (" + Printer.Name + ") does not support faxing.");
                }
                _faxOptions = new FaxOptions(recipientNumber);
                succeeded = true;
            }
            finally
            {
                if (!succeeded)
                {
                    base.Dispose(true);
                }
            }
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="FaxPrintJob"/> class.
        /// </summary>
        /// <param name="printer">An <see cref="Printer"/> object that represents the printer.</param>
        /// <param name="recipientNumber">A telefone number for the recipient.</param>
        /// <param name="pdfFileName">The name of a PDF file for adding the <see cref="PrintJob.Pages"/> property.</param>
        public FaxPrintJob(Printer printer, string recipientNumber, string pdfFileName) : base(printer, pdfFileName)
        {
            bool succeeded = false;
            try
            {
                if (!Printer.Fax)
                {
                    throw new PrintingException("This printer (" + Printer.Name + ") does not support faxing.");
                }
                _faxOptions = new FaxOptions(recipientNumber);
                succeeded = true;
            }
            finally
            {
                if (!succeeded)
                {
                    base.Dispose(true);
                }
            }
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="FaxPrintJob"/> class.
        /// </summary>
        /// <param name="printer">An <see cref="Printer"/> object that represents the printer.</param>
        /// <param name="recipientNumber">A telefone number for the recipient.</param>
        /// <param name="inputPdf">An <see cref="InputPdf"/> object for adding the Pages property.</param>
        public FaxPrintJob(Printer printer, string recipientNumber, InputPdf inputPdf) : base(printer, inputPdf)
        {
            bool succeeded = false;
            try
            {
                if (!Printer.Fax)
                {
                    throw new PrintingException("This printer (" + Printer.Name + ") does not support faxing.");
                }
                _faxOptions = new FaxOptions(recipientNumber);
                succeeded = true;
            }
            finally
            {
                if (!succeeded)
                {
                    base.Dispose(true);
                }
            }
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="FaxPrintJob"/> class.
        /// </summary>
        /// <param name="printer">An <see cref="Printer"/> object that represents the printer.</param>
        /// <param name="recipientNumber">A telefone number for the recipient.</param>
        public FaxPrintJob(Printer printer, string recipientNumber) : base(printer)
        {
            bool succeeded = false;
            try
            {
                if (!Printer.Fax)
                {
                    throw new PrintingException("This printer (" + Printer.Name + ") does not support faxing.");
                }
                _faxOptions = new FaxOptions(recipientNumber);
                succeeded = true;
            }
            finally
            {
                if (!succeeded)
                {
                    base.Dispose(true);
                }
            }
        }

        /// <summary>
        /// Starts the fax with the fax service instead of the printer: keeps the fax context, takes
        /// its device context, and returns the fax id, which JobId holds while the fax is submitted.
        /// </summary>
        internal override unsafe int StartDocument()
        {
            _FaxOptions faxOptions = new _FaxOptions();
            try
            {
                _faxOptions.GetFaxOptions(&faxOptions);
                int faxId;
                IntPtr hdc;
                _faxContext = NativeMethods.FaxStartPrintJob(Printer.Name, DocumentName, &faxOptions, out faxId, out hdc);
                PrinterHdc = hdc;
                return faxId;
            }
            finally
            {
                _faxOptions.FreeFaxOptions(&faxOptions);
            }
        }

        /// <summary>
        /// Hands the cover page of the fax options, if any, to the fax service.
        /// </summary>
        internal override unsafe void CheckAddCoverPage()
        {
            FaxCoverPage coverPage = _faxOptions.CoverPage;
            if (coverPage != null)
            {
                _FaxCoverPageInfo coverPageInfo = new _FaxCoverPageInfo();
                try
                {
                    coverPage.SetCoverPageName(&coverPageInfo);
                    coverPage.GetFaxCoverPageInfo(&coverPageInfo);
                    NativeMethods.FaxPrintCoverPage(_faxContext, &coverPageInfo);
                }
                finally
                {
                    coverPage.FreeFaxCoverPageInfo(&coverPageInfo);
                }
            }
        }

        /// <summary>
        /// Frees the fax context and zeros the field; used on the disposing path.
        /// </summary>
        private unsafe void Dispose_internal()
        {
            if (_faxContext != IntPtr.Zero)
            {
                NativeMethods.FreeFaxContext(_faxContext);
                _faxContext = IntPtr.Zero;
            }
        }

        /// <summary>
        /// Performs the same release, used on the finalizer path.
        /// </summary>
        private unsafe void Dispose_Children()
        {
            if (_faxContext != IntPtr.Zero)
            {
                NativeMethods.FreeFaxContext(_faxContext);
                _faxContext = IntPtr.Zero;
            }
        }

        /// <summary> 
        /// Gets the fax options controlling how to submit a PDF document through a fax service.
        /// </summary>
        public FaxOptions FaxOptions
        {
            get
            {

                return _faxOptions;
            }
        }

        /// <summary>
        /// Releases the unmanaged resources used by the FaxPrintJob
        /// and optionally releases the managed resources.
        /// </summary>
        /// <param name="disposing"> True to release both managed and unmanaged resources;
        /// False to release only unmanaged resources. </param>
        protected override void Dispose(bool disposing)
        {
            // The fax context is freed first, and base cleanup runs in finally, so base resources
            // are released even if freeing the context throws.
            if (disposing)
            {
                try
                {
                    Dispose_internal();
                }
                finally
                {
                    // Dispose resources in base class as well
                    base.Dispose(true);
                }
            }
            else
            {
                // Dispose unmanaged resources:
                try
                {
                    // Finalizer path: only native resources are touched here and in
                    // base.Dispose(false).
                    Dispose_Children();
                }
                finally
                {
                    // Dispose unmanaged resources in base class as well
                    base.Dispose(false);
                }
            }
        }

    }
}
