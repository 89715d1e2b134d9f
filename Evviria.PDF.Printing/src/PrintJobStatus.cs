namespace Evviria.PDF.Printing
{
    /// <summary>
    /// The state of a print job.
    /// </summary>
    public enum PrintJobStatus
    {
        NotStarted,
        Printing,
        Complete,
        Failed,
        StatusUnAvailable
    }
}
