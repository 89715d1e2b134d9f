using System;
using System.Runtime.InteropServices;
using System.Collections.Generic;

namespace Evviria.PDF.Printing
{
    /// <summary> 
    /// Represents a print job, which you use to submit a document to a printer or a fax device.
    /// </summary>
    /// <remarks>
    /// PrintJob link to a traditional printer object in the Win32 GDI.
    /// </remarks>
    public partial class PrintJob : IDisposable
    {
        /// <summary>
        /// Printer device context. Dispose_internal treats both zero and -1 as no handle.
        /// </summary>
        IntPtr _printerHdc;

        int _jobId = 0;

        /// <summary>
        /// SetCompleteStatus sets this to the full page count.
        /// </summary>
        int _pagesPrinted = 0;

        PrintJobPageList _pages;

        string _documentName;

        bool _printing = false;

        PrintJobStatus _status = PrintJobStatus.NotStarted;

        bool _printJobAborted = false;

        PrintJobPrintOptions _printOptions;

        Printer _printer;

        /// <summary>
        /// Holds only the InputPdf objects this job opened itself from a file name. An InputPdf
        /// passed in by the caller is never added and stays the caller's to dispose. Null until
        /// first needed.
        /// </summary>
        List<InputPdf> _inputPdfsToDispose;

        /// <summary>
        /// Occurs when a print job has failed.
        /// </summary>
        public event PrintJobFailedEventHandler Failed;

        /// <summary>
        /// Occurs when a print job is submitted successfully. 
        /// </summary>
        public event PrintJobEventHandler Succeeded;

        /// <summary>
        /// Occurs when there is a notification of progress while a print job is submitted.
        /// </summary>
        public event PrintJobEventHandler Updated;

        /// <summary>
        /// Initializes a new instance of the <see cref="PrintJob"/> class.
        /// </summary>
        /// <param name="printerName">The name of the printer.</param>
        /// <param name="pdfFileName">The name of a PDF file for adding to the <see cref="Pages"/> property.</param>
        /// <param name="startPage">The start page (0-based) in the specified PDF file of the page for the page range added to the <see cref="Pages"/> property.</param>
        /// <param name="pageCount">The number of pages in the PDF file for the page range added to the <see cref="Pages"/> property.</param>
        public unsafe PrintJob(string printerName, string pdfFileName, int startPage, int pageCount)
        {
            _printerHdc = IntPtr.Zero;
            _jobId = 0;
            _pagesPrinted = 0;
            _printing = false;
            _status = PrintJobStatus.NotStarted;
            _printer = new Printer(printerName);

            // The job opened this file itself, so it records the InputPdf for disposal with the
            // job.
            InputPdf inputPdf = new InputPdf(pdfFileName);
            if (_inputPdfsToDispose == null)
            {
                _inputPdfsToDispose = new List<InputPdf>();
            }
            _inputPdfsToDispose.Add(inputPdf);

            _pages = new PrintJobPageList(this, pageCount);

            // Title must not be null. An empty title yields "Untitled", which keeps DocumentName
            // non-empty.
            if (inputPdf.Title.Length < 1)
            {
                _documentName = "Untitled";
            }
            else
            {
                _documentName = inputPdf.Title;
            }

            _printOptions = new PrintJobPrintOptions(this);

            _pages.Add(inputPdf, startPage, pageCount);

        }

        /// <summary>
        /// Initializes a new instance of the <see cref="PrintJob"/> class.
        /// </summary>
        /// <param name="printerName">The name of the printer.</param>
        /// <param name="pdfFileName">The name of a PDF file for adding to the <see cref="Pages"/> property.</param>
        public unsafe PrintJob(string printerName, string pdfFileName)
        {
            _printerHdc = IntPtr.Zero;
            _jobId = 0;
            _pagesPrinted = 0;
            _printing = false;
            _status = PrintJobStatus.NotStarted;
            _printer = new Printer(printerName);

            InputPdf inputPdf = new InputPdf(pdfFileName);
            if (_inputPdfsToDispose == null)
            {
                _inputPdfsToDispose = new List<InputPdf>();
            }
            _inputPdfsToDispose.Add(inputPdf);

            // The list is created with the document's full page count, because every page is added
            // below.
            _pages = new PrintJobPageList(this, inputPdf.Pages.Count);

            if (inputPdf.Title.Length < 1)
            {
                _documentName = "Untitled";
            }
            else
            {
                _documentName = inputPdf.Title;
            }

            _printOptions = new PrintJobPrintOptions(this);

            _pages.Add(inputPdf);
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="PrintJob"/> class.
        /// </summary>
        /// <param name="printerName">The name of the printer.</param>
        /// <param name="inputPdf">An <see cref="InputPdf"/> object for adding to the <see cref="Pages"/> property.</param>
        /// <param name="startPage">The start page (0-based) in current <see cref="InputPdf"/> object of the page for the page range added to the <see cref="Pages"/> property.</param>
        /// <param name="pageCount">The number of pages in the <see cref="InputPdf"/> object for the page range added to the <see cref="Pages"/> property.</param>
        public unsafe PrintJob(string printerName, InputPdf inputPdf, int startPage, int pageCount)
        {
            _printerHdc = IntPtr.Zero;
            _jobId = 0;
            _pagesPrinted = 0;
            _printing = false;
            _status = PrintJobStatus.NotStarted;
            _printer = new Printer(printerName);

            // The caller's InputPdf is not recorded for disposal; its lifetime stays with the
            // caller.
            _pages = new PrintJobPageList(this, pageCount);

            if (inputPdf.Title.Length < 1)
            {
                _documentName = "Untitled";
            }
            else
            {
                _documentName = inputPdf.Title;
            }

            _printOptions = new PrintJobPrintOptions(this);

            _pages.Add(inputPdf, startPage, pageCount);

        }

        /// <summary>
        /// Initializes a new instance of the <see cref="PrintJob"/> class.
        /// </summary>
        /// <param name="printerName">The name of the printer.</param>
        /// <param name="inputPdf">An <see cref="InputPdf"/> object for adding to the <see cref="Pages"/> property.</param>
        public unsafe PrintJob(string printerName, InputPdf inputPdf)
        {
            _printerHdc = IntPtr.Zero;
            _jobId = 0;
            _pagesPrinted = 0;
            _printing = false;
            _status = PrintJobStatus.NotStarted;
            _printer = new Printer(printerName);


            _pages = new PrintJobPageList(this, inputPdf.Pages.Count);

            if (inputPdf.Title.Length < 1)
            {
                _documentName = "Untitled";
            }
            else
            {
                _documentName = inputPdf.Title;
            }

            _printOptions = new PrintJobPrintOptions(this);

            _pages.Add(inputPdf);
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="PrintJob"/> class.
        /// </summary>
        /// <param name="printerName">The name of the printer.</param>
        public unsafe PrintJob(string printerName)
        {
            _printerHdc = IntPtr.Zero;
            _jobId = 0;
            _pagesPrinted = 0;
            _printing = false;
            _status = PrintJobStatus.NotStarted;
            _printer = new Printer(printerName);


            // There are no pages yet. 8 is only the size argument given to the empty list,
            // compared with pageCount or the document's page count in the other constructors.
            // Pages are added later through Pages.
            _pages = new PrintJobPageList(this, 8);

            // There is no PDF to take a title from, so the default name is used.
            _documentName = "Untitled";

            _printOptions = new PrintJobPrintOptions(this);

        }

        /// <summary>
        /// Initializes a new instance of the <see cref="PrintJob"/> class.
        /// </summary>
        /// <param name="printer">An <see cref="Printer"/> object that represents the printer.</param>
        /// <param name="pdfFileName">The name of a PDF file for adding to the <see cref="Pages"/> property.</param>
        /// <param name="startPage">The start page (0-based) in the specified PDF file of the page for the page range added to the <see cref="Pages"/> property.</param>
        /// <param name="pageCount">The number of pages in the PDF file for the page range added to the <see cref="Pages"/> property.</param>
        public unsafe PrintJob(Printer printer, string pdfFileName, int startPage, int pageCount)
        {
            _printerHdc = IntPtr.Zero;
            _jobId = 0;
            _pagesPrinted = 0;
            _printing = false;
            _status = PrintJobStatus.NotStarted;
            // The given Printer is used as is. Unlike the name overloads, no new Printer is
            // created.
            _printer = printer;

            InputPdf inputPdf = new InputPdf(pdfFileName);
            if (_inputPdfsToDispose == null)
            {
                _inputPdfsToDispose = new List<InputPdf>();
            }
            _inputPdfsToDispose.Add(inputPdf);

            _pages = new PrintJobPageList(this, pageCount);

            if (inputPdf.Title.Length < 1)
            {
                _documentName = "Untitled";
            }
            else
            {
                _documentName = inputPdf.Title;
            }

            _printOptions = new PrintJobPrintOptions(this);

            _pages.Add(inputPdf, startPage, pageCount);

        }

        /// <summary>
        /// Initializes a new instance of the <see cref="PrintJob"/> class.
        /// </summary>
        /// <param name="printer">An <see cref="Printer"/> object that represents the printer.</param>
        /// <param name="pdfFileName">The name of a PDF file for adding to the <see cref="Pages"/> property.</param>
        public unsafe PrintJob(Printer printer, string pdfFileName)
        {
            _printerHdc = IntPtr.Zero;
            _jobId = 0;
            _pagesPrinted = 0;
            _printing = false;
            _status = PrintJobStatus.NotStarted;
            _printer = printer;

            InputPdf inputPdf = new InputPdf(pdfFileName);
            if (_inputPdfsToDispose == null)
            {
                _inputPdfsToDispose = new List<InputPdf>();
            }
            _inputPdfsToDispose.Add(inputPdf);

            _pages = new PrintJobPageList(this, inputPdf.Pages.Count);

            if (inputPdf.Title.Length < 1)
            {
                _documentName = "Untitled";
            }
            else
            {
                _documentName = inputPdf.Title;
            }

            _printOptions = new PrintJobPrintOptions(this);

            _pages.Add(inputPdf);

        }

        /// <summary>
        /// Initializes a new instance of the <see cref="PrintJob"/> class.
        /// </summary>
        /// <param name="printer">An <see cref="Printer"/> object that represents the printer.</param>
        /// <param name="inputPdf">An <see cref="InputPdf"/> object for adding to the <see cref="Pages"/> property.</param>
        /// <param name="startPage">The start page (0-based) in current <see cref="InputPdf"/> object of the page for the page range added to the <see cref="Pages"/> property.</param>
        /// <param name="pageCount">The number of pages in the <see cref="InputPdf"/> object for the page range added to the <see cref="Pages"/> property.</param>
        public unsafe PrintJob(Printer printer, InputPdf inputPdf, int startPage, int pageCount)
        {
            _printerHdc = IntPtr.Zero;
            _jobId = 0;
            _pagesPrinted = 0;
            _printing = false;
            _status = PrintJobStatus.NotStarted;
            _printer = printer;

            _pages = new PrintJobPageList(this, pageCount);

            if (inputPdf.Title.Length < 1)
            {
                _documentName = "Untitled";
            }
            else
            {
                _documentName = inputPdf.Title;
            }

            _printOptions = new PrintJobPrintOptions(this);

            _pages.Add(inputPdf, startPage, pageCount);

        }

        /// <summary>
        /// Initializes a new instance of the <see cref="PrintJob"/> class.
        /// </summary>
        /// <param name="printer">An <see cref="Printer"/> object that represents the printer.</param>
        /// <param name="inputPdf">An <see cref="InputPdf"/> object for adding to the <see cref="Pages"/> property.</param>
        public unsafe PrintJob(Printer printer, InputPdf inputPdf)
        {
            _printerHdc = IntPtr.Zero;
            _jobId = 0;
            _pagesPrinted = 0;
            _printing = false;
            _status = PrintJobStatus.NotStarted;
            _printer = printer;

            _pages = new PrintJobPageList(this, inputPdf.Pages.Count);

            if (inputPdf.Title.Length < 1)
            {
                _documentName = "Untitled";
            }
            else
            {
                _documentName = inputPdf.Title;
            }

            _printOptions = new PrintJobPrintOptions(this);

            _pages.Add(inputPdf);

        }

        /// <summary>
        /// Initializes a new instance of the <see cref="PrintJob"/> class.
        /// </summary>
        /// <param name="printer">An <see cref="Printer"/> object that represents the printer.</param>
        public unsafe PrintJob(Printer printer)
        {
            _printerHdc = IntPtr.Zero;
            _jobId = 0;
            _pagesPrinted = 0;
            _printing = false;
            _status = PrintJobStatus.NotStarted;
            _printer = printer;

            _pages = new PrintJobPageList(this, 8);

            _documentName = "Untitled";

            _printOptions = new PrintJobPrintOptions(this);

        }

        /// <summary>
        /// Releases what this job alone owns: the InputPdf objects it opened itself and the printer
        /// device context. The list is cleared after disposing, so a repeated call disposes nothing
        /// twice.
        /// </summary>
        private unsafe void Dispose_internal()
        {
            if (_inputPdfsToDispose != null && _inputPdfsToDispose.Count > 0)
            {
                for (int index = 0; index < _inputPdfsToDispose.Count; index++)
                {
                    // Null entries are skipped, since items can also arrive through
                    // InputPdfsToDispose.
                    if (_inputPdfsToDispose[index] != null)
                    {
                        _inputPdfsToDispose[index].Dispose();
                    }
                }
                _inputPdfsToDispose.Clear();
            }



            // -1 is also treated as no handle, so only a real device context reaches
            // DeletePrinterHdc.
            if (_printerHdc != IntPtr.Zero && _printerHdc != new IntPtr(-1))
            {
                NativeMethods.DeletePrinterHdc(_printerHdc);
                // Reset so a repeated call does not delete the same handle again.
                _printerHdc = IntPtr.Zero;
            }

        }

        /// <summary> 
        /// Gets or sets the name of the document.
        /// This name appears in printer and fax queues.
        /// </summary>
        /// <value>
        /// The default value for this string is "Untitled".
        /// This value is exposed via the DOCINFO structure.<br/>
        /// The value cannot be changed while the print job is printing.<br/>
        /// This string cannot be null or an empty string. The value of <c>length</c>  must be greater than or equal to 1.
        /// </value>
        /// <remarks>
        /// A <see cref="PrintingException"/> is thrown when attempting to set the <see cref="DocumentName"/> property when it's value is null or has an invalid length value.
        /// Also a <see cref="PrintingException"/> is thrown if one tries to change the <see cref="DocumentName"/> property while a print job is active.
        /// </remarks>
        public string DocumentName
        {
            get
            {
                return _documentName;
            }
            // The printing check comes first, so while printing even a valid name throws.
            set
            {
                // if we are already printing then it is too late to change this value
                if (_printing)
                {
                    throw new PrintingException("The DocumentName property cannot be set while the print job is printing.");
                }
                else
                {
                    // Null and empty values get separate messages. Any non-empty string, including
                    // whitespace, is accepted.
                    if (value == null)
                    {
                        throw new PrintingException("The DocumentName property cannot be set to null.");
                    }
                    else if (value.Length < 1)
                    {
                        throw new PrintingException("The DocumentName property must have a string value and length of at least 1.");
                    }
                    else
                    {
                        _documentName = value;
                    }
                }
            }
        }

        /// <summary> 
        /// Gets a number that identifies the print job.
        /// </summary>
        /// <value>
        /// <para>
        /// Before the print job is actually printed, a <c>zero</c> value is returned.
        /// If a print job is not submitted asynchronously, this value always is <c>zero</c>.
        /// </para>
        /// <para> 
        /// If a <see cref="FaxPrintJob"/> object is being submitted at the moment, this value will represent the FAX ID for the current fax message.
        /// The ID value is exposed via the DOCINFO structure.</para>
        /// </value>
        /// <remarks>
        /// In the Win32API the jobid represents a unique number associated with that printjob.
        /// </remarks>
        public int JobId
        {
            get
            {
                return _jobId;
            }
        }

        /// <summary> 
        /// Gets the list of pages in the print job.
        /// </summary>
        /// <value>
        /// See <see cref="PrintJobPageList"/>.
        /// </value>
        /// <remarks>
        /// See the <see cref="PrintJobPageList.Add(Evviria.PDF.Printing.InputPdf)"/> methods for how to add pages to the list of pages to be printed.
        /// </remarks>
        public PrintJobPageList Pages
        {
            get
            {
                return _pages;
            }
        }

        /// <summary> 
        /// Gets the number of pages that were successfully printed.
        /// </summary>
        /// <value>
        /// The page count of the printed document.
        /// </value>
        public int PagesPrinted
        {
            get
            {
                return _pagesPrinted;
            }
        }

        /// <summary> 
        /// Gets the printer of the print job.
        /// </summary>
        /// <value>
        /// See <see cref="Printer" />
        /// </value>
        public Printer Printer
        {
            get
            {
                return _printer;
            }
        }

        /// <summary> 
        /// Gets the print options that will be applied to the pending print job once an Print method is started.
        /// </summary>
        /// <value>
        /// The print options that will be applied to the pending print job once an Print method is started.
        /// </value>
        public PrintJobPrintOptions PrintOptions
        {
            get
            {
                return _printOptions;
            }
        }

        /// <summary> 
        /// Gets the status of the printing.
        /// </summary>
        /// <value>
        /// See <see cref="PrintJobStatus"/>.
        /// </value>
        public PrintJobStatus Status
        {
            get
            {
                return _status;
            }
        }

        /// <summary>
        /// Adds a license to the library.
        /// </summary>
        /// <param name="licenseKey">The license key to be added to the library.</param>
        /// <returns><c>true</c> if the license key is added successfully; <c>false</c> otherwise.</returns>
        public static bool AddLicense(string licenseKey)
        {
            return Licensing.AddLicense(licenseKey);
        }

        /// <summary>
        /// Whatever is stored here is deleted by Dispose_internal unless it is zero or -1, so the
        /// job takes over the handle.
        /// </summary>
        internal unsafe IntPtr PrinterHdc
        {
            get
            {
                return _printerHdc;
            }
            set
            {
                _printerHdc = value;
            }
        }

        internal bool PrintJobAborted
        {
            get
            {
                return _printJobAborted;
            }
            set
            {
                _printJobAborted = value;
            }
        }

        /// <summary>
        /// Created on first use, because the constructors that take an InputPdf never create the
        /// list. Anything added here is disposed with the job.
        /// </summary>
        internal List<InputPdf> InputPdfsToDispose
        {
            get
            {
                if (_inputPdfsToDispose == null)
                {
                    _inputPdfsToDispose = new List<InputPdf>();
                }
                return _inputPdfsToDispose;
            }
        }

        /// <summary>
        /// Raised only when there are subscribers. Handlers run synchronously on the calling
        /// thread, and an exception from a handler reaches the caller.
        /// </summary>
        internal void OnFailed(PrintJobFailedEventArgs args)
        {
            if (Failed != null)
            {
                Failed(this, args);
            }
        }

        internal void OnSucceeded(PrintJobEventArgs args)
        {
            if (Succeeded != null)
            {
                Succeeded(this, args);
            }
        }

        internal void OnUpdated(PrintJobEventArgs args)
        {
            if (Updated != null)
            {
                Updated(this, args);
            }
        }

        /// <summary>
        /// Hook for derived types; the base job adds no cover page.
        /// </summary>
        internal virtual void CheckAddCoverPage()
        {

        }

        #region "Internal Methods"
        /// <summary>
        /// Marks every page as printed. A job with 5 pages reports PagesPrinted as 5, whatever
        /// count printing had reached before.
        /// </summary>
        internal void SetCompleteStatus()
        {
            _status = PrintJobStatus.Complete;
            _pagesPrinted = Pages.Count;
        }

        internal void SetStatusUnavailable()
        {
            _status = PrintJobStatus.StatusUnAvailable;
        }

        #endregion

        /// <summary> 
        /// Allows an instance of this class to attempt to free resources and perform other cleanup operations before garbage is reclaimed by the App.
        /// </summary>
        /// <remarks>
        /// Developers are recommended not to override this method. 
        /// They are recommended to use <see cref="Dispose()"/> instead to properly free unmanaged resources.
        /// </remarks>
        ~PrintJob()
        {
            // The finalizer takes only the unmanaged path; other managed objects may already have
            // been finalized by then.
            Dispose(false);
        }

        private void Init()
        {
            _printOptions = new PrintJobPrintOptions(this);
        }

        /// <summary>
        /// Releases the unmanaged resources used by the PrintJob
        /// and optionally releases the managed resources.
        /// </summary>
        /// <param name="disposing"> True to release both managed and unmanaged resources;
        /// False to release only unmanaged resources. </param>
        protected virtual void Dispose(bool disposing)
        {
            // The two paths are exclusive: true runs DisposeManaged, and false runs
            // Dispose_internal.
            if (disposing)
            {
                // Dispose managed resources as well
                DisposeManaged();
            }
            else
            {
                // Dispose unmanaged resources
                Dispose_internal();
            }
        }

        /// <summary> 
        /// Performs application-defined tasks associated with freeing, releasing, or resetting unmanaged resources.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            // Finalization is suppressed after cleanup so that Dispose(false) does not run again
            // later.
            GC.SuppressFinalize(this);
        }
    }
}
