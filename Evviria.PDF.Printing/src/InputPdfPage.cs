/*
 * Wraps one page of a PDF document and loads the native PDFium page handle only when it is first
 * needed. The handle is closed on request or on disposal. FpdfPage loads the handle from the
 * owning list's document and the stored page index. Height and Width read through that handle once
 * and cache the result. ClosePage frees the handle but keeps the list, so a later read can load
 * the page again, while Dispose frees the handle and drops the list reference.
 */
using System;
using System.Runtime.InteropServices;
using System.Runtime.ExceptionServices;

namespace Evviria.PDF.Printing
{
    public class InputPdfPage : IDisposable
    {
        /// <summary>
        /// Runs on the finalizer path of Dispose(bool): it closes the handle if one is open and
        /// then drops the list.
        /// </summary>
        private unsafe void ReleaseOnFinalize()
        {
            if (this.page != null)
            {
                NativeMethods.ClosePage(this.page);
                this.page = null;
            }
            this.pageList = null;
        }

        public unsafe double Height
        {
            get
            {
                // Reading the height loads the native page if it is not open and leaves it open.
                // The cached value outlives a later ClosePage, so the page is not reloaded for it.
                if (this.height == null)
                {
                    this.height = NativeMethods.GetPageHeight(this.FpdfPage);
                }
                return this.height.Value;
            }
        }

        public unsafe double Width
        {
            get
            {
                if (this.width == null)
                {
                    this.width = NativeMethods.GetPageWidth(this.FpdfPage);
                }
                return this.width.Value;
            }
        }

        /// <summary>
        /// Opens nothing; the native page is loaded on the first read of FpdfPage.
        /// </summary>
        internal unsafe InputPdfPage(InputPdfPageList pageList, int pageIndex)
        {
            this.page = null;
            this.pageList = pageList;
            this.pageIndex = pageIndex;
        }
        
        
        internal unsafe void* FpdfPage
        {
            get
            {
                // Loads through the document pointer of the owning list, so pageList must still be
                // set when this runs.
                if (this.page == null)
                {
                    this.page = NativeMethods.LoadPage(this.pageList.Document.DocumentPtr, this.pageIndex);
                }
                return this.page;
            }
        }
        
        
        /// <summary>
        /// Frees the native page but keeps pageList and the cached sizes, so the next FpdfPage read
        /// can reopen the page.
        /// </summary>
        internal unsafe void ClosePage()
        {
            if (this.page != null)
            {
                NativeMethods.ClosePage(this.page);
                this.page = null;
            }
        }
        
        
        [HandleProcessCorruptedStateExceptions]
        protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            // Both branches close the native page and drop the list; disposing only chooses which
            // of the two methods runs.
            if (disposing)
            {
                this.Release();
            }
            else
            {
                this.ReleaseOnFinalize();
            }
        }
        
        
        public void Dispose()
        {
            this.Dispose(true);
            // The native page has already been released, so the garbage collector is told to skip
            // finalization.
            GC.SuppressFinalize(this);
        }
        
        
        private unsafe void Release()
        {
            if (this.page != null)
            {
                NativeMethods.ClosePage(this.page);
                this.page = null;
            }
            this.pageList = null;
        }

        private unsafe void* page;
        private InputPdfPageList pageList;
        private int pageIndex;
        /// <summary>
        /// Both are null until the first read of Height or Width, then keep that value for the life
        /// of the object.
        /// </summary>
        private double? height;
        private double? width;
    }
}
