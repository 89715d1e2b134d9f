/*
 * Holds one page wrapper per index of a loaded document, created once at construction and never
 * added to or removed afterwards; each wrapper keeps this list to reach the document when it opens
 * its native page.
 */
using System.Collections.Generic;

namespace Evviria.PDF.Printing
{
    /// <summary>
    /// The pages of an <see cref="InputPdf"/>.
    /// </summary>
    public class InputPdfPageList
    {
        internal InputPdfPageList(InputPdf document, int pageCount)
        {
            this.document = document;
            // A page count of zero or less leaves the list empty.
            for (int index = 0; index < pageCount; index++)
            {
                // Nothing native is opened here; each page loads itself on first use.
                this.pages.Add(new InputPdfPage(this, index));
            }
        }

        public int Count
        {
            get
            {
                return this.pages.Count;
            }
        }

        public InputPdfPage this[int index]
        {
            get
            {
                return this.pages[index];
            }
        }

        /// <summary>
        /// Pages read DocumentPtr through this to open themselves.
        /// </summary>
        internal InputPdf Document
        {
            get
            {
                return this.document;
            }
        }

        private InputPdf document;
        private List<InputPdfPage> pages = new List<InputPdfPage>();
    }
}
