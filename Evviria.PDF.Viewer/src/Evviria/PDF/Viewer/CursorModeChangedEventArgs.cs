using System;

namespace Evviria.PDF.Viewer
{
    /// <summary>
    /// Event data of the CursorModeChanged event.
    /// </summary>
    public class CursorModeChangedEventArgs : EventArgs
    {
    }
}
