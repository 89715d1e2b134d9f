/*
 * A base class gives each test its own temporary folder, hands it to the printers through the
 * EVVIRIA_PRINT_OUTPUT variable, and deletes it on Dispose. It also provides helpers that load the
 * printed PNGs and find the bounds of a colour. PrintJobTests prints the two-page sample on
 * printers with different paper and checks events, status, page range and refusals. It also checks
 * where the coloured rectangles land under alignment, orientation, scaling and margins.
 */
using System;
using System.Drawing;
using System.IO;
using System.Linq;
using Evviria.PDF.Printing;
using Xunit;

namespace Evviria.PDF.Printing.Tests
{
    /// <summary>
    /// Prints into a temporary output folder of the stand-in printers and reads the results.
    /// </summary>
    public abstract class OutputFolderTest : IDisposable
    {
        internal static readonly string Pdf = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "DocumentA.pdf");

        /// <summary>
        /// The folder name carries a new Guid for each instance, and xUnit builds a new instance
        /// for every test, so tests do not share output.
        /// </summary>
        internal readonly string Folder = Path.Combine(Path.GetTempPath(), "printing-tests-" + Guid.NewGuid().ToString("N"));

        protected OutputFolderTest()
        {
            // The printers read their output folder from this variable, so it must be set before
            // any job prints.
            Environment.SetEnvironmentVariable("EVVIRIA_PRINT_OUTPUT", Folder);
        }

        public void Dispose()
        {
            if (Directory.Exists(Folder))
            {
                // The folder exists only if something was written, so the check avoids an error on
                // tests that print nothing. The delete is recursive and removes every file inside.
                Directory.Delete(Folder, true);
            }
        }

        internal Bitmap[] Images(string pattern = "*.png")
        {
            // Loading through a MemoryStream keeps the Bitmap from holding its file open, so
            // Dispose can still delete the folder. The files are sorted by path before loading.
            return Directory.GetFiles(Folder, pattern).OrderBy(f => f).Select(f => new Bitmap(new MemoryStream(File.ReadAllBytes(f)))).ToArray();
        }

        /// <summary>
        /// The bounds of the pixels of a pure colour; R, G, B each 0 or 255 (0.6 green is 153).
        /// </summary>
        internal static Rectangle Box(Bitmap bitmap, Color color)
        {
            // The bounds start inverted so the first match sets all four. If nothing matches,
            // right stays -1 and Rectangle.Empty is returned.
            int left = int.MaxValue, top = int.MaxValue, right = -1, bottom = -1;
            for (int y = 0; y < bitmap.Height; y++)
            {
                for (int x = 0; x < bitmap.Width; x++)
                {
                    Color p = bitmap.GetPixel(x, y);
                    // A pixel counts when its summed R, G and B difference is under 40. For
                    // example, (0, 150, 0) against green (0, 153, 0) differs by 3 and counts.
                    if (Math.Abs(p.R - color.R) + Math.Abs(p.G - color.G) + Math.Abs(p.B - color.B) < 40)
                    {
                        left = Math.Min(left, x); top = Math.Min(top, y); right = Math.Max(right, x); bottom = Math.Max(bottom, y);
                    }
                }
            }
            // Right and bottom are the last matching pixels, so 1 is added to give FromLTRB
            // exclusive edges.
            return right < 0 ? Rectangle.Empty : Rectangle.FromLTRB(left, top, right + 1, bottom + 1);
        }

        internal static void AssertBox(int x, int y, int width, Rectangle box)
        {
            // X, Y and Width must each be within 2 pixels. Height is not checked.
            Assert.True(Math.Abs(box.X - x) <= 2 && Math.Abs(box.Y - y) <= 2 && Math.Abs(box.Width - width) <= 2, "Found " + box);
        }

    }

    /// <summary>
    /// Prints DocumentA.pdf (page 1: 595 x 842 pt, red rect at 50..250 x 42..192 from the top
    /// left, green right of it; page 2: 842 x 595 pt, blue rect at 50..350 x 45..195) on the
    /// stand-in printers and reads the page images.
    /// </summary>
    public class PrintJobTests : OutputFolderTest
    {
        private static readonly Color Red = Color.FromArgb(255, 0, 0), Green = Color.FromArgb(0, 153, 0), Blue = Color.FromArgb(0, 0, 255);

        [Fact]
        public void PrintsEachPageWhereTheOptionsPutIt()
        {
            using (PrintJob job = new PrintJob("Evviria Letter", Pdf))
            {
                int updates = 0, succeeded = 0;
                job.Updated += (s, e) => updates++;
                job.Succeeded += (s, e) => succeeded++;
                job.Pages[1].PrintOptions.HorizontalAlign = HorizontalAlign.Left;
                job.Print();
                // Two pages give two Updated events and PagesPrinted of 2, while Succeeded fires
                // once and JobId reads 0 after Print.
                Assert.Equal(new[] { 2, 1, 2, 0 }, new[] { updates, succeeded, job.PagesPrinted, job.JobId });
                Assert.Equal(PrintJobStatus.Complete, job.Status);
            }
            Bitmap[] pages = Images();
            // Page 1 trace: the scale is 792 / 842 ≈ 0.941 and the centring offset is (612 - 560)
            // / 2 ≈ 26. So red x ≈ 26 + 50 × 0.941 ≈ 73, y ≈ 42 × 0.941 ≈ 40, and width ≈ 200 ×
            // 0.941 ≈ 188.
            Assert.Equal(2, pages.Length);
            // Page 2 trace: a clockwise quarter turn sends (x, y) to (595 - y, x), so blue spans
            // 400..550 across and starts 50 down. Scaled by 0.941 from the left edge, that gives x
            // 376, y 47 and width 141.
            Assert.Equal(new Size(612, 792), pages[0].Size);
            // Letter at 72 dpi: the page shrinks by 792 / 842 to 559 x 792 and is centred.
            AssertBox(73, 40, 188, Box(pages[0], Red));
            // Page 2 turned a quarter clockwise, shrunk the same way, on the left edge of the paper.
            AssertBox(376, 47, 141, Box(pages[1], Blue));
        }

        [Fact]
        public void PrintsAPageRange()
        {
            // The arguments 1, 1 print one page starting at index 1, the second page, which is why
            // the single image shows blue.
            using (PrintJob job = new PrintJob("Evviria Letter", Pdf, 1, 1))
            {
                job.Print();
            }
            Bitmap[] pages = Images();
            Assert.Single(pages);
            Assert.Equal(Rectangle.Empty, Box(pages[0], Color.Yellow));
            Assert.NotEqual(Rectangle.Empty, Box(pages[0], Blue));
        }

        [Fact]
        public void RefusesAnUnknownPrinter()
        {
            Assert.Equal("The printer (No Such Printer) could not be found.", Assert.Throws<PrintingException>(() => new PrintJob("No Such Printer", Pdf)).Message);
        }

        [Theory]
        [InlineData("missing.pdf", null)]
        [InlineData("text.pdf", "not a PDF")]
        public void RefusesAFileThatIsNoPdf(string name, string content)
        {
            string file = Path.Combine(Folder, name);
            // Creating the folder lets the text file be written, and Dispose deletes it
            // afterwards.
            Directory.CreateDirectory(Folder);
            if (content != null)
            {
                File.WriteAllText(file, content);
            }
            // Both a missing file and a file that is not a PDF must fail in the constructor,
            // before any printing.
            Assert.Throws<DocumentLoadException>(() => new PrintJob("Evviria Letter", file));
        }

        [Fact]
        public void DocumentNameCannotBeEmptyNorChangeWhilePrinting()
        {
            using (PrintJob job = new PrintJob("Evviria Letter", Pdf, 0, 1))
            {
                Assert.Equal("Document A", job.DocumentName);
                Assert.Throws<PrintingException>(() => job.DocumentName = null);
                Assert.Throws<PrintingException>(() => job.DocumentName = "");
                Exception failure = null;
                // Renaming from Updated, while the job prints, must make Print throw. That same
                // exception object must reach Failed, and once the job has failed a rename is
                // accepted again.
                job.Updated += (s, e) => job.DocumentName = "During";
                job.Failed += (s, e) => failure = e.Exception;
                PrintingException thrown = Assert.Throws<PrintingException>(() => job.Print());
                Assert.Same(thrown, failure);
                Assert.Equal(PrintJobStatus.Failed, job.Status);
                job.DocumentName = "After";
                Assert.Equal("After", job.DocumentName);
            }
        }

        [Fact]
        public void AddLicenseRefusesKeys()
        {
            Assert.False(PrintJob.AddLicense("ANY-LICENSE-KEY"));
        }

        /// <summary>
        /// Page 1 on landscape paper: where green lands from red shows the turn.
        /// </summary>
        [Theory]
        [InlineData(OrientationType.Auto, false, "below")]
        [InlineData(OrientationType.Portrait, false, "below")]
        [InlineData(OrientationType.Landscape, false, "right")]
        [InlineData(OrientationType.Landscape, true, "left")]
        [InlineData(OrientationType.Auto, true, "above")]
        public void TurnsThePageByOrientation(OrientationType type, bool rotated, string greenFromRed)
        {
            using (PrintJob job = new PrintJob("Evviria Ledger", Pdf, 0, 1))
            {
                job.PrintOptions.Orientation.Type = type;
                job.PrintOptions.Orientation.Rotated = rotated;
                job.Print();
            }
            Bitmap page = Images()[0];
            Rectangle red = Box(page, Red), green = Box(page, Green);
            int dx = green.X - red.X, dy = green.Y - red.Y;
            // Classifies the offset by its larger axis. On the upright page green is right of red,
            // so "below" means a clockwise quarter turn, "above" a counter-clockwise one, "left" a
            // half turn and "right" no turn.
            Assert.Equal(greenFromRed, Math.Abs(dx) > Math.Abs(dy) ? (dx > 0 ? "right" : "left") : (dy > 0 ? "below" : "above"));
        }

        [Theory]
        [InlineData("Evviria Letter", 0, "actual", 200)]
        [InlineData("Evviria Letter", 0, "shrink", 188)]
        [InlineData("Evviria Ledger", 1, "shrink", 417)]
        [InlineData("Evviria Ledger", 1, "expand", 555)]
        public void ShrinksAndExpands(string printer, int page, string scaling, int width)
        {
            using (PrintJob job = new PrintJob(printer, Pdf, page, 1))
            {
                // The cast gives the conditional expression a common type for both branches.
                job.PrintOptions.Scaling = scaling == "actual" ? (PageScaling)PageScaling.ActualSize : new AutoPageScaling(ScaleTo.PagePrintableArea, true, scaling == "expand");
                job.Print();
            }
            // The width is compared within 2 pixels. Page 0 is measured by its red box and page 1
            // by its blue one.
            Assert.Equal(width, Box(Images()[0], page == 0 ? Red : Blue).Width, 2.0);
        }

        /// <summary>
        /// 72 pt margins: the printable area starts at (72, 72) and is 451 x 698.
        /// </summary>
        [Theory]
        [InlineData(ScaleTo.PrintableArea, 110, 104, 152)]
        [InlineData(ScaleTo.PagePrintableArea, 50, 42, 200)]
        public void FitsToThePrintableAreaOrTheWholePaper(ScaleTo scaleTo, int x, int y, int width)
        {
            using (PrintJob job = new PrintJob("Evviria A4 Wide Margins", Pdf, 0, 1))
            {
                job.PrintOptions.Scaling = new AutoPageScaling(scaleTo);
                job.PrintOptions.HorizontalAlign = HorizontalAlign.Left;
                job.PrintOptions.VerticalAlign = VerticalAlign.Top;
                job.Print();
            }
            // PrintableArea trace: the scale is min(451 / 595, 698 / 842) ≈ 0.758, so red x ≈ 72 +
            // 50 × 0.758 ≈ 110, y ≈ 72 + 42 × 0.758 ≈ 104, and width ≈ 200 × 0.758 ≈ 152.
            // PagePrintableArea leaves the rectangle at its page position and size.
            AssertBox(x, y, width, Box(Images()[0], Red));
        }
    }
}
