/*
 * Prints a PDF page, optionally scaling it to fit either the whole paper or the device's printable
 * area. Print decides whether to turn the page a quarter turn, using the same choice as the
 * actual-size scaling. PrintNormal and PrintRotated then convert the page to device pixels and,
 * from ScaleTo, AutoShrink and AutoExpand, pick one of four placement methods. The OnPage methods
 * subtract the device offsets so alignment is measured from the paper edge, while the
 * OnPrintableArea methods place from the printable-area origin. The settings are plain fields read
 * at print time, so a property change affects the next page printed.
 */
using System.Runtime.InteropServices;

namespace Evviria.PDF.Printing
{
    public class AutoPageScaling : PageScaling
    {
        /// <summary>
        /// shrinkIfNeeded and expandIfNeeded may both be true. The shrink test then applies when
        /// any side overflows, and the expand test when both sides are smaller.
        /// </summary>
        public AutoPageScaling(ScaleTo scaleTo, [MarshalAs(UnmanagedType.U1)] bool shrinkIfNeeded, [MarshalAs(UnmanagedType.U1)] bool expandIfNeeded)
        {
            this.scaleTo = scaleTo;
            this.autoShrink = shrinkIfNeeded;
            this.autoExpand = expandIfNeeded;
        }
        
        
        /// <summary>
        /// Defaults: shrink oversized pages and never enlarge small ones.
        /// </summary>
        public AutoPageScaling(ScaleTo scaleTo)
        {
            this.autoExpand = false;
            this.autoShrink = true;
            this.scaleTo = scaleTo;
        }
        
        /// <summary>
        /// Same defaults, aimed at ScaleTo.PagePrintableArea. Any ScaleTo other than PrintableArea
        /// takes the whole-paper path in PrintNormal and PrintRotated.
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
        /// <summary>
        /// ScaleTo is read on every print call, and no check restricts its value.
        /// </summary>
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
        /// Uses the same orientation choice as ActualSizePageScaling.Print. The page's point size
        /// is passed on unchanged, so the helpers do the pixel conversion and any swap of
        /// dimensions.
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
                    // Portrait on paper no taller than it is wide, square paper included, turns
                    // the page.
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
        /// Pixel size at 100%: a 612x792 page at 600 dpi is 5100x6600. Shrink applies if either
        /// side is larger than the target area. Expand applies only if both sides are strictly
        /// smaller, so a page that exactly matches one side stays at actual size.
        /// </summary>
        internal unsafe void PrintNormal(PrintJobPage printJobPage, int paperWidth, int paperHeight, double pageWidth, double pageHeight)
        {
            int width = (int)(NativeMethods.GetDeviceCaps(printJobPage.Hdc, 88) * pageWidth / 72.0);
            int height = (int)(NativeMethods.GetDeviceCaps(printJobPage.Hdc, 90) * pageHeight / 72.0);
            // PrintableArea compares against the printable width and height read from the device;
            // any other value uses the full paper size as the target.
            if (this.scaleTo == ScaleTo.PrintableArea)
            {
                int printableWidth = NativeMethods.GetDeviceCaps(printJobPage.Hdc, 8);
                int printableHeight = NativeMethods.GetDeviceCaps(printJobPage.Hdc, 10);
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
                // Example on 5100x6600 paper: a 612x1008 pt page at 600 dpi is 5100x8400. The
                // height overflows, so with AutoShrink the page is fitted; without it the page is
                // placed at actual size and reaches past the paper's lower edge.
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
        /// Page height becomes the pixel width and page width the height, so the fit tests compare
        /// the turned page with the unturned area. The rotation argument (1 from Print) is passed
        /// through to the chosen placement method.
        /// </summary>
        internal unsafe void PrintRotated(int rotation, PrintJobPage printJobPage, int paperWidth, int paperHeight, double pageWidth, double pageHeight)
        {
            int dpiX = NativeMethods.GetDeviceCaps(printJobPage.Hdc, 88);
            int width = (int)(dpiX * pageHeight / 72.0);
            int height = (int)(NativeMethods.GetDeviceCaps(printJobPage.Hdc, 90) * pageWidth / 72.0);
            if (this.scaleTo == ScaleTo.PrintableArea)
            {
                int printableWidth = NativeMethods.GetDeviceCaps(printJobPage.Hdc, 8);
                int printableHeight = NativeMethods.GetDeviceCaps(printJobPage.Hdc, 10);
                // The turned sizes are what get tested. A 792x612 page turned at 600 dpi is
                // 5100x6600, which exactly matches 5100x6600 paper, so neither shrink nor expand
                // applies.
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
        /// Places the page unscaled. Subtracting offsetX and offsetY turns paper-relative positions
        /// into the printable-area coordinates that RenderPage takes. Example: Right with paper
        /// 5100, offset 100 and page 4800 gives x = 5100-100-4800 = 200.
        /// </summary>
        private unsafe void PrintActualOnPage(int rotation, PrintJobPage printJobPage, int areaWidth, int areaHeight, int width, int height)
        {
            int offsetX = NativeMethods.GetDeviceCaps(printJobPage.Hdc, 112);
            int offsetY = NativeMethods.GetDeviceCaps(printJobPage.Hdc, 113);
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
                    // Center goes negative when the page is wider than the area, so the overflow
                    // is split evenly between both sides.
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
                flags = Pdfium.FPDF_ANNOT;
            }
            // A Rotated orientation adds a half turn: 0 becomes 2 and 1 becomes 3.
            if (printJobPage.InheritedOrientation.Rotated)
            {
                rotation = (rotation + 2) % 4;
            }
            InputPdf.RenderPage(printJobPage.Hdc, printJobPage.InputPdfPage.FpdfPage, x, y, width, height, rotation, flags);
        }
        
        
        /// <summary>
        /// Area sizes here are the printable width and height. Positions need no offset because
        /// RenderPage already measures from the printable area's corner, so Left and Top give 0.
        /// </summary>
        private unsafe void PrintActualOnPrintableArea(int rotation, PrintJobPage printJobPage, int areaWidth, int areaHeight, int width, int height)
        {
            int x;
            HorizontalAlign inheritedHorizontalAlign = printJobPage.InheritedHorizontalAlign;
            if (inheritedHorizontalAlign != HorizontalAlign.Left)
            {
                if (inheritedHorizontalAlign != HorizontalAlign.Center)
                {
                    // Right and Bottom put the page flush with the printable area's far edge; a
                    // page larger than the area gets a negative coordinate.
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
                flags = Pdfium.FPDF_ANNOT;
            }
            if (printJobPage.InheritedOrientation.Rotated)
            {
                rotation = (rotation + 2) % 4;
            }
            InputPdf.RenderPage(printJobPage.Hdc, printJobPage.InputPdfPage.FpdfPage, x, y, width, height, rotation, flags);
        }
        
        
        /// <summary>
        /// The scale is uniform: the smaller of areaWidth/width and areaHeight/height, so the whole
        /// page fits and keeps its aspect ratio. Example: a 6000x8000 page on 5100x6600 paper gives
        /// 0.85 and 0.825, so the scale is 0.825 and the result 4950x6600. Centred, x =
        /// (5100-4950)/2 - offsetX = 75 - offsetX. The same formula enlarges the page when both
        /// ratios exceed 1.
        /// </summary>
        private unsafe void PrintFittedOnPage(int rotation, PrintJobPage printJobPage, int areaWidth, int areaHeight, int width, int height)
        {
            float sourceWidth = (float)width;
            float scaleX = (float)((double)(float)areaWidth / (double)sourceWidth);
            float sourceHeight = (float)height;
            float scaleY = (float)((double)(float)areaHeight / (double)sourceHeight);
            float scale = scaleX;
            if (scaleY < scaleX)
            {
                scale = scaleY;
            }
            // Truncating to whole pixels may leave the scaled size a pixel short of the area.
            int scaledWidth = (int)((double)sourceWidth * (double)scale);
            int scaledHeight = (int)((double)sourceHeight * (double)scale);
            int offsetX = NativeMethods.GetDeviceCaps(printJobPage.Hdc, 112);
            int offsetY = NativeMethods.GetDeviceCaps(printJobPage.Hdc, 113);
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
                flags = Pdfium.FPDF_ANNOT;
            }
            if (printJobPage.InheritedOrientation.Rotated)
            {
                rotation = (rotation + 2) % 4;
            }
            InputPdf.RenderPage(printJobPage.Hdc, printJobPage.InputPdfPage.FpdfPage, x, y, scaledWidth, scaledHeight, rotation, flags);
        }
        
        
        /// <summary>
        /// Uses the same fit as PrintFittedOnPage, but within the printable area and without
        /// offsets, so Left and Top place the page at the printable corner.
        /// </summary>
        private unsafe void PrintFittedOnPrintableArea(int rotation, PrintJobPage printJobPage, int areaWidth, int areaHeight, int width, int height)
        {
            float sourceWidth = (float)width;
            float scaleX = (float)((double)(float)areaWidth / (double)sourceWidth);
            float sourceHeight = (float)height;
            float scaleY = (float)((double)(float)areaHeight / (double)sourceHeight);
            float scale = scaleX;
            if (scaleY < scaleX)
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
                flags = Pdfium.FPDF_ANNOT;
            }
            if (printJobPage.InheritedOrientation.Rotated)
            {
                // Adds the half turn for Rotated, as in the other placement methods.
                rotation = (rotation + 2) % 4;
            }
            InputPdf.RenderPage(printJobPage.Hdc, printJobPage.InputPdfPage.FpdfPage, x, y, scaledWidth, scaledHeight, rotation, flags);
        }

        /// <summary>
        /// When true, a page smaller than the target on both sides is scaled up to fit.
        /// </summary>
        private bool autoExpand;
        /// <summary>
        /// When true, a page larger than the target on either side is scaled down to fit.
        /// </summary>
        private bool autoShrink;
        /// <summary>
        /// The target area: PrintableArea means the device's printable area, and any other value
        /// the whole paper.
        /// </summary>
        private ScaleTo scaleTo;
    }
}
