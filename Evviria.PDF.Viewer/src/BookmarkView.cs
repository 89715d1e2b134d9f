/// <summary>
/// The bookmark pane filled with the outline of the viewer's open document.
/// </summary>
internal class BookmarkView : BookmarkPane
{
    internal BookmarkView(Evviria.PDF.Viewer.PdfViewer pdfViewer, Evviria.PDF.Viewer.PdfNavigationPanel pdfNavigationPanel)
        : base(pdfViewer, pdfNavigationPanel)
    {
        BookmarkPanel.AddNodes(Evviria.PDF.Viewer.Bookmark.Load(pdfViewer.DocumentHandle, System.IntPtr.Zero), null, 0);
    }
}
