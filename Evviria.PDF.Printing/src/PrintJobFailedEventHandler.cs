namespace Evviria.PDF.Printing
{
    /// <summary>
    /// Handles the Failed event of a <see cref="PrintJob"/>.
    /// </summary>
    public delegate void PrintJobFailedEventHandler(object sender, PrintJobFailedEventArgs e);
}
