using System;

/// <summary>
/// Event data of a bookmark action: the bookmark whose page is to be shown.
/// </summary>
internal class BookmarkActionEventArgs : EventArgs
{
    private Evviria.PDF.Viewer.Bookmark bookmark;

    internal BookmarkActionEventArgs(Evviria.PDF.Viewer.Bookmark bookmark)
    {
        this.bookmark = bookmark;
    }

    internal Evviria.PDF.Viewer.Bookmark Bookmark
    {
        get
        {
            return bookmark;
        }
    }
}
