namespace Evviria.PDF.Printing
{
    /// <summary>
    /// Handles the Succeeded and Updated events of a <see cref="PrintJob"/>.
    /// </summary>
    public delegate void PrintJobEventHandler(object sender, PrintJobEventArgs e);
}
