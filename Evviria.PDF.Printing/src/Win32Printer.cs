namespace Evviria.PDF.Printing
{
    /// <summary>
    /// A printer of the system with its paper, source and default DEVMODE.
    /// </summary>
    internal class Win32Printer
    {
        private StandInPrinter _printer;

        private PaperSize _paperSize;

        private PaperSource _paperSource;

        internal Win32Printer(StandInPrinter printer)
        {
            _printer = printer;
            _paperSize = new PaperSize(this, printer.PaperName, printer.PaperCode, printer.PaperWidth, printer.PaperHeight);
            _paperSource = new PaperSource(printer.CreateDevMode().DefaultSource);
        }

        internal string Name
        {
            get
            {
                return _printer.Name;
            }
        }

        internal bool Fax
        {
            get
            {
                return _printer.CanFax;
            }
        }

        internal PaperSize PaperSize
        {
            get
            {
                return _paperSize;
            }
        }

        internal PaperSource PaperSource
        {
            get
            {
                return _paperSource;
            }
        }

        /// <summary>
        /// A copy of the driver's default DEVMODE (DocumentProperties on Windows).
        /// </summary>
        internal DevMode CreateDevMode()
        {
            return _printer.CreateDevMode();
        }
    }
}
