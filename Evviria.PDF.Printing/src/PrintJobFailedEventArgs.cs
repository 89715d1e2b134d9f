using System;

namespace Evviria.PDF.Printing
{
    /// <summary>
    /// Data of the Failed event.
    /// </summary>
    public class PrintJobFailedEventArgs : PrintJobEventArgs
    {
        private Exception _exception;

        internal PrintJobFailedEventArgs(PrintJob printJob, Exception exception) : base(printJob)
        {
            _exception = exception;
        }

        /// <summary>
        /// Gets the exception that made the job fail.
        /// </summary>
        public Exception Exception
        {
            get
            {
                return _exception;
            }
        }
    }
}
