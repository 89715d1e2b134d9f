namespace Evviria.PDF.Viewer
{
    /// <summary>
    /// The mouse tool of a PdfViewer, as its tool strip sets it.
    /// </summary>
    internal enum ToolStripCursorType
    {
        NoCursor,
        Pan,
        TextSelection,
        MarqueeZoom
    }
}
