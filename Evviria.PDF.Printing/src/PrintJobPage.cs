/*
 * Pairs one input PDF page with its print job and works out which options apply when the page is
 * printed. A page uses its own PrintJobPagePrintOptions once they exist; otherwise it falls back
 * to the job's PrintJobPrintOptions for every setting. Print is called by PrintJob.Print in page
 * order while the job holds its printer device context. It reapplies the paper settings when
 * needed and then hands the drawing to the chosen PageScaling.
 */
using System;
using System.Runtime.InteropServices;

namespace Evviria.PDF.Printing
{
    public class PrintJobPage
    {
        public InputPdfPage InputPdfPage
        {
            get
            {
                return this.inputPdfPage;
            }
        }
        public PrintJobPagePrintOptions PrintOptions
        {
            get
            {
                // Merely reading this getter creates the page's own options. From then on every
                // Inherited property and Print use them instead of the job's options.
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
        
        
        /// <summary>
        /// The job's device context; PrintJob.Print sets it back to IntPtr.Zero in its finally
        /// block, so it holds a device only while the job is printing.
        /// </summary>
        internal unsafe IntPtr Hdc
        {
            get
            {
                return this.printJob.PrinterHdc;
            }
        }
        
        
        internal VerticalAlign InheritedVerticalAlign
        {
            get
            {
                // The choice is all-or-nothing: once the page has its own options, each setting
                // comes from them, with no per-setting fallback to the job.
                if (this.printOptions != null)
                {
                    return this.printOptions.VerticalAlign;
                }
                return this.printJob.PrintOptions.VerticalAlign;
            }
        }
        
        
        internal HorizontalAlign InheritedHorizontalAlign
        {
            get
            {
                if (this.printOptions != null)
                {
                    return this.printOptions.HorizontalAlign;
                }
                return this.printJob.PrintOptions.HorizontalAlign;
            }
        }
        
        
        internal PageOrientation InheritedOrientation
        {
            get
            {
                if (this.printOptions != null)
                {
                    return this.printOptions.Orientation;
                }
                return this.printJob.PrintOptions.Orientation;
            }
        }

        internal bool InheritedPrintAnnotations
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                if (this.printOptions != null)
                {
                    return this.printOptions.PrintAnnotations;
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
        /// the device, then brackets the scaling's drawing between NativeMethods.StartPage
        /// and NativeMethods.EndPage on the printer device context.
        /// </summary>
        internal unsafe void Print()
        {
            // Paper size, source and scaling follow the same all-or-nothing choice as the
            // Inherited properties.
            PaperSize paperSize;
            if (this.printOptions != null)
            {
                paperSize = this.printOptions.PaperSize;
            }
            else
            {
                paperSize = this.printJob.PrintOptions.PaperSize;
            }
            PaperSource paperSource;
            if (this.printOptions != null)
            {
                paperSource = this.printOptions.PaperSource;
            }
            else
            {
                paperSource = this.printJob.PrintOptions.PaperSource;
            }
            PageScaling scaling;
            if (this.printOptions != null)
            {
                scaling = this.printOptions.Scaling;
            }
            else
            {
                scaling = this.printJob.PrintOptions.Scaling;
            }
            // The device mode is rewritten and reapplied only when either setting reports through
            // DiffersFrom that it differs. Otherwise the device keeps its current setup. Both values are
            // written even if only one differs.
            if (paperSize.DiffersFrom(this.printJob.PrintOptions.DevMode) || paperSource.DiffersFrom(this.printJob.PrintOptions.DevMode))
            {
                // The DEVMODE belongs to the job, so a page's paper stays in it for the pages that
                // follow. For example, if page 1 has its own paper and page 2 uses the job's, page
                // 2 differs again and the device is reset back.
                paperSize.ApplyTo(this.printJob.PrintOptions.DevMode);
                paperSource.ApplyTo(this.printJob.PrintOptions.DevMode);
                NativeMethods.ResetDC(this.printJob.PrinterHdc, this.printJob.PrintOptions.DevMode);
            }
            // If scaling.Print throws, EndPage is skipped and the exception goes up to
            // PrintJob.Print, which raises Failed and deletes the device context.
            NativeMethods.StartPage(this.printJob.PrinterHdc);
            scaling.Print(this);
            NativeMethods.EndPage(this.printJob.PrinterHdc);
        }

        
        private PrintJob printJob;
        private InputPdfPage inputPdfPage;
        /// <summary>
        /// Null until PrintOptions is first read; null means the page follows the job's options.
        /// </summary>
        private PrintJobPagePrintOptions printOptions = null;
    }
}
