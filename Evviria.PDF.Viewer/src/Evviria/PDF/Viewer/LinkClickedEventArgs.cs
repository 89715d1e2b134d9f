using System;

namespace Evviria.PDF.Viewer
{
    /// <summary>
    /// Event data of the LinkClick event.
    /// </summary>
    public class LinkClickedEventArgs : EventArgs
    {
    }
}
