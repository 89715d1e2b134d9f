using System;

namespace Evviria.PDF.Viewer
{
    /// <summary>
    /// Event data of the TextSelecting event.
    /// </summary>
    public class TextSelectingEventArgs : EventArgs
    {
    }
}
