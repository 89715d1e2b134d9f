using System;

namespace Evviria.PDF.Viewer
{
    /// <summary>
    /// Event data of the FileOpening event.
    /// </summary>
    public class FileOpeningEventArgs : EventArgs
    {
    }
}
