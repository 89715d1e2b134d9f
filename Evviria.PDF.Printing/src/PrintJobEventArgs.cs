using System;

namespace Evviria.PDF.Printing
{
    /// <summary>
    /// Data of the Succeeded and Updated events.
    /// </summary>
    public class PrintJobEventArgs : EventArgs
    {
        private PrintJob _printJob;

        internal PrintJobEventArgs(PrintJob printJob)
        {
            _printJob = printJob;
        }

        /// <summary>
        /// Gets the print job that raised the event.
        /// </summary>
        public PrintJob PrintJob
        {
            get
            {
                return _printJob;
            }
        }
    }
}
