using System;

namespace Evviria.PDF.Viewer
{
    /// <summary>
    /// Event data of the TextSelected event.
    /// </summary>
    public class TextSelectedEventArgs : EventArgs
    {
    }
}
