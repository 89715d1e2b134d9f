/*
 * Carries the document and printer name for a print about to start, both fixed when this assembly
 * creates the object, plus a CancelPrinting flag that handlers may set; the flag starts false
 * because the constructor leaves it at its default.
 */
using System;

namespace Evviria.PDF.Viewer
{
    public class DocumentPrintingEventArgs : EventArgs
    {
        private PdfDocument document;
        private string printerName;
        private bool cancelPrinting;

        public PdfDocument Document
        {
            get { return document; }
        }

        public string PrinterName
        {
            get { return printerName; }
        }

        public bool CancelPrinting
        {
            get { return cancelPrinting; }
            set { cancelPrinting = value; }
        }

        internal DocumentPrintingEventArgs(PdfDocument document, string printerName)
        {
            this.document = document;
            this.printerName = printerName;
        }
    }
}
