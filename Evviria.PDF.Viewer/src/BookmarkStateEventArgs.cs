/*
 * Event data with a Handled flag that only code in this assembly can create, read or set; the flag
 * starts false.
 */
using System;

public class BookmarkStateEventArgs : System.EventArgs
{

    internal BookmarkStateEventArgs()
    {
    }

    internal bool Handled
    {
        get
        {
            return handled;
        }
        set
        {
            handled = value;
        }
    }
    private bool handled;

    private bool secondFlag;

    private bool thirdFlag;
}
