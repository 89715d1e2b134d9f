namespace Evviria.PDF.Printing
{
    /// <summary>
    /// Represents a printer.
    /// </summary>
    public class Printer
    {
        /// <summary>
        /// Created on the first read of Default and reused after that.
        /// </summary>
        private static Printer _defaultPrinter;

        Win32Printer _sharedPrinter;

        internal Printer(Win32Printer sharedPrinter)
        {
            _sharedPrinter = sharedPrinter;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="Printer"/> class.
        /// </summary>
        /// <param name="printerName">The name of the printer.</param>
        public Printer(string printerName)
        {
            // The native printer object is obtained from Win32PrinterCache by name rather than
            // built here.
            _sharedPrinter = Win32PrinterCache.GetPrinter(printerName);
        }

        /// <summary> 
        /// Gets the default printer.
        /// </summary>
        public static Printer Default
        {
            get
            {
                if (_defaultPrinter == null)
                {
                    _defaultPrinter = new Printer(Win32PrinterCache.DefaultPrinter);
                }
                return _defaultPrinter;
            }

        }


        /// <summary>
        /// Gets the name of the printer.
        /// </summary>
        public string Name
        {
            get
            {
                return _sharedPrinter.Name;
            }
        }

        /// <summary>
        /// Gets a value telling whether the printer is a fax device.
        /// </summary>
        public bool Fax
        {
            get
            {
                return _sharedPrinter.Fax;
            }
        }

        internal Win32Printer SharedPrinter
        {
            get
            {
                return _sharedPrinter;
            }
        }

    } // end class
} // end namespace
