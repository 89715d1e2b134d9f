namespace Evviria.PDF.Printing
{
    /// <summary>
    /// Auto turns a page whose shape does not match the paper's; Portrait and Landscape are fixed.
    /// </summary>
    public enum OrientationType
    {
        Auto,
        Portrait,
        Landscape
    }
}
