namespace Evviria.PDF.Printing
{
    /// <summary>
    /// The print options of a job. Each page uses them unless it has options of its own.
    /// </summary>
    public class PrintJobPrintOptions
    {
        /// <summary>
        /// Starts from the printer's DEVMODE, paper and source; the page is scaled to fit
        /// (shrinking only), turned to the paper's shape, centred, with annotations.
        /// </summary>
        internal PrintJobPrintOptions(PrintJob printJob)
        {
            Win32Printer printer = printJob.Printer.SharedPrinter;
            this.DevMode = printer.CreateDevMode();
            this.PaperSize = printer.PaperSize;
            this.PaperSource = printer.PaperSource;
            this.Scaling = new AutoPageScaling();
            this.Orientation = new PageOrientation();
            this.HorizontalAlign = HorizontalAlign.Center;
            this.VerticalAlign = VerticalAlign.Middle;
            this.PrintAnnotations = true;
        }

        public PaperSize PaperSize { get; set; }

        public PaperSource PaperSource { get; set; }

        public PageScaling Scaling { get; set; }

        public PageOrientation Orientation { get; private set; }

        public HorizontalAlign HorizontalAlign { get; set; }

        public VerticalAlign VerticalAlign { get; set; }

        public bool PrintAnnotations { get; set; }

        /// <summary>
        /// The job's DEVMODE; the device context is opened and reset with it.
        /// </summary>
        internal DevMode DevMode { get; private set; }
    }
}
