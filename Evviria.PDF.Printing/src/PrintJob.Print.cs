using System;

namespace Evviria.PDF.Printing
{
    public partial class PrintJob
    {
        /// <summary>
        /// Prints the pages of <see cref="Pages"/> with the <see cref="PrintOptions"/>, raising
        /// <see cref="Updated"/> after each page and <see cref="Succeeded"/> at the end.
        /// </summary>
        /// <remarks>
        /// A failure raises <see cref="Failed"/> and is then thrown to the caller.
        /// </remarks>
        public void Print()
        {
            _printing = true;
            _status = PrintJobStatus.Printing;
            try
            {
                _jobId = StartDocument();
                CheckAddCoverPage();
                for (int index = 0; index < _pages.Count; index++)
                {
                    _pages[index].Print();
                    _pagesPrinted = index + 1;
                    OnUpdated(new PrintJobEventArgs(this));
                }
                NativeMethods.EndDoc(_printerHdc);
                SetCompleteStatus();
            }
            catch (Exception exception)
            {
                _status = PrintJobStatus.Failed;
                OnFailed(new PrintJobFailedEventArgs(this, exception));
                throw;
            }
            finally
            {
                if (_printerHdc != IntPtr.Zero)
                {
                    NativeMethods.DeletePrinterHdc(_printerHdc);
                    _printerHdc = IntPtr.Zero;
                }
                _jobId = 0;
                _printing = false;
            }
            OnSucceeded(new PrintJobEventArgs(this));
        }

        /// <summary>
        /// Opens the printer's device context with the job's DEVMODE and starts the document.
        /// Returns the job id, 0 as this submission is not asynchronous.
        /// </summary>
        internal virtual int StartDocument()
        {
            _printerHdc = NativeMethods.CreatePrinterHdc(_printer.SharedPrinter.Name, _printOptions.DevMode);
            NativeMethods.StartDoc(_printerHdc, _documentName);
            return 0;
        }

        private void DisposeManaged()
        {
            Dispose_internal();
        }
    }
}
