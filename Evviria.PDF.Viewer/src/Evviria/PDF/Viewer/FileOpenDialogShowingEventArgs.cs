using System;

namespace Evviria.PDF.Viewer
{
    /// <summary>
    /// Event data of the FileOpenDialogShowing event.
    /// </summary>
    public class FileOpenDialogShowingEventArgs : EventArgs
    {
    }
}
