using System;

namespace Evviria.PDF.Viewer
{
    /// <summary>
    /// Event data of the PdfViewerMouse event.
    /// </summary>
    public class PdfViewerMouseEventArgs : EventArgs
    {
    }
}
