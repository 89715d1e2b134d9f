using System;
using System.Security;
using System.Runtime.InteropServices;
using System.Runtime.ExceptionServices;

namespace Evviria.PDF.Printing
{
    /// <summary>
    /// Prints the page at its own size, converting page units to device pixels with no scaling. It
    /// turns the page a quarter turn when the paper's shape does not match the requested or
    /// detected orientation.
    /// </summary>
    public class ActualSizePageScaling : PageScaling
    {
        internal ActualSizePageScaling()
        {
        }
        
        
        /// <summary>
        /// Reads the paper size from the printer's device context, then chooses a normal or turned
        /// layout. Square paper, where width equals height, always takes the turned branch for an
        /// explicit orientation.
        /// </summary>
        internal override unsafe void Print(PrintJobPage printJobPage)
        {
            int paperWidth = NativeMethods.a(printJobPage.Hdc, 110);
            int paperHeight = NativeMethods.a(printJobPage.Hdc, 111);
            OrientationType type = printJobPage.InheritedOrientation.Type;
            // A fixed orientation is compared with the paper's shape. With Auto, the page's own
            // shape is compared with it instead.
            if (type != OrientationType.Auto)
            {
                if (type != OrientationType.Landscape)
                {
                    if (paperHeight > paperWidth)
                    {
                        this.PrintNormal(printJobPage, paperWidth, paperHeight);
                    }
                    else
                    {
                        this.PrintRotated(1, printJobPage, paperWidth, paperHeight);
                    }
                }
                else if (paperWidth > paperHeight)
                {
                    this.PrintNormal(printJobPage, paperWidth, paperHeight);
                }
                else
                {
                    this.PrintRotated(1, printJobPage, paperWidth, paperHeight);
                }
            }
            else if ((paperWidth > paperHeight && printJobPage.InputPdfPage.Width < printJobPage.InputPdfPage.Height) || (paperWidth < paperHeight && printJobPage.InputPdfPage.Width > printJobPage.InputPdfPage.Height))
            {
                this.PrintRotated(1, printJobPage, paperWidth, paperHeight);
            }
            else
            {
                this.PrintNormal(printJobPage, paperWidth, paperHeight);
            }
        }
        
        
        /// <summary>
        /// Page units are treated as 1/72 of the device resolution. For example, a width of 612 at
        /// dpiX 600 gives 612 * 600 / 72 = 5100 pixels, truncated toward zero.
        /// </summary>
        private unsafe void PrintNormal(PrintJobPage printJobPage, int paperWidth, int paperHeight)
        {
            int offsetX = NativeMethods.a(printJobPage.Hdc, 112);
            int offsetY = NativeMethods.a(printJobPage.Hdc, 113);
            int dpiX = NativeMethods.a(printJobPage.Hdc, 88);
            int dpiY = NativeMethods.a(printJobPage.Hdc, 90);
            int width = (int)((double)printJobPage.InputPdfPage.Width * (double)dpiX / 72.0);
            int height = (int)((double)printJobPage.InputPdfPage.Height * (double)dpiY / 72.0);
            HorizontalAlign inheritedHorizontalAlign = printJobPage.InheritedHorizontalAlign;
            int x;
            // Positions are measured on the whole paper and then shifted left and up by offsetX
            // and offsetY. Left alignment therefore starts at -offsetX.
            if (inheritedHorizontalAlign != HorizontalAlign.Left)
            {
                if (inheritedHorizontalAlign != HorizontalAlign.Center)
                {
                    x = paperWidth - width - offsetX;
                }
                else
                {
                    // Integer division rounds the centring gap toward zero. For example, (5100 -
                    // 5000) / 2 = 50.
                    x = (paperWidth - width) / 2 - offsetX;
                }
            }
            else
            {
                x = -offsetX;
            }
            VerticalAlign inheritedVerticalAlign = printJobPage.InheritedVerticalAlign;
            int y;
            if (inheritedVerticalAlign != VerticalAlign.Top)
            {
                if (inheritedVerticalAlign != VerticalAlign.Middle)
                {
                    y = paperHeight - height - offsetY;
                }
                else
                {
                    y = (paperHeight - height) / 2 - offsetY;
                }
            }
            else
            {
                y = -offsetY;
            }
            int flags = 0;
            if (printJobPage.InheritedPrintAnnotations)
            {
                flags = 1;
            }
            // When Rotated is set, the unturned page is drawn with rotation 2 instead of 0.
            if (printJobPage.InheritedOrientation.Rotated)
            {
                InputPdf.a(printJobPage.Hdc, printJobPage.InputPdfPage.FpdfPage, x, y, width, height, 2, flags);
                return;
            }
            InputPdf.a(printJobPage.Hdc, printJobPage.InputPdfPage.FpdfPage, x, y, width, height, 0, flags);
        }
        
        
        /// <summary>
        /// The page's height becomes the drawn width and its width becomes the drawn height, so the
        /// turned page fits the paper's shape.
        /// </summary>
        private unsafe void PrintRotated(int rotation, PrintJobPage printJobPage, int paperWidth, int paperHeight)
        {
            int offsetX = NativeMethods.a(printJobPage.Hdc, 112);
            int offsetY = NativeMethods.a(printJobPage.Hdc, 113);
            int dpiX = NativeMethods.a(printJobPage.Hdc, 88);
            int dpiY = NativeMethods.a(printJobPage.Hdc, 90);
            int width = (int)((double)printJobPage.InputPdfPage.Height * (double)dpiX / 72.0);
            int height = (int)((double)printJobPage.InputPdfPage.Width * (double)dpiY / 72.0);
            HorizontalAlign inheritedHorizontalAlign = printJobPage.InheritedHorizontalAlign;
            int x;
            if (inheritedHorizontalAlign != HorizontalAlign.Left)
            {
                if (inheritedHorizontalAlign != HorizontalAlign.Center)
                {
                    x = paperWidth - width - offsetX;
                }
                else
                {
                    x = (paperWidth - width) / 2 - offsetX;
                }
            }
            else
            {
                x = -offsetX;
            }
            VerticalAlign inheritedVerticalAlign = printJobPage.InheritedVerticalAlign;
            int y;
            if (inheritedVerticalAlign != VerticalAlign.Top)
            {
                if (inheritedVerticalAlign != VerticalAlign.Middle)
                {
                    y = paperHeight - height - offsetY;
                }
                else
                {
                    y = (paperHeight - height) / 2 - offsetY;
                }
            }
            else
            {
                y = -offsetY;
            }
            int flags = 0;
            if (printJobPage.InheritedPrintAnnotations)
            {
                flags = 1;
            }
            if (printJobPage.InheritedOrientation.Rotated)
            {
                // Rotated adds half a turn on top of the requested rotation: 1 becomes 3, 0
                // becomes 2 and 3 wraps to 1.
                rotation = (rotation + 2) % 4;
            }
            InputPdf.a(printJobPage.Hdc, printJobPage.InputPdfPage.FpdfPage, x, y, width, height, rotation, flags);
        }
    }
    
    
    public partial class InputPdf : IDisposable
    {
        /// <summary>
        /// Explicit disposal and finalization both end up in b().
        /// </summary>
        private void Release()
        {
            this.b();
        }

        public InputPdfPageList Pages
        {
            get
            {
                return this.pages;
            }
        }
        
        
        /// <summary>
        /// Exposes the raw native pointers to the rest of the library. Nothing here pins or counts
        /// them, so they are only usable while this document is not released.
        /// </summary>
        internal unsafe global::s* DocInfo
        {
            get
            {
                return this.docInfo;
            }
        }
        
        
        internal unsafe void* DocumentPtr
        {
            get
            {
                return this.document;
            }
        }

        private unsafe global::s* docInfo;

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
        /// Maps a native load status to an exception. Only 4 produces InvalidPasswordException. Any
        /// unlisted code keeps its number in the message so it can still be told apart.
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
        /// The attribute lets corrupted-state exceptions raised during native release reach this
        /// method's callers instead of passing them by.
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
                this.b();
            }
        }
        
        
        public void Dispose()
        {
            this.Dispose(true);
            GC.SuppressFinalize(this);
        }
    }
    
    
    /// <summary>
    /// Wraps one page of a loaded document. The native page is opened lazily on first use and can
    /// be closed and reopened. Its size is cached once read.
    /// </summary>
    public class InputPdfPage : IDisposable
    {
        /// <summary>
        /// Same steps as Release. It drops the list reference so the page cannot reopen itself
        /// afterwards.
        /// </summary>
        private unsafe void ReleaseOnFinalize()
        {
            void* value = this.page;
            if (value != null)
            {
                NativeMethods.d(value);
                this.page = null;
            }
            this.pageList = null;
        }

        public unsafe double Height
        {
            get
            {
                // The size is read once and cached. It stays valid after ClosePage even though the
                // native page is closed.
                if (this.height == null)
                {
                    // Reading the size opens the native page through FpdfPage if it is not already
                    // open.
                    double? value = new double?(NativeMethods.e(this.FpdfPage));
                    this.height = value;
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
                    double? value = new double?(NativeMethods.f(this.FpdfPage));
                    this.width = value;
                }
                return this.width.Value;
            }
        }

        internal unsafe InputPdfPage(InputPdfPageList pageList, int pageIndex)
        {
            this.page = null;
            this.pageList = pageList;
            this.pageIndex = pageIndex;
        }
        
        
        /// <summary>
        /// Opens the page from the parent document on first access and reuses the handle until
        /// ClosePage or disposal sets it back to null. After Release, pageList is null, so a later
        /// access with no open page throws NullReferenceException.
        /// </summary>
        internal unsafe void* FpdfPage
        {
            get
            {
                if (this.page == null)
                {
                    this.page = NativeMethods.a(this.pageList.Document.DocumentPtr, this.pageIndex);
                }
                return this.page;
            }
        }
        
        
        /// <summary>
        /// Closes only the native page. The page keeps its list, so FpdfPage can open it again.
        /// Calling this twice does nothing the second time.
        /// </summary>
        internal unsafe void ClosePage()
        {
            void* value = this.page;
            if (value != null)
            {
                NativeMethods.d(value);
                this.page = null;
            }
        }
        
        
        [HandleProcessCorruptedStateExceptions]
        protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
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
            GC.SuppressFinalize(this);
        }
        
        
        private unsafe void Release()
        {
            void* value = this.page;
            if (value != null)
            {
                NativeMethods.d(value);
                this.page = null;
            }
            this.pageList = null;
        }

        private unsafe void* page;
        private InputPdfPageList pageList;
        private int pageIndex;
        private double? height;
        private double? width;
    }
    
    
    public class PaperSize
    {
        /// <summary>
        /// The stored size is divided by 3.5277777777777777. For example, a stored 2794 gives about
        /// 792.
        /// </summary>
        public double Height
        {
            get
            {
                return this.height / 3.5277777777777777;
            }
        }
        public string Name
        {
            get
            {
                return this.name;
            }
        }
        public double Width
        {
            get
            {
                return this.width / 3.5277777777777777;
            }
        }
        /// <summary>
        /// The printer this size belongs to.
        /// </summary>
        internal Win32Printer Printer
        {
            get
            {
                return this.printer;
            }
        }
        private int height;
        private string name;
        private int code;
        private Win32Printer printer;
        private int width;

        /// <summary>
        /// A paper of the printer; width and height in tenths of a millimetre.
        /// </summary>
        internal PaperSize(Win32Printer printer, string name, int code, int width, int height)
        {
            this.printer = printer;
            this.name = name;
            this.code = code;
            this.width = width;
            this.height = height;
        }

        /// <summary>
        /// Writes this paper into the DEVMODE.
        /// </summary>
        internal void a(DevMode devMode)
        {
            devMode.PaperSize = this.code;
            devMode.PaperWidth = this.width;
            devMode.PaperLength = this.height;
        }

        /// <summary>
        /// Tells whether the DEVMODE holds another paper.
        /// </summary>
        internal bool b(DevMode devMode)
        {
            return devMode.PaperSize != this.code || devMode.PaperWidth != this.width || devMode.PaperLength != this.height;
        }
    }
    
    
    /// <summary>
    /// One page of a print job. Its settings come from its own options once they exist, and
    /// otherwise from the job's options.
    /// </summary>
    public class PrintJobPage
    {
        public InputPdfPage InputPdfPage
        {
            get
            {
                return this.inputPdfPage;
            }
        }
        /// <summary>
        /// Reading this property creates per-page options and stores them. From then on every
        /// Inherited* property, and the paper size, source and scaling used by Print, read these
        /// options instead of the job's, even if the caller changes nothing.
        /// </summary>
        public PrintJobPagePrintOptions PrintOptions
        {
            get
            {
                if (this.printOptions == null)
                {
                    this.printOptions = new PrintJobPagePrintOptions(this.printJob);
                }
                return this.printOptions;
            }
        }

        internal PrintJobPage(PrintJob printJob, InputPdfPage inputPdfPage)
        {
            this.printJob = printJob;
            this.inputPdfPage = inputPdfPage;
        }
        
        
        internal unsafe IntPtr Hdc
        {
            get
            {
                return this.printJob.PrinterHdc;
            }
        }
        
        
        /// <summary>
        /// A null printOptions means the page has no options of its own, so the job-wide value is
        /// used.
        /// </summary>
        internal VerticalAlign InheritedVerticalAlign
        {
            get
            {
                PrintJobPagePrintOptions options = this.printOptions;
                if (options != null)
                {
                    return options.VerticalAlign;
                }
                return this.printJob.PrintOptions.VerticalAlign;
            }
        }
        
        
        internal HorizontalAlign InheritedHorizontalAlign
        {
            get
            {
                PrintJobPagePrintOptions options = this.printOptions;
                if (options != null)
                {
                    return options.HorizontalAlign;
                }
                return this.printJob.PrintOptions.HorizontalAlign;
            }
        }
        
        
        internal PageOrientation InheritedOrientation
        {
            get
            {
                PrintJobPagePrintOptions options = this.printOptions;
                if (options != null)
                {
                    return options.Orientation;
                }
                return this.printJob.PrintOptions.Orientation;
            }
        }

        internal bool InheritedPrintAnnotations
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                PrintJobPagePrintOptions options = this.printOptions;
                if (options != null)
                {
                    return options.PrintAnnotations;
                }
                return this.printJob.PrintOptions.PrintAnnotations;
            }
        }

        internal PrintJob PrintJob
        {
            get
            {
                return this.printJob;
            }
        }
        
        
        /// <summary>
        /// Resolves paper size, source and scaling for this page, pushes a changed paper setup to
        /// the device, then brackets the scaling's drawing between NativeMethods.a and
        /// NativeMethods.b on the printer device context.
        /// </summary>
        internal unsafe void Print()
        {
            PaperSize paperSize;
            PrintJobPagePrintOptions sizeOptions = this.printOptions;
            if (sizeOptions != null)
            {
                paperSize = sizeOptions.PaperSize;
            }
            else
            {
                paperSize = this.printJob.PrintOptions.PaperSize;
            }
            PrintJobPagePrintOptions sourceOptions = this.printOptions;
            PaperSource paperSource;
            if (sourceOptions != null)
            {
                paperSource = sourceOptions.PaperSource;
            }
            else
            {
                paperSource = this.printJob.PrintOptions.PaperSource;
            }
            PrintJobPagePrintOptions scalingOptions = this.printOptions;
            PageScaling scaling;
            if (scalingOptions != null)
            {
                scaling = scalingOptions.Scaling;
            }
            else
            {
                scaling = this.printJob.PrintOptions.Scaling;
            }
            // The device mode is rewritten and reapplied only when either setting reports through
            // b() that it differs. Otherwise the device keeps its current setup. Both values are
            // written even if only one differs.
            if (paperSize.b(this.printJob.PrintOptions.DevMode) || paperSource.b(this.printJob.PrintOptions.DevMode))
            {
                paperSize.a(this.printJob.PrintOptions.DevMode);
                paperSource.a(this.printJob.PrintOptions.DevMode);
                NativeMethods.a(this.printJob.PrinterHdc, this.printJob.PrintOptions.DevMode);
            }
            // The paper setup has to be in place before this call so the new size applies to the
            // page about to be drawn, and before scaling reads the paper size from the device
            // context.
            NativeMethods.a(this.printJob.PrinterHdc);
            scaling.Print(this);
            NativeMethods.b(this.printJob.PrinterHdc);
        }

        
        private PrintJob printJob;
        private InputPdfPage inputPdfPage;
        private PrintJobPagePrintOptions printOptions = null;
    }
    
    
    /// <summary>
    /// Orientation choice for a page. Type picks Auto, Landscape or the other fixed mode, and
    /// Rotated adds half a turn when drawing.
    /// </summary>
    public class PageOrientation
    {
        public OrientationType Type
        {
            get
            {
                return this.type;
            }
            set
            {
                this.type = value;
            }
        }
        public bool Rotated
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                return this.rotated;
            }
            [param: MarshalAs(UnmanagedType.U1)]
            set
            {
                this.rotated = value;
            }
        }
        
        
        /// <summary>
        /// Copies both fields, so later changes to the source do not affect this copy.
        /// </summary>
        internal PageOrientation(PageOrientation source)
        {
            this.type = source.type;
            this.rotated = source.rotated;
        }
        
        
        /// <summary>
        /// The default is Auto with no extra half turn.
        /// </summary>
        internal PageOrientation()
        {
            this.type = OrientationType.Auto;
            this.rotated = false;
        }

        private OrientationType type;
        private bool rotated;
    }
    
    
    /// <summary>
    /// Prints a page scaled to fit either the whole paper or the printable area. Shrinking and
    /// expanding can each be switched on or off. With both off, the page prints at its own size
    /// inside the chosen area.
    /// </summary>
    public class AutoPageScaling : PageScaling
    {
        public AutoPageScaling(ScaleTo scaleTo, [MarshalAs(UnmanagedType.U1)] bool shrinkIfNeeded, [MarshalAs(UnmanagedType.U1)] bool expandIfNeeded)
        {
            this.scaleTo = scaleTo;
            this.autoShrink = shrinkIfNeeded;
            this.autoExpand = expandIfNeeded;
        }
        
        
        /// <summary>
        /// Shrinks oversized pages but never enlarges smaller ones.
        /// </summary>
        public AutoPageScaling(ScaleTo scaleTo)
        {
            this.autoExpand = false;
            this.autoShrink = true;
            this.scaleTo = scaleTo;
        }
        
        /// <summary>
        /// The default scales to PagePrintableArea and only shrinks. Only ScaleTo.PrintableArea
        /// selects the printable-area layout, so any other value, including this default, measures
        /// against the whole paper.
        /// </summary>
        public AutoPageScaling()
        {
            this.autoExpand = false;
            this.autoShrink = true;
            this.scaleTo = ScaleTo.PagePrintableArea;
        }
        public bool AutoExpand
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                return this.autoExpand;
            }
            [param: MarshalAs(UnmanagedType.U1)]
            set
            {
                this.autoExpand = value;
            }
        }
        public bool AutoShrink
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                return this.autoShrink;
            }
            [param: MarshalAs(UnmanagedType.U1)]
            set
            {
                this.autoShrink = value;
            }
        }
        public ScaleTo ScaleTo
        {
            get
            {
                return this.scaleTo;
            }
            set
            {
                this.scaleTo = value;
            }
        }
        
        
        /// <summary>
        /// Orientation is chosen exactly as in ActualSizePageScaling, then sizing is delegated with
        /// the page's unturned width and height.
        /// </summary>
        internal override unsafe void Print(PrintJobPage printJobPage)
        {
            int paperWidth = NativeMethods.a(printJobPage.Hdc, 110);
            int paperHeight = NativeMethods.a(printJobPage.Hdc, 111);
            OrientationType type = printJobPage.InheritedOrientation.Type;
            if (type != OrientationType.Auto)
            {
                if (type != OrientationType.Landscape)
                {
                    if (paperHeight > paperWidth)
                    {
                        this.PrintNormal(printJobPage, paperWidth, paperHeight, printJobPage.InputPdfPage.Width, printJobPage.InputPdfPage.Height);
                    }
                    else
                    {
                        this.PrintRotated(1, printJobPage, paperWidth, paperHeight, printJobPage.InputPdfPage.Width, printJobPage.InputPdfPage.Height);
                    }
                }
                else if (paperWidth > paperHeight)
                {
                    this.PrintNormal(printJobPage, paperWidth, paperHeight, printJobPage.InputPdfPage.Width, printJobPage.InputPdfPage.Height);
                }
                else
                {
                    this.PrintRotated(1, printJobPage, paperWidth, paperHeight, printJobPage.InputPdfPage.Width, printJobPage.InputPdfPage.Height);
                }
            }
            else if ((paperWidth > paperHeight && printJobPage.InputPdfPage.Width < printJobPage.InputPdfPage.Height) || (paperWidth < paperHeight && printJobPage.InputPdfPage.Width > printJobPage.InputPdfPage.Height))
            {
                this.PrintRotated(1, printJobPage, paperWidth, paperHeight, printJobPage.InputPdfPage.Width, printJobPage.InputPdfPage.Height);
            }
            else
            {
                this.PrintNormal(printJobPage, paperWidth, paperHeight, printJobPage.InputPdfPage.Width, printJobPage.InputPdfPage.Height);
            }
        }
        
        
        /// <summary>
        /// Converts the page to device pixels, then picks fitted or actual-size layout for the
        /// chosen area.
        /// </summary>
        internal unsafe void PrintNormal(PrintJobPage printJobPage, int paperWidth, int paperHeight, double pageWidth, double pageHeight)
        {
            int width = (int)((double)NativeMethods.a(printJobPage.Hdc, 88) * pageWidth / 72.0);
            int height = (int)((double)NativeMethods.a(printJobPage.Hdc, 90) * pageHeight / 72.0);
            if (this.scaleTo == ScaleTo.PrintableArea)
            {
                // Printable-area layouts place the page relative to the printable area's own
                // origin, so no paper offset is subtracted later.
                int printableWidth = NativeMethods.a(printJobPage.Hdc, 8);
                int printableHeight = NativeMethods.a(printJobPage.Hdc, 10);
                // Shrinking happens if either dimension is too large. Expanding needs both
                // dimensions smaller. A page that exactly matches one side is never expanded. For
                // example, 5100 x 6000 in a 5100 x 6600 area is left at actual size.
                if ((this.autoShrink && (width > printableWidth || height > printableHeight)) || (this.autoExpand && width < printableWidth && height < printableHeight))
                {
                    this.PrintFittedOnPrintableArea(0, printJobPage, printableWidth, printableHeight, width, height);
                    return;
                }
                this.PrintActualOnPrintableArea(0, printJobPage, printableWidth, printableHeight, width, height);
                return;
            }
            else
            {
                if ((this.autoShrink && (width > paperWidth || height > paperHeight)) || (this.autoExpand && width < paperWidth && height < paperHeight))
                {
                    this.PrintFittedOnPage(0, printJobPage, paperWidth, paperHeight, width, height);
                    return;
                }
                this.PrintActualOnPage(0, printJobPage, paperWidth, paperHeight, width, height);
                return;
            }
        }
        
        
        /// <summary>
        /// Swaps the page's width and height before comparing with the area. For example, 792 x 612
        /// at 600 dpi becomes 5100 wide by 6600 high.
        /// </summary>
        internal unsafe void PrintRotated(int rotation, PrintJobPage printJobPage, int paperWidth, int paperHeight, double pageWidth, double pageHeight)
        {
            int dpiX = NativeMethods.a(printJobPage.Hdc, 88);
            int width = (int)((double)dpiX * pageHeight / 72.0);
            int height = (int)((double)NativeMethods.a(printJobPage.Hdc, 90) * pageWidth / 72.0);
            if (this.scaleTo == ScaleTo.PrintableArea)
            {
                int printableWidth = NativeMethods.a(printJobPage.Hdc, 8);
                int printableHeight = NativeMethods.a(printJobPage.Hdc, 10);
                if ((this.autoShrink && (width > printableWidth || height > printableHeight)) || (this.autoExpand && width < printableWidth && height < printableHeight))
                {
                    this.PrintFittedOnPrintableArea(rotation, printJobPage, printableWidth, printableHeight, width, height);
                    return;
                }
                this.PrintActualOnPrintableArea(rotation, printJobPage, printableWidth, printableHeight, width, height);
                return;
            }
            else
            {
                if ((this.autoShrink && (width > paperWidth || height > paperHeight)) || (this.autoExpand && width < paperWidth && height < paperHeight))
                {
                    this.PrintFittedOnPage(rotation, printJobPage, paperWidth, paperHeight, width, height);
                    return;
                }
                this.PrintActualOnPage(rotation, printJobPage, paperWidth, paperHeight, width, height);
                return;
            }
        }
        
        
        /// <summary>
        /// Actual-size placement on the whole paper. As in ActualSizePageScaling, positions are
        /// shifted by the paper offsets. A page larger than the area gets negative centre or
        /// right/bottom positions and is clipped.
        /// </summary>
        private unsafe void PrintActualOnPage(int rotation, PrintJobPage printJobPage, int areaWidth, int areaHeight, int width, int height)
        {
            int offsetX = NativeMethods.a(printJobPage.Hdc, 112);
            int offsetY = NativeMethods.a(printJobPage.Hdc, 113);
            HorizontalAlign inheritedHorizontalAlign = printJobPage.InheritedHorizontalAlign;
            int x;
            if (inheritedHorizontalAlign != HorizontalAlign.Left)
            {
                if (inheritedHorizontalAlign != HorizontalAlign.Center)
                {
                    x = areaWidth - offsetX - width;
                }
                else
                {
                    x = (areaWidth - width) / 2 - offsetX;
                }
            }
            else
            {
                x = -offsetX;
            }
            VerticalAlign inheritedVerticalAlign = printJobPage.InheritedVerticalAlign;
            int y;
            if (inheritedVerticalAlign != VerticalAlign.Top)
            {
                if (inheritedVerticalAlign != VerticalAlign.Middle)
                {
                    y = areaHeight - offsetY - height;
                }
                else
                {
                    y = (areaHeight - height) / 2 - offsetY;
                }
            }
            else
            {
                y = -offsetY;
            }
            int flags = 0;
            if (printJobPage.InheritedPrintAnnotations)
            {
                flags = 1;
            }
            if (printJobPage.InheritedOrientation.Rotated)
            {
                rotation = (rotation + 2) % 4;
            }
            InputPdf.a(printJobPage.Hdc, printJobPage.InputPdfPage.FpdfPage, x, y, width, height, rotation, flags);
        }
        
        
        /// <summary>
        /// Actual-size placement relative to the printable area. Left and Top start at 0 rather
        /// than at minus the offsets.
        /// </summary>
        private unsafe void PrintActualOnPrintableArea(int rotation, PrintJobPage printJobPage, int areaWidth, int areaHeight, int width, int height)
        {
            int x;
            HorizontalAlign inheritedHorizontalAlign = printJobPage.InheritedHorizontalAlign;
            if (inheritedHorizontalAlign != HorizontalAlign.Left)
            {
                if (inheritedHorizontalAlign != HorizontalAlign.Center)
                {
                    x = areaWidth - width;
                }
                else
                {
                    x = (areaWidth - width) / 2;
                }
            }
            else
            {
                x = 0;
            }
            VerticalAlign inheritedVerticalAlign = printJobPage.InheritedVerticalAlign;
            int y;
            if (inheritedVerticalAlign != VerticalAlign.Top)
            {
                if (inheritedVerticalAlign != VerticalAlign.Middle)
                {
                    y = areaHeight - height;
                }
                else
                {
                    y = (areaHeight - height) / 2;
                }
            }
            else
            {
                y = 0;
            }
            int flags = 0;
            if (printJobPage.InheritedPrintAnnotations)
            {
                flags = 1;
            }
            if (printJobPage.InheritedOrientation.Rotated)
            {
                rotation = (rotation + 2) % 4;
            }
            InputPdf.a(printJobPage.Hdc, printJobPage.InputPdfPage.FpdfPage, x, y, width, height, rotation, flags);
        }
        
        
        /// <summary>
        /// Uses the smaller of the two area-to-page ratios, so the page keeps its proportions and
        /// fits both ways. For example, a 5100 x 6600 page in a 4800 x 6600 area gives scale 4800 /
        /// 5100 ≈ 0.941, which yields about 4800 x 6211.
        /// </summary>
        private unsafe void PrintFittedOnPage(int rotation, PrintJobPage printJobPage, int areaWidth, int areaHeight, int width, int height)
        {
            float sourceWidth = (float)width;
            float scaleX = (float)((double)(float)areaWidth / (double)sourceWidth);
            float sourceHeight = (float)height;
            float scaleY = (float)((double)(float)areaHeight / (double)sourceHeight);
            float scale = scaleX;
            if ((double)scaleY < (double)scaleX)
            {
                scale = scaleY;
            }
            // Truncation can make the scaled size a pixel short of the area. Alignment then
            // spreads that remainder as it would any other gap.
            int scaledWidth = (int)((double)sourceWidth * (double)scale);
            int scaledHeight = (int)((double)sourceHeight * (double)scale);
            // Paper offsets are read only after scaling, so they shift the position but do not
            // shrink the fitted size.
            int offsetX = NativeMethods.a(printJobPage.Hdc, 112);
            int offsetY = NativeMethods.a(printJobPage.Hdc, 113);
            HorizontalAlign inheritedHorizontalAlign = printJobPage.InheritedHorizontalAlign;
            int x;
            if (inheritedHorizontalAlign != HorizontalAlign.Left)
            {
                if (inheritedHorizontalAlign != HorizontalAlign.Center)
                {
                    x = areaWidth - offsetX - scaledWidth;
                }
                else
                {
                    x = (areaWidth - scaledWidth) / 2 - offsetX;
                }
            }
            else
            {
                x = -offsetX;
            }
            VerticalAlign inheritedVerticalAlign = printJobPage.InheritedVerticalAlign;
            int y;
            if (inheritedVerticalAlign != VerticalAlign.Top)
            {
                if (inheritedVerticalAlign != VerticalAlign.Middle)
                {
                    y = areaHeight - offsetY - scaledHeight;
                }
                else
                {
                    y = (areaHeight - scaledHeight) / 2 - offsetY;
                }
            }
            else
            {
                y = -offsetY;
            }
            int flags = 0;
            if (printJobPage.InheritedPrintAnnotations)
            {
                flags = 1;
            }
            if (printJobPage.InheritedOrientation.Rotated)
            {
                rotation = (rotation + 2) % 4;
            }
            InputPdf.a(printJobPage.Hdc, printJobPage.InputPdfPage.FpdfPage, x, y, scaledWidth, scaledHeight, rotation, flags);
        }
        
        
        /// <summary>
        /// Same fit as PrintFittedOnPage, but measured against the printable area and placed from
        /// its origin with no offset subtraction.
        /// </summary>
        private unsafe void PrintFittedOnPrintableArea(int rotation, PrintJobPage printJobPage, int areaWidth, int areaHeight, int width, int height)
        {
            float sourceWidth = (float)width;
            float scaleX = (float)((double)(float)areaWidth / (double)sourceWidth);
            float sourceHeight = (float)height;
            float scaleY = (float)((double)(float)areaHeight / (double)sourceHeight);
            float scale = scaleX;
            if ((double)scaleY < (double)scaleX)
            {
                scale = scaleY;
            }
            int scaledWidth = (int)((double)sourceWidth * (double)scale);
            int scaledHeight = (int)((double)sourceHeight * (double)scale);
            HorizontalAlign inheritedHorizontalAlign = printJobPage.InheritedHorizontalAlign;
            int x;
            if (inheritedHorizontalAlign != HorizontalAlign.Left)
            {
                if (inheritedHorizontalAlign != HorizontalAlign.Center)
                {
                    x = areaWidth - scaledWidth;
                }
                else
                {
                    x = (areaWidth - scaledWidth) / 2;
                }
            }
            else
            {
                x = 0;
            }
            VerticalAlign inheritedVerticalAlign = printJobPage.InheritedVerticalAlign;
            int y;
            if (inheritedVerticalAlign != VerticalAlign.Top)
            {
                if (inheritedVerticalAlign != VerticalAlign.Middle)
                {
                    y = areaHeight - scaledHeight;
                }
                else
                {
                    y = (areaHeight - scaledHeight) / 2;
                }
            }
            else
            {
                y = 0;
            }
            int flags = 0;
            if (printJobPage.InheritedPrintAnnotations)
            {
                flags = 1;
            }
            if (printJobPage.InheritedOrientation.Rotated)
            {
                rotation = (rotation + 2) % 4;
            }
            InputPdf.a(printJobPage.Hdc, printJobPage.InputPdfPage.FpdfPage, x, y, scaledWidth, scaledHeight, rotation, flags);
        }

        private bool autoExpand;
        private bool autoShrink;
        private ScaleTo scaleTo;
    }
    
    
    /// <summary>
    /// Base for this library's exceptions. The constructors are internal, so only library code
    /// creates them.
    /// </summary>
    public class PrintingException : Exception
    {
        
        internal PrintingException(string message, Exception innerException) : base(message, innerException)
        {
        }
        
        
        internal PrintingException(string message) : base(message)
        {
        }
    }
    
    
    /// <summary>
    /// Raised when a document cannot be loaded.
    /// </summary>
    public class DocumentLoadException : PrintingException
    {
        
        internal DocumentLoadException(string message, Exception innerException) : base(message, innerException)
        {
        }
        
        
        internal DocumentLoadException(string message) : base(message)
        {
        }
    }
}

/// <summary>
/// Holds process-wide native pointers. The private constructor blocks instances, so they are
/// reached only through the static members.
/// </summary>
internal class NativeStatics
{
    internal static unsafe void* FirstPointer
    {
        get
        {
            return NativeStatics.firstPointer;
        }
    }
    
    internal static unsafe void* SecondPointer
    {
        get
        {
            return NativeStatics.secondPointer;
        }
    }

    private static unsafe void* tablePointer;
    private static unsafe void* firstPointer;
    private static unsafe void* secondPointer;

    private NativeStatics()
    {
    }
}
