using System;

namespace Evviria.PDF.Viewer
{
    /// <summary>
    /// Event data of the FileOpenFailed event.
    /// </summary>
    public class FileOpenFailedEventArgs : EventArgs
    {
    }
}
