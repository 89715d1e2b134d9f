using System;

namespace Evviria.PDF.Viewer
{
    /// <summary>
    /// Event data of the Searched event.
    /// </summary>
    public class SearchedEventArgs : EventArgs
    {
    }
}
