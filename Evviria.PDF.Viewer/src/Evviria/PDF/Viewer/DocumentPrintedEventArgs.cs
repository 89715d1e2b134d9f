using System;

namespace Evviria.PDF.Viewer
{
    /// <summary>
    /// Event data of the DocumentPrinted event.
    /// </summary>
    public class DocumentPrintedEventArgs : EventArgs
    {
    }
}
