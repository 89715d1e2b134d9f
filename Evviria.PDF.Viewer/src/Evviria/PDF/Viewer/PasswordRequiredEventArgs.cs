using System;

namespace Evviria.PDF.Viewer
{
    /// <summary>
    /// Event data of the PasswordRequired event.
    /// </summary>
    public class PasswordRequiredEventArgs : EventArgs
    {
    }
}
