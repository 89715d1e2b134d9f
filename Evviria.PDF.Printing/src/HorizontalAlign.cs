namespace Evviria.PDF.Printing
{
    /// <summary>
    /// Horizontal placement of a page on the paper.
    /// </summary>
    public enum HorizontalAlign
    {
        Left,
        Center,
        Right
    }
}
