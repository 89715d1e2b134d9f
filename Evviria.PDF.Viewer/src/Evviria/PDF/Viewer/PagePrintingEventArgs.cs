using System;

namespace Evviria.PDF.Viewer
{
    /// <summary>
    /// Event data of the PagePrinting event.
    /// </summary>
    public class PagePrintingEventArgs : EventArgs
    {
    }
}
