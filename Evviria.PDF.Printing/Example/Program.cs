/*
 * Reads command-line options into a shared dictionary, then builds either a plain print job or a
 * fax job with its fax and cover page settings. It prints the job and reports the page count and
 * the folder where page images go. Main fills the dictionary before any call to Option, which only
 * reads it. Exit codes are 0 on success, 1 when printing throws PrintingException and 2 for a
 * usage error.
 */
using System;
using System.Collections.Generic;
using System.IO;
using Evviria.PDF.Printing;

namespace PrintExample
{
    /// <summary>
    /// Prints a PDF to a printer (the default one unless --printer is given), optionally a page
    /// range, or faxes it with --fax, and says where the page images went.
    /// </summary>
    internal static class Program
    {
        private const string Usage = "Usage: PrintExample.exe <file.pdf> [--printer NAME] [--pages FIRST-LAST]\n"
            + "       [--fax NUMBER [--recipient NAME] [--sender NAME] [--company NAME] [--dept NAME] [--billing CODE]\n"
            + "        [--cover NAME [--subject TEXT] [--note TEXT]]]";

        /// <summary>
        /// Shared by Main and Option. A repeated flag overwrites the earlier value, and unknown
        /// flags are stored but never read.
        /// </summary>
        private static Dictionary<string, string> options = new Dictionary<string, string>();

        private static string Option(string name)
        {
            string value;
            // A missing flag gives null, which the later lines treat as "not given".
            return options.TryGetValue(name, out value) ? value : null;
        }

        private static int Main(string[] args)
        {
            // Arguments after the file are read as flag/value pairs; for example, a.pdf --printer
            // P --pages 2-4 gives two entries. This runs before the length check, so with an even
            // count the last unpaired argument is skipped and usage is then printed.
            for (int index = 1; index + 1 < args.Length; index += 2)
            {
                options[args[index]] = args[index + 1];
            }
            if (args.Length < 1 || args.Length % 2 == 0)
            {
                Console.Error.WriteLine(Usage);
                return 2;
            }
            string pdf = args[0];
            // A count of -1 means no range was given, which selects the whole-document
            // constructors below.
            int start = 0, count = -1;
            if (Option("--pages") != null)
            {
                string[] range = Option("--pages").Split('-');
                // Pages are one-based on the command line and zero-based here. For example, 3-5
                // gives start 2 and count 3, and a single 4 gives start 3 and count 1. These
                // parses sit outside the try, which catches only PrintingException.
                start = int.Parse(range[0]) - 1;
                count = int.Parse(range[range.Length - 1]) - start;
            }
            try
            {
                string printerName = Option("--printer") ?? Printer.Default.Name;
                string number = Option("--fax");
                PrintJob job;
                if (number == null)
                {
                    job = count < 0 ? new PrintJob(printerName, pdf) : new PrintJob(printerName, pdf, start, count);
                }
                else
                {
                    FaxPrintJob fax = count < 0 ? new FaxPrintJob(printerName, number, pdf) : new FaxPrintJob(printerName, number, pdf, start, count);
                    fax.FaxOptions.RecipientName = Option("--recipient");
                    fax.FaxOptions.SenderName = Option("--sender");
                    fax.FaxOptions.SenderCompany = Option("--company");
                    fax.FaxOptions.SenderDept = Option("--dept");
                    fax.FaxOptions.SenderBillingCode = Option("--billing");
                    if (Option("--cover") != null)
                    {
                        fax.FaxOptions.CoverPage = new NamedFaxCoverPage(Option("--cover"))
                        {
                            RecipientName = Option("--recipient"), RecipientFaxNumber = number, SenderName = Option("--sender"),
                            SenderCompany = Option("--company"), SenderDepartment = Option("--dept"), Subject = Option("--subject"), Note = Option("--note")
                        };
                    }
                    job = fax;
                }
                // PagesPrinted is read inside the using block, before the job is disposed.
                using (job)
                {
                    job.Print();
                    Console.WriteLine((number == null ? "Printed " : "Faxed ") + job.PagesPrinted + " page(s) of " + pdf + " on " + printerName + ".");
                }
            }
            catch (PrintingException exception)
            {
                Console.Error.WriteLine(exception.Message);
                return 1;
            }
            string folder = Environment.GetEnvironmentVariable("EVVIRIA_PRINT_OUTPUT");
            // Only reports the folder; nothing here creates it or checks its contents.
            Console.WriteLine("Page images: " + (string.IsNullOrEmpty(folder) ? Path.Combine(Path.GetTempPath(), "EvviriaPrintOutput") : folder));
            return 0;
        }
    }
}
