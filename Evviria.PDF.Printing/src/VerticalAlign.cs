namespace Evviria.PDF.Printing
{
    /// <summary>
    /// Vertical placement of a page on the paper.
    /// </summary>
    public enum VerticalAlign
    {
        Top,
        Middle,
        Bottom
    }
}
