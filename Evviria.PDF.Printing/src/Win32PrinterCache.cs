/*
 * Builds a name-keyed map of the system's printers on first use and returns the same Win32Printer
 * for a name on every later lookup. PrinterNames, DefaultPrinter and GetPrinter all go through
 * Printers, so whichever runs first enumerates StandInPrinter.All.
 */
using System.Collections.Generic;

namespace Evviria.PDF.Printing
{
    /// <summary>
    /// The printers of the system, each created once.
    /// </summary>
    internal static class Win32PrinterCache
    {
        private static Dictionary<string, Win32Printer> _printers;

        private static Dictionary<string, Win32Printer> Printers
        {
            get
            {
                if (_printers == null)
                {
                    Dictionary<string, Win32Printer> printers = new Dictionary<string, Win32Printer>();
                    foreach (StandInPrinter printer in StandInPrinter.All)
                    {
                        // Assigning through the indexer means a later printer with the same name
                        // replaces an earlier one instead of throwing.
                        printers[printer.Name] = new Win32Printer(printer);
                    }
                    _printers = printers;
                }
                return _printers;
            }
        }

        /// <summary>
        /// The names of the printers Evviria.PDF.Printing knows.
        /// </summary>
        internal static string[] PrinterNames
        {
            get
            {
                return new List<string>(Printers.Keys).ToArray();
            }
        }

        internal static Win32Printer DefaultPrinter
        {
            get
            {
                // The default is looked up afresh in StandInPrinter.All each time, but the
                // Win32Printer returned is the cached one with that name.
                return Printers[StandInPrinter.All.Find(p => p.IsDefault).Name];
            }
        }

        /// <summary>
        /// Throws a PrintingException for a name no printer has.
        /// </summary>
        internal static Win32Printer GetPrinter(string name)
        {
            Win32Printer printer;
            // Null is checked first because Dictionary.TryGetValue throws ArgumentNullException
            // for a null key.
            if (name == null || !Printers.TryGetValue(name, out printer))
            {
                throw new PrintingException("The printer (" + name + ") could not be found.");
            }
            return printer;
        }
    }
}
