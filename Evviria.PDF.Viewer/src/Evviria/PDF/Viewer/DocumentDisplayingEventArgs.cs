using System;

namespace Evviria.PDF.Viewer
{
    /// <summary>
    /// Event data of the DocumentDisplaying event.
    /// </summary>
    public class DocumentDisplayingEventArgs : EventArgs
    {
    }
}
