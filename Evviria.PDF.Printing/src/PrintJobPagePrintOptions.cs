/*
 * Holds one page's print settings, copied from the job's options when PrintJobPage first creates
 * them, so later assignments to the job's properties no longer reach a page that has these
 * options.
 */
namespace Evviria.PDF.Printing
{
    /// <summary>
    /// The print options of one page. They start from the job's options at the time they are
    /// created.
    /// </summary>
    public class PrintJobPagePrintOptions
    {
        internal PrintJobPagePrintOptions(PrintJob printJob)
        {
            PrintJobPrintOptions options = printJob.PrintOptions;
            this.PaperSize = options.PaperSize;
            this.PaperSource = options.PaperSource;
            this.Scaling = options.Scaling;
            // Orientation is the only member built as a new object from the job's value rather
            // than assigned as is; its private setter means this constructor is the only place it
            // is set.
            this.Orientation = new PageOrientation(options.Orientation);
            this.HorizontalAlign = options.HorizontalAlign;
            this.VerticalAlign = options.VerticalAlign;
            this.PrintAnnotations = options.PrintAnnotations;
        }

        public PaperSize PaperSize { get; set; }

        public PaperSource PaperSource { get; set; }

        public PageScaling Scaling { get; set; }

        public PageOrientation Orientation { get; private set; }

        public HorizontalAlign HorizontalAlign { get; set; }

        public VerticalAlign VerticalAlign { get; set; }

        public bool PrintAnnotations { get; set; }
    }
}
