using System;

namespace Evviria.PDF.Viewer
{
    /// <summary>
    /// Event data of the ExceptionOccurred event: the exception the viewer or its tools caught.
    /// </summary>
    public class ExceptionOccurredEventArgs : EventArgs
    {
        private Exception exception;

        public Exception Exception
        {
            get { return exception; }
        }

        internal ExceptionOccurredEventArgs(Exception exception)
        {
            this.exception = exception;
        }
    }
}
