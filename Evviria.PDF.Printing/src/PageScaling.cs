namespace Evviria.PDF.Printing
{
    /// <summary>
    /// How a page is sized and placed on the paper.
    /// </summary>
    public abstract class PageScaling
    {
        /// <summary>
        /// Gets a scaling that prints each page at its own size.
        /// </summary>
        public static ActualSizePageScaling ActualSize
        {
            get
            {
                return new ActualSizePageScaling();
            }
        }

        /// <summary>
        /// Draws the page on the printer device context of its job.
        /// </summary>
        internal abstract void Print(PrintJobPage printJobPage);
    }
}
