namespace Evviria.PDF.Printing
{
    /// <summary>
    /// The area an <see cref="AutoPageScaling"/> fits the page to.
    /// </summary>
    public enum ScaleTo
    {
        PagePrintableArea,
        PrintableArea
    }
}
