/*
 * Displays a PDF document through PDFium. Open loads the file and measures every page, and
 * navigation, zoom, rotation and mode changes all go through ShowPage, which refits the zoom and
 * has UpdateView lay the shown pages out in document pixels and size the scroll bars. OnPaint
 * offsets those rectangles by the scroll values, renders page bitmaps on demand and caches them
 * until the zoom, rotation or visibility changes. Mouse handlers pan, drag a zoom marquee or
 * select text, sharing the highlight state with Find, painting and Ctrl+C. Internal ToolStrip
 * events report changes, and a page-and-zoom history backs previous and next view.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Resources;
using System.Text;
using System.Windows.Forms;
using Evviria.PDF.Printing;

namespace Evviria.PDF.Viewer
{
    /// <summary>
    /// Shows the pages of a PDF document, rendered with PDFium, and scrolls through them.
    /// </summary>
    [ToolboxItem(true)]
    [Description("PDF Viewer for WinForms(Managed).")]
    public partial class PdfViewer : Control
    {
        #region Fields

        // Space in pixels around and between the pages.
        private const int Gap = 10;

        // The zoom steps of ZoomIn and ZoomOut, in percent, as the tool strip's drop-down lists them.
        private static readonly float[] zoomSteps = { 10, 25, 50, 75, 100, 125, 200, 300, 400, 600, 800, 1200, 1600, 3200, 6400 };

        /// <summary>
        /// Created lazily by RetrieveResourceManager and, being static, shared by every viewer and
        /// by the navigation panel.
        /// </summary>
        private static ResourceManager resourceManager;

        /// <summary>
        /// Null while no document is open; most methods check it first, and PageCount is then 0.
        /// </summary>
        private PdfDocument document;
        /// <summary>
        /// Each page's unrotated size in PDF points, read once by Open; RotatedSize swaps the two
        /// sides for quarter turns.
        /// </summary>
        private SizeF[] pageSizes;
        /// <summary>
        /// Rectangles of the laid-out pages in document pixels, before scrolling and centring.
        /// Pages not shown in a non-continuous mode stay Rectangle.Empty, which painting, hit
        /// testing and the highlight skip.
        /// </summary>
        private Rectangle[] pageRects;
        /// <summary>
        /// Extent of the laid-out pages plus their gaps, the range the scroll bars cover.
        /// </summary>
        private Size documentSize;
        private int currentPage;
        /// <summary>
        /// Fit modes recompute the factor in FitZoom; only ZoomPercent keeps the factor it is
        /// given.
        /// </summary>
        private Zoom zoomMode = Zoom.ActualSize;
        private float zoomFactor = 1f;
        private Orientation orientation;
        private PageDisplayMode pageDisplayMode;
        private ToolStripCursorType cursorMode = ToolStripCursorType.Pan;
        /// <summary>
        /// View history of (page, zoom mode, factor); viewIndex points at the current entry and is
        /// -1 while the list is empty.
        /// </summary>
        private List<Tuple<int, Zoom, float>> views = new List<Tuple<int, Zoom, float>>();
        private int viewIndex = -1;
        /// <summary>
        /// Rendered bitmaps by page index. Entries are disposed when removed: on zoom, rotation or
        /// close, and when their page leaves the view.
        /// </summary>
        private Dictionary<int, Bitmap> pageImages = new Dictionary<int, Bitmap>();
        // Created before the base constructor runs, which may already lay the control out.
        private VScrollBar vScrollBar = new VScrollBar();
        private HScrollBar hScrollBar = new HScrollBar();
        /// <summary>
        /// Set while the code itself moves a scroll bar, so ScrollBar_ValueChanged does not pick a
        /// new current page from that move.
        /// </summary>
        private bool scrolling;
        private bool dragging;
        /// <summary>
        /// The mouse position at the press and the scroll values at that moment; panning moves the
        /// scroll bars by the drag distance from these.
        /// </summary>
        private Point dragStart;
        private Point dragScroll;
        /// <summary>
        /// The zoom rectangle being dragged, in control coordinates; empty when there is none.
        /// </summary>
        private Rectangle marquee;
        /// <summary>
        /// Character index where a text selection began, -1 when the press was not on a character.
        /// </summary>
        private int selectionStart = -1;
        private int highlightPage = -1;
        /// <summary>
        /// First character and count of the highlighted run on highlightPage.
        /// </summary>
        private int highlightStart;
        private int highlightCount;
        private string selectedText = string.Empty;
        /// <summary>
        /// Kept so that repeated requests reuse one modeless dialog.
        /// </summary>
        private FindDialog findDialog;

        #endregion

        /// <summary>
        /// Initializes a new instance of the <see cref="PdfViewer"/> class.
        /// </summary>
        public PdfViewer()
        {
            // Double buffering with all painting done in OnPaint keeps the scrolling of large
            // bitmaps from flickering. ResizeRedraw repaints on every resize, and Selectable lets
            // Focus give this control the keyboard and the wheel.
            SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.UserPaint | ControlStyles.ResizeRedraw | ControlStyles.Selectable, true);
            BackColor = Color.DarkGray;
            vScrollBar.Dock = DockStyle.Right;
            hScrollBar.Dock = DockStyle.Bottom;
            // Both bars share one handler. It repaints, and in the modes other than SinglePage and
            // TwoUp it also tracks the current page.
            vScrollBar.ValueChanged += ScrollBar_ValueChanged;
            hScrollBar.ValueChanged += ScrollBar_ValueChanged;
            Controls.Add(vScrollBar);
            Controls.Add(hScrollBar);
            Cursor = Cursors.Hand;
            MouseWheel += PdfViewer_MouseWheel;
            // With no document this lays out no pages, and the scroll ranges cover only the top
            // gap.
            UpdateView();
        }

        #region Events

        /// <summary>
        /// Occurs when the viewer or one of its tools catches an exception.
        /// </summary>
        public event ExceptionOccurredEventHandler ExceptionOccurred;

        /// <summary>
        /// Occurs before the open-file or the print dialog shows; Cancel stops it.
        /// </summary>
        public event DialogShowingEventHandler DialogShowing;

        /// <summary>
        /// Occurs before the document is printed; CancelPrinting stops it.
        /// </summary>
        public event DocumentPrintingEventHandler DocumentPrinting;

        /// <summary>
        /// Internal notifications for the tool strip and the navigation panel. They carry
        /// EventArgs.Empty through Raise and only say that something changed, so handlers read the
        /// new state from the viewer's properties.
        /// </summary>
        internal event EventHandler ToolStripPdfDocumentOpened;
        internal event EventHandler ToolStripPdfDocumentClosed;
        internal event EventHandler ToolStripPageChanged;
        internal event EventHandler ToolStripCursorModeChanged;
        internal event EventHandler ToolStripPageModeChanged;
        internal event EventHandler ToolStripZoomValueChanged;
        internal event EventHandler ToolStripViewChanged;
        internal event EventHandler ToolStripDispose;

        #endregion

        #region Properties

        /// <summary>
        /// The open FPDF_DOCUMENT, IntPtr.Zero when none.
        /// </summary>
        internal IntPtr DocumentHandle
        {
            get { return document == null ? IntPtr.Zero : document.Handle; }
        }

        internal PdfDocument Document
        {
            get { return document; }
        }

        internal int PageCount
        {
            get { return document == null ? 0 : document.PageCount; }
        }

        /// <summary>
        /// The page shown, 0-based.
        /// </summary>
        internal int CurrentPageIndex
        {
            get { return currentPage; }
        }

        internal Zoom ZoomMode
        {
            get { return zoomMode; }
        }

        /// <summary>
        /// The zoom, 1 for 100% (one pixel a point).
        /// </summary>
        internal float ZoomFactor
        {
            get { return zoomFactor; }
        }

        internal Orientation Orientation
        {
            get { return orientation; }
        }

        internal PageDisplayMode PageDisplayMode
        {
            get { return pageDisplayMode; }
            // Setting the mode lays the pages out again around the current page, even when the
            // value is unchanged; the view history is not touched.
            set
            {
                pageDisplayMode = value;
                ShowPage(currentPage);
                Raise(ToolStripPageModeChanged);
            }
        }

        internal ToolStripCursorType CursorMode
        {
            get { return cursorMode; }
            set
            {
                cursorMode = value;
                // Each cursor mode gets its own pointer, and any other mode gets the default
                // arrow.
                Cursor = value == ToolStripCursorType.Pan ? Cursors.Hand : value == ToolStripCursorType.TextSelection ? Cursors.IBeam : value == ToolStripCursorType.MarqueeZoom ? Cursors.Cross : Cursors.Default;
                Raise(ToolStripCursorModeChanged);
            }
        }

        internal bool CanGoToPreviousView
        {
            // True only when an entry exists before the current one; at index 0 or -1 there is
            // none.
            get { return viewIndex > 0; }
        }

        internal bool CanGoToNextView
        {
            // With an empty history, viewIndex is -1 and Count - 1 is -1, so this is false.
            // RecordView always leaves viewIndex on the last entry, so this becomes true only
            // after GoToView has stepped back.
            get { return viewIndex < views.Count - 1; }
        }

        /// <summary>
        /// The page with the highlighted text (selection or found match), -1 when none.
        /// </summary>
        internal int HighlightPage
        {
            get { return highlightPage; }
        }

        /// <summary>
        /// The highlighted text; Ctrl+C copies it.
        /// </summary>
        internal string SelectedText
        {
            get { return selectedText; }
        }

        #endregion

        #region Document

        /// <summary>
        /// Shows the open-file dialog and opens the chosen PDF file.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">An <see cref="EventArgs"/> that contains the event data.</param>
        public void OpenFile(object sender, EventArgs e)
        {
            // Handlers may set Cancel to stop the dialog before it is created.
            DialogShowingEventArgs args = new DialogShowingEventArgs(DialogType.FileOpenDialog);
            if (DialogShowing != null)
            {
                DialogShowing(this, args);
            }
            if (args.Cancel)
            {
                return;
            }
            using (OpenFileDialog dialog = new OpenFileDialog())
            {
                dialog.Filter = "PDF (*.pdf)|*.pdf";
                // Cancelling the dialog leaves the open document as it is.
                if (dialog.ShowDialog(this) == DialogResult.OK)
                {
                    Open(dialog.FileName);
                }
            }
        }

        /// <summary>
        /// Opens a PDF file and shows its first page. A file that can't be opened raises
        /// ExceptionOccurred and the viewer keeps what it showed.
        /// </summary>
        /// <param name="filePath">The path of the PDF file.</param>
        public void Open(string filePath)
        {
            try
            {
                // PDFium must be initialized before the first load.
                Pdfium.EnsureInitialized();
                // The new file is loaded before the old document is closed, so a failure here
                // keeps the old document shown.
                IntPtr handle = Pdfium.FPDF_LoadDocument(filePath, null);
                if (handle == IntPtr.Zero)
                {
                    throw new PdfViewerException((Pdfium.FPDF_GetLastError() == 2 ? "File not found: " : "Not a PDF file or damaged: ") + filePath);
                }
                // Closing resets the page, history, highlight and images, and raises
                // ToolStripPdfDocumentClosed, before the new document is installed.
                CloseDocument();
                int count = Pdfium.FPDF_GetPageCount(handle);
                pageSizes = new SizeF[count];
                // Each page is loaded once only to read its size in points, then closed; rendering
                // loads pages again on demand.
                for (int i = 0; i < count; i++)
                {
                    IntPtr page = Pdfium.FPDF_LoadPage(handle, i);
                    pageSizes[i] = new SizeF((float)Pdfium.FPDF_GetPageWidth(page), (float)Pdfium.FPDF_GetPageHeight(page));
                    Pdfium.FPDF_ClosePage(page);
                }
                document = new PdfDocument(handle, filePath, count);
                // ShowPage(0) lays the pages out and fits the zoom before listeners hear of the
                // open. RecordView then starts the emptied history with page 0.
                ShowPage(0);
                Raise(ToolStripPdfDocumentOpened);
                RecordView();
            }
            catch (Exception ex)
            {
                // Every failure, native or managed, is reported here, and with no
                // ExceptionOccurred handler it is dropped.
                RaiseExceptionOccurred(ex);
            }
        }

        /// <summary>
        /// Closes the open document, if any.
        /// </summary>
        internal void CloseDocument()
        {
            if (document != null)
            {
                // The native handle is closed first, and the field is then cleared so that methods
                // which check document skip their native calls.
                Pdfium.FPDF_CloseDocument(document.Handle);
                document = null;
                currentPage = 0;
                views.Clear();
                viewIndex = -1;
                highlightPage = -1;
                selectedText = string.Empty;
                ClearPageImages();
                // With document null, UpdateView lays out no pages, so painting draws nothing.
                UpdateView();
                // Raised last, so handlers see the viewer already empty.
                Raise(ToolStripPdfDocumentClosed);
            }
        }

        #endregion

        #region Navigation

        /// <summary>
        /// Goes to a page (0-based) and records the view.
        /// </summary>
        internal void GoToPage(int pageIndex)
        {
            // Out-of-range indexes are ignored, which includes every index when no document is
            // open.
            if (pageIndex >= 0 && pageIndex < PageCount)
            {
                ShowPage(pageIndex);
                Raise(ToolStripPageChanged);
                RecordView();
            }
        }

        /// <summary>
        /// Sets the zoom: a fit mode, actual size, or factor for ZoomPercent (limited to 1%..6400%).
        /// </summary>
        internal void SetZoom(Zoom mode, float factor)
        {
            zoomMode = mode;
            // The factor is clamped to 0.01..64, so 80 becomes 64 and 0 becomes 0.01. Cached
            // images are dropped because they were rendered at the old size.
            zoomFactor = Math.Max(0.01f, Math.Min(64f, factor));
            ClearPageImages();
            ShowPage(currentPage);
            Raise(ToolStripZoomValueChanged);
            RecordView();
        }

        /// <summary>
        /// Zooms to the next zoom step up (1) or down (-1).
        /// </summary>
        internal void ZoomStep(int direction)
        {
            // Going up from 110%, next starts at 6400, and the ascending scan lowers it to each
            // step above 110.01 and below it, ending at 125. Going down, next starts at 10 and is
            // raised to each step below 109.99 and above it, ending at 100. The 0.01 margin keeps
            // float error from choosing the current step again. At 6400% going up, or at or below
            // 10% going down, no step qualifies and the zoom stays where it is.
            float percent = zoomFactor * 100f;
            float next = direction > 0 ? Math.Max(percent, zoomSteps[zoomSteps.Length - 1]) : Math.Min(percent, zoomSteps[0]);
            foreach (float step in zoomSteps)
            {
                if (direction > 0 ? step > percent + 0.01f && step < next : step < percent - 0.01f && step > next)
                {
                    next = step;
                }
            }
            // This always switches to ZoomPercent, even from a fit mode.
            SetZoom(Zoom.ZoomPercent, next / 100f);
        }

        /// <summary>
        /// Turns the pages a quarter clockwise or counterclockwise.
        /// </summary>
        internal void Rotate(bool clockwise)
        {
            // Counterclockwise adds 3 and wraps modulo 4: Normal (0) becomes
            // RotatedCounterClockwise90d (3), and 3 plus 1 wraps back to 0.
            orientation = (Orientation)(((int)orientation + (clockwise ? 1 : 3)) % 4);
            ClearPageImages();
            // Rotation is not recorded in the view history.
            ShowPage(currentPage);
        }

        /// <summary>
        /// Goes back (-1) or forth (1) through the recorded views.
        /// </summary>
        internal void GoToView(int step)
        {
            // Steps that would leave the history are ignored. Stepping does not record a view, so
            // the entries ahead stay available for going forth again.
            if (viewIndex + step >= 0 && viewIndex + step < views.Count)
            {
                viewIndex += step;
                Tuple<int, Zoom, float> view = views[viewIndex];
                zoomMode = view.Item2;
                // ShowPage then refits the factor when the restored mode is a fit mode.
                zoomFactor = view.Item3;
                ClearPageImages();
                ShowPage(view.Item1);
                Raise(ToolStripPageChanged);
                Raise(ToolStripZoomValueChanged);
                Raise(ToolStripViewChanged);
            }
        }

        /// <summary>
        /// Adds the current page and zoom to the view history, dropping the views after the
        /// current one.
        /// </summary>
        private void RecordView()
        {
            Tuple<int, Zoom, float> view = Tuple.Create(currentPage, zoomMode, zoomFactor);
            // Tuple equality compares all three values, so recording the same page and zoom twice
            // adds nothing.
            if (viewIndex < 0 || !views[viewIndex].Equals(view))
            {
                // Views A, B and C with viewIndex 0 after going back twice: recording D removes B
                // and C, adds D and moves viewIndex to 1. With viewIndex -1 this removes the whole
                // list.
                views.RemoveRange(viewIndex + 1, views.Count - viewIndex - 1);
                views.Add(view);
                viewIndex++;
                Raise(ToolStripViewChanged);
            }
        }

        #endregion

        #region Find and print

        /// <summary>
        /// Shows the find dialog.
        /// </summary>
        internal void ShowFindDialog()
        {
            // A closed modeless form is disposed, so a new dialog replaces it.
            if (findDialog == null || findDialog.IsDisposed)
            {
                findDialog = new FindDialog(this);
            }
            // Shown modeless and owned by the form that holds the viewer, so it stays above that
            // form.
            findDialog.Show(FindForm());
            findDialog.Activate();
        }

        /// <summary>
        /// Finds the next match of the text from the current page on (after the highlighted
        /// text when it is on that page), goes to its page and highlights it.
        /// </summary>
        /// <returns>false when the document has no match.</returns>
        internal bool Find(string text, MatchOptions options)
        {
            if (document == null)
            {
                return false;
            }
            // PDFium takes the search text as null-terminated UTF-16LE.
            byte[] findWhat = Encoding.Unicode.GetBytes(text + "\0");
            // When the highlight is on the current page, the search resumes one character after
            // the start of that highlight, so Find Next moves past the last match. Otherwise the
            // page is searched from its start.
            int from = highlightPage == currentPage ? highlightStart + 1 : 0;
            // n runs up to PageCount inclusive, so the search wraps round and searches the
            // starting page once more from its start, which catches matches before the highlight.
            // With 3 pages and page 1 current, the order is page 1 (from the offset), 2, 0, then 1
            // again. Empty text searches nothing and returns false.
            for (int n = 0; n <= PageCount && text.Length > 0; n++)
            {
                int pageIndex = (currentPage + n) % PageCount;
                int[] match = WithTextPage(pageIndex, (page, textPage) =>
                {
                    // The options value is passed to PDFium as its search flags.
                    IntPtr search = ViewerNativeMethods.FPDFText_FindStart(textPage, findWhat, (ulong)options, n == 0 ? from : 0);
                    try
                    {
                        // A match is returned as its first character index and its character
                        // count.
                        return ViewerNativeMethods.FPDFText_FindNext(search) ? new int[] { ViewerNativeMethods.FPDFText_GetSchResultIndex(search), ViewerNativeMethods.FPDFText_GetSchCount(search) } : null;
                    }
                    finally
                    {
                        // Closed in finally, so the search handle is released even when reading
                        // the result throws.
                        ViewerNativeMethods.FPDFText_FindClose(search);
                    }
                });
                if (match != null)
                {
                    // GoToPage scrolls to the page and records the view before the match is
                    // highlighted.
                    GoToPage(pageIndex);
                    Highlight(pageIndex, match[0], match[1]);
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Lets the user pick a printer and prints the document with PrintJob.
        /// </summary>
        internal void Print()
        {
            if (document == null)
            {
                return;
            }
            // There are three chances to stop, in order: DialogShowing's Cancel, closing the
            // printer dialog, and DocumentPrinting's CancelPrinting.
            DialogShowingEventArgs args = new DialogShowingEventArgs(DialogType.PrintDialog);
            if (DialogShowing != null)
            {
                DialogShowing(this, args);
            }
            if (args.Cancel)
            {
                return;
            }
            string printerName;
            // The printer dialog is filled from the cached list of printer names.
            using (PrinterDialog dialog = new PrinterDialog(this, Win32PrinterCache.PrinterNames))
            {
                if (dialog.ShowDialog(this) != DialogResult.OK)
                {
                    return;
                }
                printerName = dialog.PrinterName;
            }
            // Handlers receive the document and the chosen printer name.
            DocumentPrintingEventArgs printing = new DocumentPrintingEventArgs(document, printerName);
            if (DocumentPrinting != null)
            {
                DocumentPrinting(this, printing);
            }
            if (!printing.CancelPrinting)
            {
                // The job opens the file itself; disposing it closes that copy.
                using (PrintJob printJob = new PrintJob(printerName, document.FilePath))
                {
                    printJob.Print();
                }
            }
        }

        #endregion

        #region Exceptions and resources

        /// <summary>
        /// Raises ExceptionOccurred with the exception.
        /// </summary>
        internal void RaiseExceptionOccurred(Exception ex)
        {
            // Without a subscriber, the exception is reported nowhere.
            if (ExceptionOccurred != null)
            {
                ExceptionOccurred(this, new ExceptionOccurredEventArgs(ex));
            }
        }

        /// <summary>
        /// Forwards to RaiseExceptionOccurred.
        /// </summary>
        internal void SetOwnerExceptionMsg(Exception ex)
        {
            RaiseExceptionOccurred(ex);
        }

        /// <summary>
        /// Forwards to RaiseExceptionOccurred.
        /// </summary>
        internal void ReportException(Exception ex)
        {
            RaiseExceptionOccurred(ex);
        }

        /// <summary>
        /// Gets the manager of the viewer's images and English strings.
        /// </summary>
        internal static ResourceManager RetrieveResourceManager()
        {
            // Created once on first use and kept for the life of the process; resources are looked
            // up under this base name in this assembly.
            if (resourceManager == null)
            {
                resourceManager = new ResourceManager("Evviria.PDF.Viewer.ViewerForNET", typeof(PdfViewer).Assembly);
            }
            return resourceManager;
        }

        /// <summary>
        /// Gets a string of the viewer's language resources.
        /// </summary>
        internal string GetLanguageString(string key)
        {
            // ResourceManager.GetString returns null for a missing key.
            return RetrieveResourceManager().GetString(key);
        }

        #endregion

        #region Layout and painting

        /// <summary>
        /// Shows a page: lays the pages out for the mode, zoom and orientation, and scrolls to
        /// the page's top.
        /// </summary>
        private void ShowPage(int pageIndex)
        {
            // The current page is set first because FitZoom and UpdateView both read it.
            currentPage = pageIndex;
            FitZoom();
            UpdateView();
            // The flag stops this programmatic scroll from picking a current page by scroll
            // position, which would override the page just set.
            scrolling = true;
            // Scrolls so the page's top sits Gap pixels below the top of the view, clamped to the
            // scroll range. In the non-continuous modes the first row starts at Gap, so the value
            // is 0.
            vScrollBar.Value = document == null ? 0 : Math.Min(Math.Max(0, pageRects[pageIndex].Top - Gap), Math.Max(0, vScrollBar.Maximum - vScrollBar.LargeChange + 1));
            scrolling = false;
        }

        /// <summary>
        /// The zoom factor of the zoom mode for the current page (or pair of pages).
        /// </summary>
        private float FitFactor()
        {
            if (zoomMode == Zoom.ActualSize)
            {
                return 1f;
            }
            bool two = IsTwoUp;
            // Clearing bit 0 gives the left page of the pair: page 5 gives 4, which is shown with
            // 5.
            int first = two ? currentPage & ~1 : currentPage;
            SizeF size = RotatedSize(first);
            // An odd last page in two-up is fitted alone.
            if (two && first + 1 < PageCount)
            {
                SizeF second = RotatedSize(first + 1);
                size = new SizeF(size.Width + second.Width, Math.Max(size.Height, second.Height));
            }
            // Two-up leaves three gaps across (left, between, right), and one page leaves two. A
            // 600-point-wide page in an 820-pixel view gives (820 - 20) / 600 = 1.33.
            float width = (ViewSize.Width - Gap * (two ? 3 : 2)) / size.Width;
            float height = (ViewSize.Height - Gap * 2) / size.Height;
            // FitWidth and FitHeight each take one axis, and any other fit mode takes the smaller
            // ratio so the whole page fits. The result is never below 0.01.
            return Math.Max(0.01f, zoomMode == Zoom.FitWidth ? width : zoomMode == Zoom.FitHeight ? height : Math.Min(width, height));
        }

        private bool IsTwoUp
        {
            // The cover-page modes are not counted as two-up here, so they lay out one page per
            // row.
            get { return pageDisplayMode == PageDisplayMode.TwoUp || pageDisplayMode == PageDisplayMode.TwoUpContinuous; }
        }

        private Size ViewSize
        {
            // The scroll bars' space is always taken off, even when a bar is disabled, and each
            // side is at least 1 pixel.
            get { return new Size(Math.Max(1, ClientSize.Width - vScrollBar.Width), Math.Max(1, ClientSize.Height - hScrollBar.Height)); }
        }

        private SizeF RotatedSize(int pageIndex)
        {
            SizeF size = pageSizes[pageIndex];
            // Odd orientations (90 and 270 degrees) swap width and height.
            return ((int)orientation & 1) == 1 ? new SizeF(size.Height, size.Width) : size;
        }

        /// <summary>
        /// Lays out the pages shown in the page display mode in document pixels and sets the
        /// scroll bars.
        /// </summary>
        private void UpdateView()
        {
            int count = PageCount;
            pageRects = new Rectangle[count];
            bool two = IsTwoUp;
            bool continuous = pageDisplayMode == PageDisplayMode.SinglePageContinuous || pageDisplayMode == PageDisplayMode.TwoUpContinuous;
            // Continuous modes lay out all pages; the others lay out only the current page, or in
            // two-up its pair.
            int first = continuous ? 0 : two ? currentPage & ~1 : currentPage;
            // A count of 0 makes last -1, so nothing is laid out.
            int last = continuous ? count - 1 : Math.Min(count - 1, two ? first + 1 : first);
            int y = Gap;
            int width = 0;
            // Two-up continuous with three 600x800 pages at zoom 1: page 0 goes at (10,10) and
            // page 1 at (620,10), giving a row width of 1230; page 2 goes at (10,820), and
            // documentSize becomes 1230x1630.
            for (int i = first; i <= last; i += two ? 2 : 1)
            {
                int x = Gap;
                int height = 0;
                for (int j = i; j <= Math.Min(last, two ? i + 1 : i); j++)
                {
                    SizeF size = RotatedSize(j);
                    // Sizes are truncated to whole pixels.
                    pageRects[j] = new Rectangle(x, y, (int)(size.Width * zoomFactor), (int)(size.Height * zoomFactor));
                    x += pageRects[j].Width + Gap;
                    height = Math.Max(height, pageRects[j].Height);
                }
                width = Math.Max(width, x);
                y += height + Gap;
            }
            documentSize = new Size(width, y);
            Size view = ViewSize;
            SetScrollBar(vScrollBar, documentSize.Height, view.Height);
            SetScrollBar(hScrollBar, documentSize.Width, view.Width);
            // This only repaints; the callers that change the zoom or rotation drop the cached
            // images themselves.
            Invalidate();
        }

        private void SetScrollBar(ScrollBar scrollBar, int length, int view)
        {
            // The flag stops the Value changes below from moving the current page.
            scrolling = true;
            // The bar is disabled when the whole length fits in the view.
            scrollBar.Enabled = length > view;
            // With Maximum at length - 1 and LargeChange at the view, the largest value a user can
            // reach is length - view; a length of 1630 and a view of 600 give 1030.
            scrollBar.Maximum = Math.Max(0, length - 1);
            scrollBar.LargeChange = Math.Max(1, view);
            scrollBar.SmallChange = 20;
            // Keeps the old position where it is still valid, clamped to 0..length - view.
            scrollBar.Value = Math.Max(0, Math.Min(scrollBar.Value, length - view));
            scrolling = false;
        }

        /// <summary>
        /// Scrolls by the scroll bars, within their range.
        /// </summary>
        private void ScrollTo(int x, int y)
        {
            // Unlike ShowPage, these changes are not flagged, so in the tracking modes they can
            // move the current page.
            hScrollBar.Value = Math.Max(0, Math.Min(x, hScrollBar.Maximum - hScrollBar.LargeChange + 1));
            vScrollBar.Value = Math.Max(0, Math.Min(y, vScrollBar.Maximum - vScrollBar.LargeChange + 1));
        }

        private void ScrollBar_ValueChanged(object sender, EventArgs e)
        {
            // In the continuous modes the page at the upper third of the view becomes current.
            if (!scrolling && document != null && pageDisplayMode != PageDisplayMode.SinglePage && pageDisplayMode != PageDisplayMode.TwoUp)
            {
                // Scrolled to 1000 with a 600-pixel view, the probe is y = 1200.
                int y = vScrollBar.Value + ViewSize.Height / 3;
                for (int i = 0; i < PageCount; i++)
                {
                    // Each page counts Gap pixels beyond its edges, so near a boundary two pages
                    // can match. The first match that is not already current wins, and the scan
                    // stops there.
                    if (pageRects[i].Top - Gap <= y && pageRects[i].Bottom >= y - Gap && i != currentPage)
                    {
                        currentPage = i;
                        Raise(ToolStripPageChanged);
                        break;
                    }
                }
            }
            // Repaints on every change, including flagged ones.
            Invalidate();
        }

        /// <summary>
        /// A page's rectangle on the control, Rectangle.Empty when it is not laid out.
        /// </summary>
        private Rectangle DeviceRect(int pageIndex)
        {
            // Empty rectangles stay empty, so callers can tell which pages are not laid out.
            Rectangle rect = pageRects[pageIndex];
            if (!rect.IsEmpty)
            {
                // Narrower documents are centred: a 1000-pixel view and a 620-pixel document shift
                // the pages right by 190. The scroll values are then subtracted on both axes.
                rect.Offset(Math.Max(0, (ViewSize.Width - documentSize.Width) / 2) - hScrollBar.Value, -vScrollBar.Value);
            }
            return rect;
        }

        private int Rotation
        {
            // Quarter turns clockwise, the form PDFium's rotate parameter takes.
            get { return (int)orientation; }
        }

        protected override void OnResize(EventArgs e)
        {
            // A resize can change the fit factor, so the zoom is refitted before the layout.
            base.OnResize(e);
            FitZoom();
            UpdateView();
        }

        /// <summary>
        /// In a fit mode, takes the zoom that fits the current page and its view, and tells the
        /// tool strip when it changed.
        /// </summary>
        private void FitZoom()
        {
            if (document != null && zoomMode != Zoom.ZoomPercent)
            {
                float factor = zoomFactor;
                zoomFactor = FitFactor();
                // Images are dropped, and the tool strip told, only when the factor actually
                // changed.
                if (factor != zoomFactor)
                {
                    ClearPageImages();
                    Raise(ToolStripZoomValueChanged);
                }
            }
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            // The area inside the scroll bars, in control coordinates.
            Rectangle view = new Rectangle(Point.Empty, ViewSize);
            for (int i = 0; i < PageCount; i++)
            {
                Rectangle rect = DeviceRect(i);
                // Pages that are scrolled out of view or not laid out free their bitmaps, so
                // memory follows what is visible.
                if (rect.IsEmpty || !rect.IntersectsWith(view))
                {
                    DropPageImage(i);
                    continue;
                }
                // The cached bitmap is stretched to the rectangle when it was rendered smaller.
                e.Graphics.DrawImage(PageImage(i, rect.Size), rect);
                e.Graphics.DrawRectangle(Pens.Black, rect);
            }
            // The highlight is drawn only when its page is laid out in the current mode.
            if (highlightPage >= 0 && highlightPage < PageCount && !DeviceRect(highlightPage).IsEmpty)
            {
                Rectangle rect = DeviceRect(highlightPage);
                // An alpha of 90 lets the text show through the blue.
                using (Brush brush = new SolidBrush(Color.FromArgb(90, 0, 90, 255)))
                {
                    WithTextPage(highlightPage, (page, textPage) =>
                    {
                        // PDFium splits the character run into one or more rectangles in page
                        // points.
                        int count = ViewerNativeMethods.FPDFText_CountRects(textPage, highlightStart, highlightCount);
                        for (int i = 0; i < count; i++)
                        {
                            double left, top, right, bottom;
                            int x1, y1, x2, y2;
                            ViewerNativeMethods.FPDFText_GetRect(textPage, i, out left, out top, out right, out bottom);
                            // Both corners are mapped from page points to control pixels using the
                            // page's device rectangle and the rotation. The rotation can swap the
                            // corners, hence the min and max below.
                            ViewerNativeMethods.FPDF_PageToDevice(page, rect.X, rect.Y, rect.Width, rect.Height, Rotation, left, top, out x1, out y1);
                            ViewerNativeMethods.FPDF_PageToDevice(page, rect.X, rect.Y, rect.Width, rect.Height, Rotation, right, bottom, out x2, out y2);
                            e.Graphics.FillRectangle(brush, Rectangle.FromLTRB(Math.Min(x1, x2), Math.Min(y1, y2), Math.Max(x1, x2), Math.Max(y1, y2)));
                        }
                        // The return value is unused; WithTextPage needs one.
                        return 0;
                    });
                }
            }
            if (!marquee.IsEmpty)
            {
                using (Pen pen = new Pen(Color.Blue))
                {
                    pen.DashStyle = System.Drawing.Drawing2D.DashStyle.Dash;
                    e.Graphics.DrawRectangle(pen, marquee);
                }
            }
        }

        /// <summary>
        /// A page's image at the size shown; a very large one is rendered smaller and stretched.
        /// </summary>
        private Bitmap PageImage(int pageIndex, Size size)
        {
            Bitmap image;
            if (!pageImages.TryGetValue(pageIndex, out image))
            {
                // Caps a rendered image at about 16 million pixels: an 8000x4000 rectangle (32
                // million) gets a scale of 0.707 and renders at 5656x2828.
                float scale = (float)Math.Min(1, Math.Sqrt(16e6 / ((double)size.Width * size.Height)));
                IntPtr page = Pdfium.FPDF_LoadPage(document.Handle, pageIndex);
                try
                {
                    // FPDF_ANNOT has annotations drawn too.
                    image = Pdfium.RenderPage(page, (int)(size.Width * scale), (int)(size.Height * scale), Rotation, Pdfium.FPDF_ANNOT);
                }
                finally
                {
                    Pdfium.FPDF_ClosePage(page);
                }
                // Cached by page index only, so callers clear the cache whenever the size or
                // rotation changes.
                pageImages[pageIndex] = image;
            }
            return image;
        }

        private void DropPageImage(int pageIndex)
        {
            Bitmap image;
            if (pageImages.TryGetValue(pageIndex, out image))
            {
                image.Dispose();
                pageImages.Remove(pageIndex);
            }
        }

        private void ClearPageImages()
        {
            foreach (Bitmap image in pageImages.Values)
            {
                image.Dispose();
            }
            pageImages.Clear();
        }

        #endregion

        #region Mouse, keys and text

        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            // Focus lets the wheel and Ctrl+C reach this control.
            Focus();
            if (e.Button == MouseButtons.Left && document != null)
            {
                // Only the left button starts a drag, and only while a document is open.
                dragging = true;
                dragStart = e.Location;
                dragScroll = new Point(hScrollBar.Value, vScrollBar.Value);
                if (cursorMode == ToolStripCursorType.TextSelection)
                {
                    int pageIndex = PageAt(e.Location);
                    // A press off any page or character clears the highlight, and the selected
                    // text is cleared on every press.
                    selectionStart = pageIndex < 0 ? -1 : CharAt(pageIndex, e.Location);
                    highlightPage = selectionStart < 0 ? -1 : pageIndex;
                    selectedText = string.Empty;
                    Invalidate();
                }
            }
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            if (!dragging)
            {
                return;
            }
            if (cursorMode == ToolStripCursorType.Pan)
            {
                // Content follows the pointer: dragging 30 pixels right sets the horizontal scroll
                // 30 less than it was at the press.
                ScrollTo(dragScroll.X - (e.X - dragStart.X), dragScroll.Y - (e.Y - dragStart.Y));
            }
            else if (cursorMode == ToolStripCursorType.MarqueeZoom)
            {
                marquee = Rectangle.FromLTRB(Math.Min(dragStart.X, e.X), Math.Min(dragStart.Y, e.Y), Math.Max(dragStart.X, e.X), Math.Max(dragStart.Y, e.Y));
                Invalidate();
            }
            else if (cursorMode == ToolStripCursorType.TextSelection && selectionStart >= 0)
            {
                // The end is looked up on the page where the selection started, even when the
                // pointer has moved to another page.
                int end = CharAt(highlightPage, e.Location);
                if (end >= 0)
                {
                    // Both ends are included, in either direction: start 5 and end 9, or 9 and 5,
                    // highlight 5 characters from index 5.
                    Highlight(highlightPage, Math.Min(selectionStart, end), Math.Abs(end - selectionStart) + 1);
                }
            }
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);
            // A rectangle 4 pixels or less across counts as a click and does not zoom.
            if (dragging && cursorMode == ToolStripCursorType.MarqueeZoom && marquee.Width > 4 && marquee.Height > 4)
            {
                // Zooms so the rectangle fills the view, and scrolls its centre to the view's.
                Rectangle rect = marquee;
                Size view = ViewSize;
                // The smaller ratio keeps the whole rectangle in view: a 200x100 rectangle in an
                // 800x600 view zooms by min(4, 6) = 4.
                float ratio = Math.Min(view.Width / (float)rect.Width, view.Height / (float)rect.Height);
                int offsetX = Math.Max(0, (view.Width - documentSize.Width) / 2);
                // The centre of the rectangle in document pixels: its control position plus the
                // scroll, minus the centring offset.
                float x = rect.X + rect.Width / 2f + hScrollBar.Value - offsetX;
                float y = rect.Y + rect.Height / 2f + vScrollBar.Value;
                float oldFactor = zoomFactor;
                marquee = Rectangle.Empty;
                SetZoom(Zoom.ZoomPercent, zoomFactor * ratio);
                // SetZoom may have clamped the factor, so the scale actually applied is taken from
                // the result.
                ratio = zoomFactor / oldFactor;
                // Runs after SetZoom, whose ShowPage scrolled to the page top, so this scroll is
                // the one that takes effect.
                ScrollTo((int)(x * ratio) - view.Width / 2, (int)(y * ratio) - view.Height / 2);
            }
            dragging = false;
            marquee = Rectangle.Empty;
            Invalidate();
        }

        private void PdfViewer_MouseWheel(object sender, MouseEventArgs e)
        {
            // Delta is positive when the wheel turns away from the user, which scrolls up; one
            // notch of 120 moves 120 pixels.
            ScrollTo(hScrollBar.Value, vScrollBar.Value - e.Delta);
        }

        protected override bool ProcessCmdKey(ref Message msg, Keys keyData)
        {
            // Without selected text, Ctrl+C goes on to normal key processing.
            if (keyData == (Keys.Control | Keys.C) && selectedText.Length > 0)
            {
                Clipboard.SetText(selectedText);
                return true;
            }
            return base.ProcessCmdKey(ref msg, keyData);
        }

        /// <summary>
        /// The laid-out page under a point of the control, -1 when none.
        /// </summary>
        private int PageAt(Point point)
        {
            for (int i = 0; i < PageCount; i++)
            {
                // The first laid-out page that contains the point; empty rectangles never contain
                // one.
                if (DeviceRect(i).Contains(point))
                {
                    return i;
                }
            }
            return -1;
        }

        /// <summary>
        /// The index of the character of a page at (or near) a point of the control, -1 when none.
        /// </summary>
        private int CharAt(int pageIndex, Point point)
        {
            Rectangle rect = DeviceRect(pageIndex);
            return WithTextPage(pageIndex, (page, textPage) =>
            {
                double x, y;
                // The device rectangle and the rotation turn control pixels into page points.
                ViewerNativeMethods.FPDF_DeviceToPage(page, rect.X, rect.Y, rect.Width, rect.Height, Rotation, point.X, point.Y, out x, out y);
                // A tolerance of 5 points each way lets a point just beside a character still hit
                // it.
                return ViewerNativeMethods.FPDFText_GetCharIndexAtPos(textPage, x, y, 5, 5);
            });
        }

        /// <summary>
        /// Highlights characters of a page and keeps their text as the selected text.
        /// </summary>
        private void Highlight(int pageIndex, int start, int count)
        {
            highlightPage = pageIndex;
            highlightStart = start;
            highlightCount = count;
            selectedText = WithTextPage(pageIndex, (page, textPage) =>
            {
                // Room for count UTF-16 characters plus the terminating null.
                byte[] buffer = new byte[(count + 1) * 2];
                int length = ViewerNativeMethods.FPDFText_GetText(textPage, start, count, buffer);
                // The returned length counts the terminating null, so one is taken off, and Max
                // keeps a result of 0 from going negative.
                return Encoding.Unicode.GetString(buffer, 0, Math.Max(0, length - 1) * 2);
            });
            Invalidate();
        }

        /// <summary>
        /// Runs a function with a page and its text page loaded.
        /// </summary>
        private T WithTextPage<T>(int pageIndex, Func<IntPtr, IntPtr, T> function)
        {
            IntPtr page = Pdfium.FPDF_LoadPage(document.Handle, pageIndex);
            // The text page is made from the page and is closed before it below, in reverse order.
            IntPtr textPage = ViewerNativeMethods.FPDFText_LoadPage(page);
            try
            {
                return function(page, textPage);
            }
            finally
            {
                // In finally, so both native objects are released even when the function throws.
                ViewerNativeMethods.FPDFText_ClosePage(textPage);
                Pdfium.FPDF_ClosePage(page);
            }
        }

        #endregion

        /// <summary>
        /// Passes this and EventArgs.Empty; a null handler means there are no subscribers.
        /// </summary>
        private void Raise(EventHandler handler)
        {
            if (handler != null)
            {
                handler(this, EventArgs.Empty);
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                // Closing the document first releases the native handle and raises
                // ToolStripPdfDocumentClosed while listeners are still attached.
                CloseDocument();
                // Tells the tool strip and the panel that the viewer is going away.
                Raise(ToolStripDispose);
                if (findDialog != null)
                {
                    findDialog.Dispose();
                }
            }
            base.Dispose(disposing);
        }
    }
}
