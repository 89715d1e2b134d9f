/*
 * Prints a PDF page at its natural size. Page points (1/72 inch) are converted to device pixels
 * with the device's dpi, placed on the paper by the inherited horizontal and vertical alignment,
 * and drawn with InputPdf.RenderPage. Print reads the paper size and chooses between PrintNormal
 * and PrintRotated from the inherited orientation and the paper's shape. Both helpers read offsets
 * and dpi again from the same HDC, so nothing is kept between pages.
 */
namespace Evviria.PDF.Printing
{
    public class ActualSizePageScaling : PageScaling
    {
        internal ActualSizePageScaling()
        {
        }
        
        
        /// <summary>
        /// Portrait or Landscape render unrotated only when the paper already has that shape;
        /// otherwise a quarter turn is applied. Square paper fails both strict comparisons and so
        /// is always rotated. Auto rotates only when paper and page disagree: paper 3508x2480 with
        /// a 612x792 page is rotated, while a square page or square paper keeps the normal path.
        /// </summary>
        internal override unsafe void Print(PrintJobPage printJobPage)
        {
            int paperWidth = NativeMethods.GetDeviceCaps(printJobPage.Hdc, 110);
            int paperHeight = NativeMethods.GetDeviceCaps(printJobPage.Hdc, 111);
            OrientationType type = printJobPage.InheritedOrientation.Type;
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
        
        
        private unsafe void PrintNormal(PrintJobPage printJobPage, int paperWidth, int paperHeight)
        {
            int offsetX = NativeMethods.GetDeviceCaps(printJobPage.Hdc, 112);
            int offsetY = NativeMethods.GetDeviceCaps(printJobPage.Hdc, 113);
            int dpiX = NativeMethods.GetDeviceCaps(printJobPage.Hdc, 88);
            int dpiY = NativeMethods.GetDeviceCaps(printJobPage.Hdc, 90);
            // Points to pixels: a 612 pt wide page at 600 dpi gives 612*600/72 = 5100 pixels, and
            // the cast drops any fraction.
            int width = (int)(printJobPage.InputPdfPage.Width * dpiX / 72.0);
            int height = (int)(printJobPage.InputPdfPage.Height * dpiY / 72.0);
            HorizontalAlign inheritedHorizontalAlign = printJobPage.InheritedHorizontalAlign;
            // Subtracting offsetX shifts from the printable-area origin that RenderPage uses to
            // the paper edge, so Left puts the page at the paper's left edge. Center example:
            // paper 5100, page 4800 and offset 100 give (5100-4800)/2-100 = 50.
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
            // y follows the same pattern as x: Top sits at the paper's top edge and Bottom ends
            // flush with the paper's bottom edge.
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
                flags = Pdfium.FPDF_ANNOT;
            }
            // A Rotated orientation prints the page upside down by asking for two quarter turns.
            if (printJobPage.InheritedOrientation.Rotated)
            {
                InputPdf.RenderPage(printJobPage.Hdc, printJobPage.InputPdfPage.FpdfPage, x, y, width, height, 2, flags);
                return;
            }
            InputPdf.RenderPage(printJobPage.Hdc, printJobPage.InputPdfPage.FpdfPage, x, y, width, height, 0, flags);
        }
        
        
        private unsafe void PrintRotated(int rotation, PrintJobPage printJobPage, int paperWidth, int paperHeight)
        {
            int offsetX = NativeMethods.GetDeviceCaps(printJobPage.Hdc, 112);
            int offsetY = NativeMethods.GetDeviceCaps(printJobPage.Hdc, 113);
            int dpiX = NativeMethods.GetDeviceCaps(printJobPage.Hdc, 88);
            int dpiY = NativeMethods.GetDeviceCaps(printJobPage.Hdc, 90);
            // Page height feeds the pixel width and page width feeds the height, because after a
            // quarter turn the page's sides run the other way on the paper.
            int width = (int)(printJobPage.InputPdfPage.Height * dpiX / 72.0);
            int height = (int)(printJobPage.InputPdfPage.Width * dpiY / 72.0);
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
                flags = Pdfium.FPDF_ANNOT;
            }
            // A Rotated orientation adds a half turn modulo 4, so the quarter turn passed in by
            // Print becomes 3.
            if (printJobPage.InheritedOrientation.Rotated)
            {
                rotation = (rotation + 2) % 4;
            }
            InputPdf.RenderPage(printJobPage.Hdc, printJobPage.InputPdfPage.FpdfPage, x, y, width, height, rotation, flags);
        }
    }
}
