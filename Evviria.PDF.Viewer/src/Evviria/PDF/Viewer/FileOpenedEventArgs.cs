using System;

namespace Evviria.PDF.Viewer
{
    /// <summary>
    /// Event data of the FileOpened event.
    /// </summary>
    public class FileOpenedEventArgs : EventArgs
    {
    }
}
