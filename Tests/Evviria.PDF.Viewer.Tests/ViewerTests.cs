/*
 * Tests the PdfToolStrip joined to a PdfViewer by clicking its items, typing into its text boxes
 * and calling the viewer's protected mouse and key handlers through reflection, then reading back
 * the viewer's state and the strip's item texts and checks. Every action is followed by
 * Application.DoEvents, so queued work runs before the assertions. The cases cover opening, dialog
 * cancelling, page moves, zoom, marquee zoom, rotation, page display modes, panning, text
 * selection and copying, view history, find and printing. The print test alone writes into the
 * temporary folder, which Dispose deletes if it exists.
 */
using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Xunit;

namespace Evviria.PDF.Viewer.Tests
{
    // A real PdfToolStrip joined to a real PdfViewer on a form under Xvfb, showing DocumentA.pdf
    // (page 1: 595x842, page 2: 842x595). Each job goes through the tool strip's items.
    public class ViewerTests : IDisposable
    {
        /// <summary>
        /// The document is expected next to the test assembly.
        /// </summary>
        private static readonly string Pdf = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "DocumentA.pdf");
        private Form form = new Form();
        private PdfViewer viewer = new PdfViewer();
        private PdfToolStrip strip = new PdfToolStrip();
        /// <summary>
        /// A unique folder per instance; it is created only when printing writes files into it.
        /// </summary>
        private string folder = Path.Combine(Path.GetTempPath(), "ViewerTests" + Guid.NewGuid().ToString("N"));

        /// <summary>
        /// DoEvents after Show lets the form lay out before the document is opened, and the second
        /// call runs the work Open queued.
        /// </summary>
        public ViewerTests()
        {
            form.Size = new System.Drawing.Size(900, 700);
            viewer.Dock = DockStyle.Fill;
            strip.Dock = DockStyle.Top;
            form.Controls.Add(viewer);
            form.Controls.Add(strip);
            strip.AssociateToPdfViewer(viewer);
            form.Show();
            Application.DoEvents();
            viewer.Open(Pdf);
            Application.DoEvents();
        }

        public void Dispose()
        {
            form.Dispose();
            if (Directory.Exists(folder))
            {
                Directory.Delete(folder, true);
            }
        }

        private ToolStripItem Item(string name)
        {
            // Items are looked up by the name keys in PdfToolStripItems.
            return strip.ToolStrip.Items[name];
        }

        private void Click(string name)
        {
            Item(name).PerformClick();
            Application.DoEvents();
        }

        /// <summary>
        /// Matches the method by name and by the exact runtime types of the arguments, public or
        /// not, so protected handlers such as OnKeyDown(KeyEventArgs) can be called; no argument
        /// may be null, since GetType is called on each.
        /// </summary>
        private static void Call(object target, string method, params object[] args)
        {
            target.GetType().GetMethod(method, BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public, null, args.Select(a => a.GetType()).ToArray(), null).Invoke(target, args);
        }

        // Types into a box of the tool strip and presses Enter.
        private string Type(string box, string text)
        {
            TextBox textBox = ((ToolStripTextBox)Item(box)).TextBox;
            textBox.Text = text;
            Call(textBox, "OnKeyDown", new KeyEventArgs(Keys.Enter));
            // Returns the text the box holds after Enter, so a test sees any value the strip put
            // back.
            return textBox.Text;
        }

        private void Drag(int x1, int y1, int x2, int y2)
        {
            // Only one move event comes between press and release, so the handlers see only the
            // start and end points.
            Call(viewer, "OnMouseDown", new MouseEventArgs(MouseButtons.Left, 1, x1, y1, 0));
            Call(viewer, "OnMouseMove", new MouseEventArgs(MouseButtons.Left, 0, x2, y2, 0));
            Call(viewer, "OnMouseUp", new MouseEventArgs(MouseButtons.Left, 1, x2, y2, 0));
            Application.DoEvents();
        }

        private int Scroll(bool vertical)
        {
            // Reads the value of the viewer's first vertical or horizontal scroll bar.
            return vertical ? viewer.Controls.OfType<VScrollBar>().First().Value : viewer.Controls.OfType<HScrollBar>().First().Value;
        }

        [Fact]
        public void Open_ShowsFirstPageAndABrokenFileKeepsIt()
        {
            Assert.Equal("1", Item(PdfToolStripItems.PageNumberTextBox).Text);
            Assert.Equal("/ 2", Item(PdfToolStripItems.TotalPages).Text);
            Assert.Equal(2, viewer.PageCount);
            Exception error = null;
            viewer.ExceptionOccurred += (s, e) => error = e.Exception;
            // The test assembly is a file that exists but is not a PDF.
            string notPdf = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Evviria.PDF.Viewer.Tests.dll");
            viewer.Open(notPdf);
            Assert.IsType<PdfViewerException>(error);
            viewer.Open(notPdf + ".missing");
            Assert.Contains("not found", error.Message);
            // Both failed opens must leave DocumentA.pdf loaded and the strip's page count
            // unchanged.
            Assert.Equal(Pdf, viewer.Document.FilePath);
            Assert.Equal("/ 2", Item(PdfToolStripItems.TotalPages).Text);
        }

        [Fact]
        public void OpenAndPrint_DialogShowingCancelStopsTheDialog()
        {
            // The start value differs from the first expected one, so the first assertion proves
            // the handler ran for Open.
            DialogType shown = DialogType.PrintDialog;
            viewer.DialogShowing += (s, e) => { shown = e.DisplayingDialogType; e.Cancel = true; };
            Click(PdfToolStripItems.OpenFile);
            Assert.Equal(DialogType.FileOpenDialog, shown);
            Click(PdfToolStripItems.PrintButton);
            Assert.Equal(DialogType.PrintDialog, shown);
            // With both dialogs cancelled, the test form must be the only one open.
            Assert.Single(Application.OpenForms);
        }

        [Fact]
        public void Pages_ButtonsAndPageBox()
        {
            // On page 1 the buttons that move back are disabled, and after NextPage the buttons
            // that move forward are disabled too.
            Assert.False(Item(PdfToolStripItems.FirstPage).Enabled);
            Assert.False(Item(PdfToolStripItems.PreviousPage).Enabled);
            Click(PdfToolStripItems.NextPage);
            Assert.Equal(1, viewer.CurrentPageIndex);
            Assert.False(Item(PdfToolStripItems.NextPage).Enabled);
            Assert.False(Item(PdfToolStripItems.LastPage).Enabled);
            Click(PdfToolStripItems.FirstPage);
            Assert.Equal(0, viewer.CurrentPageIndex);
            Click(PdfToolStripItems.LastPage);
            Assert.Equal(1, viewer.CurrentPageIndex);
            Click(PdfToolStripItems.PreviousPage);
            Assert.Equal(0, viewer.CurrentPageIndex);
            Assert.Equal("2", Type(PdfToolStripItems.PageNumberTextBox, "2"));
            Assert.Equal(1, viewer.CurrentPageIndex);
            // A page out of range or no number puts the current page back.
            Assert.Equal("2", Type(PdfToolStripItems.PageNumberTextBox, "3"));
            Assert.Equal("2", Type(PdfToolStripItems.PageNumberTextBox, "x"));
        }

        [Fact]
        public void Zoom_ButtonsLevelsAndZoomBox()
        {
            Click(PdfToolStripItems.ZoomIn);
            // One ZoomIn from 100% gives 125%, and two ZoomOut clicks then go 1.25, 1, 0.75.
            Assert.Equal("125%", Item(PdfToolStripItems.ZoomValueTextBox).Text);
            Click(PdfToolStripItems.ZoomOut);
            Click(PdfToolStripItems.ZoomOut);
            Assert.Equal(0.75f, viewer.ZoomFactor);
            ToolStripDropDownButton levels = (ToolStripDropDownButton)Item(PdfToolStripItems.ZoomLevels);
            levels.DropDownItems.Cast<ToolStripItem>().First(i => i.Text == "400%").PerformClick();
            Assert.Equal(4f, viewer.ZoomFactor);
            levels.DropDownItems["FitWidth"].PerformClick();
            int viewWidth = viewer.ClientSize.Width - viewer.Controls.OfType<VScrollBar>().First().Width;
            // Fit width divides the view width, less the vertical scroll bar and 20 pixels, by the
            // 595-point page; e.g. a 615-pixel view gives (615 - 20) / 595 = 1.0.
            Assert.Equal((viewWidth - 20) / 595f, viewer.ZoomFactor, 4);
            // The zoom box follows the fit zoom of the landscape page 2.
            string zoomText = Item(PdfToolStripItems.ZoomValueTextBox).Text;
            Click(PdfToolStripItems.NextPage);
            Assert.NotEqual(zoomText, Item(PdfToolStripItems.ZoomValueTextBox).Text);
            levels.DropDownItems["ActualSize"].PerformClick();
            Assert.Equal(1f, viewer.ZoomFactor);
            // FormatZoomValue: one decimal from 10% to 100%, two below 10%.
            Assert.Equal("45.7%", Type(PdfToolStripItems.ZoomValueTextBox, "45.67"));
            Assert.Equal("7.23%", Type(PdfToolStripItems.ZoomValueTextBox, "7.234%"));
            // Text that is not a number leaves the last zoom in the box.
            Assert.Equal("7.23%", Type(PdfToolStripItems.ZoomValueTextBox, "abc"));
        }

        [Fact]
        public void MarqueeZoom_ZoomsToTheDraggedRectangle()
        {
            Click(PdfToolStripItems.MarqueeZoom);
            Assert.True(((ToolStripButton)Item(PdfToolStripItems.MarqueeZoom)).Checked);
            int viewHeight = viewer.ClientSize.Height - viewer.Controls.OfType<HScrollBar>().First().Height;
            // The dragged rectangle is 100 by 100 pixels.
            Drag(200, 100, 300, 200);
            Assert.Equal(Zoom.ZoomPercent, viewer.ZoomMode);
            // The zoom is the view height over the rectangle's 100-pixel height, e.g. a 600-pixel
            // view gives 6.0.
            Assert.Equal(viewHeight / 100f, viewer.ZoomFactor, 3);
        }

        [Fact]
        public void Rotate_TurnsByQuarters()
        {
            Click(PdfToolStripItems.RotateClockwise);
            Assert.Equal(Orientation.RotatedClockwise90d, viewer.Orientation);
            // One turn clockwise then two counter-clockwise leaves a net quarter turn
            // counter-clockwise.
            Click(PdfToolStripItems.RotateCounterClockwise);
            Click(PdfToolStripItems.RotateCounterClockwise);
            Assert.Equal(Orientation.RotatedCounterClockwise90d, viewer.Orientation);
        }

        [Fact]
        public void PageDisplay_CheckedButtonFollowsTheMode()
        {
            Click(PdfToolStripItems.TwoPageContinuous);
            Assert.Equal(PageDisplayMode.TwoUpContinuous, viewer.PageDisplayMode);
            Click(PdfToolStripItems.SingleContinuous);
            Assert.Equal(PageDisplayMode.SinglePageContinuous, viewer.PageDisplayMode);
            string[] modes = { PdfToolStripItems.SinglePage, PdfToolStripItems.SingleContinuous, PdfToolStripItems.TwoPage, PdfToolStripItems.TwoPageContinuous };
            // Only the button of the current mode stays checked.
            Assert.Equal(new[] { false, true, false, false }, modes.Select(m => ((ToolStripButton)Item(m)).Checked));
            // Continuous: scrolling down to page 2 makes it the current page.
            viewer.Controls.OfType<VScrollBar>().First().Value = 860;
            Assert.Equal(1, viewer.CurrentPageIndex);
            Assert.Equal("2", Item(PdfToolStripItems.PageNumberTextBox).Text);
        }

        [Fact]
        public void Pan_DraggingScrolls()
        {
            Click(PdfToolStripItems.TextSelect);
            // Pan and text selection exclude each other, so choosing Pan unchecks TextSelect.
            Click(PdfToolStripItems.Pan);
            Assert.True(((ToolStripButton)Item(PdfToolStripItems.Pan)).Checked);
            Assert.False(((ToolStripButton)Item(PdfToolStripItems.TextSelect)).Checked);
            // At 400% the page is larger than the view in both directions, so both scroll bars can
            // move.
            Type(PdfToolStripItems.ZoomValueTextBox, "400");
            int x = Scroll(false), y = Scroll(true);
            Drag(300, 300, 200, 250);
            // The pointer moved 100 left and 50 up, and the scroll values rise by the same
            // amounts, so the page follows the pointer.
            Assert.Equal(x + 100, Scroll(false));
            Assert.Equal(y + 50, Scroll(true));
        }

        [Fact]
        public void TextSelection_DraggingSelectsAndCtrlCCopies()
        {
            Click(PdfToolStripItems.TextSelect);
            // The text "sample" on page 1, from PDFium, mapped to the control at 100%.
            IntPtr page = Pdfium.FPDF_LoadPage(viewer.DocumentHandle, 0);
            IntPtr textPage = ViewerNativeMethods.FPDFText_LoadPage(page);
            // The search text is UTF-16LE with a terminating null, the form FPDFText_FindStart
            // reads.
            IntPtr search = ViewerNativeMethods.FPDFText_FindStart(textPage, System.Text.Encoding.Unicode.GetBytes("sample\0"), 0, 0);
            ViewerNativeMethods.FPDFText_FindNext(search);
            int index = ViewerNativeMethods.FPDFText_GetSchResultIndex(search);
            double left, top, right, bottom;
            // Counting the rectangles for the six matched characters fills the list that
            // FPDFText_GetRect reads; rectangle 0 is in page points with y rising upward.
            ViewerNativeMethods.FPDFText_CountRects(textPage, index, 6);
            ViewerNativeMethods.FPDFText_GetRect(textPage, 0, out left, out top, out right, out bottom);
            ViewerNativeMethods.FPDFText_FindClose(search);
            ViewerNativeMethods.FPDFText_ClosePage(textPage);
            Pdfium.FPDF_ClosePage(page);
            int viewWidth = viewer.ClientSize.Width - viewer.Controls.OfType<VScrollBar>().First().Width;
            // At 100% the 595-point page plus 10 pixels each side is 615 wide and centred, e.g. an
            // 835-pixel view puts the page's left edge at 120; y flips the rectangle's middle from
            // PDF's upward axis and takes off the scroll value.
            int x = (viewWidth - 615) / 2 + 10, y = 10 - Scroll(true) + (int)(842 - (top + bottom) / 2);
            // The drag runs along the middle of the word, 2 pixels in from each end.
            Drag(x + (int)left + 2, y, x + (int)right - 2, y);
            Assert.Equal("sample", viewer.SelectedText);
            Assert.Equal(0, viewer.HighlightPage);
            // ProcessCmdKey is called with Ctrl+C directly, since the key never passes through a
            // real message loop here.
            typeof(PdfViewer).GetMethod("ProcessCmdKey", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(viewer, new object[] { new Message(), Keys.Control | Keys.C });
            Assert.Equal("sample", Clipboard.GetText());
        }

        [Fact]
        public void Views_BackAndForth()
        {
            // The history starts at page 1 at 100%; NextPage and ZoomIn then add two more views.
            Assert.False(Item(PdfToolStripItems.PreviousView).Enabled);
            Click(PdfToolStripItems.NextPage);
            Click(PdfToolStripItems.ZoomIn);
            Click(PdfToolStripItems.PreviousView);
            Assert.Equal(1f, viewer.ZoomFactor);
            Assert.Equal(1, viewer.CurrentPageIndex);
            Click(PdfToolStripItems.PreviousView);
            Assert.Equal(0, viewer.CurrentPageIndex);
            Assert.False(Item(PdfToolStripItems.PreviousView).Enabled);
            Click(PdfToolStripItems.NextView);
            Click(PdfToolStripItems.NextView);
            // Going forward twice comes back to the newest view, page 2 at 125%, after which
            // NextView is disabled.
            Assert.Equal(1.25f, viewer.ZoomFactor);
            Assert.False(Item(PdfToolStripItems.NextView).Enabled);
            // A new move drops the views after the current one.
            Click(PdfToolStripItems.PreviousView);
            Click(PdfToolStripItems.FirstPage);
            Assert.False(Item(PdfToolStripItems.NextView).Enabled);
        }

        [Fact]
        public void Find_NextMatchWithMatchOptions()
        {
            Click(PdfToolStripItems.Find);
            // The Find button opens a modeless FindDialog, and its accept button runs find-next.
            Form dialog = Application.OpenForms.OfType<FindDialog>().Single();
            dialog.Controls.OfType<TextBox>().Single().Text = "fox";
            CheckBox[] options = dialog.Controls.OfType<CheckBox>().ToArray();
            Func<string> findNext = () => { dialog.AcceptButton.PerformClick(); return viewer.HighlightPage + ":" + viewer.SelectedText; };
            Assert.Equal("0:fox", findNext());
            // With no option checked, matching ignores case and runs through the document in page
            // order.
            Assert.Equal("1:Fox", findNext());
            Assert.Equal("1:FOX", findNext());
            Assert.Equal(1, viewer.CurrentPageIndex);
            options[0].Checked = true;
            // With the first option checked, the search from page 2's FOX wraps to the lowercase
            // fox on page 1 and skips the other cases.
            Assert.Equal("0:fox", findNext());
            options[0].Checked = false;
            options[1].Checked = true;
            dialog.Controls.OfType<TextBox>().Single().Text = "FO";
            // With the second option checked, "FO" finds nothing even though it starts "fox"; the
            // old selection stays and the label reports it.
            Assert.Equal("0:fox", findNext());
            Assert.Equal("No match found.", dialog.Controls.OfType<Label>().Single().Text);
            dialog.Controls.OfType<TextBox>().Single().Text = "fox";
            Assert.Equal("1:Fox", findNext());
            // A later match clears the message again.
            Assert.Equal(string.Empty, dialog.Controls.OfType<Label>().Single().Text);
        }

        [Theory]
        [InlineData(false, 2)]
        [InlineData(true, 0)]
        public void Print_OnThePickedPrinterUnlessCancelled(bool cancel, int pages)
        {
            // The printed pages are written as PNG files into this folder.
            Environment.SetEnvironmentVariable("EVVIRIA_PRINT_OUTPUT", folder);
            Timer timer = new Timer();
            timer.Interval = 100;
            // The printer dialog is modal and blocks the test thread, but a Forms timer still
            // ticks inside its message loop, so it polls every 100 ms and accepts the dialog once
            // it is open.
            timer.Tick += (s, e) =>
            {
                foreach (Form dialog in Application.OpenForms.OfType<PrinterDialog>().ToArray())
                {
                    timer.Stop();
                    ((Button)dialog.AcceptButton).PerformClick();
                }
            };
            viewer.DialogShowing += (s, e) => timer.Start();
            string printer = null;
            // Cancelling in DocumentPrinting must stop all output, while the printer name and page
            // count are still reported.
            viewer.DocumentPrinting += (s, e) => { printer = e.PrinterName + ", " + e.Document.PageCount; e.CancelPrinting = cancel; };
            Click(PdfToolStripItems.PrintButton);
            timer.Dispose();
            Assert.Equal("Evviria Letter, 2", printer);
            // No folder counts as zero files, since a cancelled print may never create it.
            Assert.Equal(pages, Directory.Exists(folder) ? Directory.GetFiles(folder, "*.png").Length : 0);
        }
    }
}
