using System;

namespace Evviria.PDF.Viewer
{
    /// <summary>
    /// Event data of the SearchDialogShowing event.
    /// </summary>
    public class SearchDialogShowingEventArgs : EventArgs
    {
    }
}
