using System;

namespace Evviria.PDF.Viewer
{
    /// <summary>
    /// Event data of the DocumentDisplayed event.
    /// </summary>
    public class DocumentDisplayedEventArgs : EventArgs
    {
    }
}
