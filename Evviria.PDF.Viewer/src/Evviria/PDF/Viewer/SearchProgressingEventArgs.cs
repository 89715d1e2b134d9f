using System;

namespace Evviria.PDF.Viewer
{
    /// <summary>
    /// Event data of the SearchProgressing event.
    /// </summary>
    public class SearchProgressingEventArgs : EventArgs
    {
    }
}
