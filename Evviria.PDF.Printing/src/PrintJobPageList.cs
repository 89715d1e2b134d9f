using System.Collections.Generic;

namespace Evviria.PDF.Printing
{
    /// <summary>
    /// The pages of a print job, in printing order.
    /// </summary>
    public class PrintJobPageList
    {
        private PrintJob _printJob;

        private List<PrintJobPage> _pages;

        internal PrintJobPageList(PrintJob printJob, int capacity)
        {
            _printJob = printJob;
            _pages = new List<PrintJobPage>(capacity);
        }

        /// <summary>
        /// Gets the number of pages.
        /// </summary>
        public int Count
        {
            get
            {
                return _pages.Count;
            }
        }

        /// <summary>
        /// Gets the page at the index (0-based).
        /// </summary>
        public PrintJobPage this[int index]
        {
            get
            {
                return _pages[index];
            }
        }

        /// <summary>
        /// Adds every page of the PDF.
        /// </summary>
        public void Add(InputPdf inputPdf)
        {
            Add(inputPdf, 0, inputPdf.Pages.Count);
        }

        /// <summary>
        /// Adds pageCount pages of the PDF from startPage (0-based).
        /// </summary>
        public void Add(InputPdf inputPdf, int startPage, int pageCount)
        {
            for (int index = startPage; index < startPage + pageCount; index++)
            {
                _pages.Add(new PrintJobPage(_printJob, inputPdf.Pages[index]));
            }
        }
    }
}
