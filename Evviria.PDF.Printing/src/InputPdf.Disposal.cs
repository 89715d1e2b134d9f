/*
 * Handles teardown of an InputPdf. Explicit Dispose and the finalizer both close the PDFium
 * document, and CreateLoadException turns a load error code into the exception the constructor
 * throws. Dispose() also suppresses finalization, so the object is not closed again from the
 * finalizer thread.
 */
using System;
using System.Runtime.InteropServices;
using System.Runtime.ExceptionServices;

namespace Evviria.PDF.Printing
{
    public partial class InputPdf : IDisposable
    {
        /// <summary>
        /// Explicit disposal and finalization both end up in CloseDocument().
        /// </summary>
        private void Release()
        {
            this.CloseDocument();
        }

        /// <summary>
        /// The page list built in the constructor from the document's page count; CloseDocument
        /// disposes each entry.
        /// </summary>
        public InputPdfPageList Pages
        {
            get
            {
                return this.pages;
            }
        }
        
        
        internal unsafe global::DocumentInfo* DocInfo
        {
            get
            {
                return this.docInfo;
            }
        }
        
        
        /// <summary>
        /// The raw document handle, which becomes null once closed.
        /// </summary>
        internal unsafe void* DocumentPtr
        {
            get
            {
                return this.document;
            }
        }

        private unsafe global::DocumentInfo* docInfo;

        private unsafe byte* data;

        private unsafe void* document;

        private string firstText;
        private string secondText;
        private bool loaded;
        private string thirdText;
        private InputPdfPageList pages;
        private string fourthText;
        private string fifthText;
        private string sixthText;
        private static bool libraryLoaded;

        /// <summary>
        /// Codes 1 to 5 get specific messages, and code 4 an InvalidPasswordException. Any other
        /// code, such as 7, gives "Document could not be loaded (7).".
        /// </summary>
        private Exception CreateLoadException(int errorCode)
        {
            if (errorCode == 1)
            {
                return new DocumentLoadException("Document could not be loaded.");
            }
            if (errorCode == 2)
            {
                return new DocumentLoadException("File not found or could not be opened.");
            }
            if (errorCode == 3)
            {
                return new DocumentLoadException("File is not a valid PDF (it may be corrupted).");
            }
            if (errorCode == 4)
            {
                return new InvalidPasswordException("A valid password is required to load this document.");
            }
            if (errorCode == 5)
            {
                return new DocumentLoadException("File uses an unsupported security scheme.");
            }
            return new DocumentLoadException("Document could not be loaded (" + errorCode + ").");
        }
        
        
        /// <summary>
        /// Both branches reach CloseDocument, since Release only forwards to it, so the flag does
        /// not change what is freed.
        /// </summary>
        [HandleProcessCorruptedStateExceptions]
        protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            if (disposing)
            {
                this.Release();
            }
            else
            {
                this.CloseDocument();
            }
        }
        
        
        /// <summary>
        /// Call this once the document and its pages are no longer needed, since closing disposes
        /// every page.
        /// </summary>
        public void Dispose()
        {
            this.Dispose(true);
            GC.SuppressFinalize(this);
        }
    }
}
