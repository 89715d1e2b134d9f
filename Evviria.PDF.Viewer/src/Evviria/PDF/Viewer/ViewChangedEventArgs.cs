using System;

namespace Evviria.PDF.Viewer
{
    /// <summary>
    /// Event data of the ViewChanged event.
    /// </summary>
    public class ViewChangedEventArgs : EventArgs
    {
    }
}
