/*
 * Renders DocumentA.pdf as a dithered web-palette GIF of fixed size when the page loads, writes it
 * under the application's Output folder, and points the page's RasterizerOutput image at it.
 * GetPDFPath finds the nearest ancestor folder holding a PDFs subfolder.
 */
using System;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;

using Evviria.PDF.Rasterizer;

namespace GifImage_Example
{
    public partial class GifWithWebPaletteExample : System.Web.UI.Page
    {
        protected void Page_Load(object sender, EventArgs e)
        {
            // Load the document
            string PDFPath = GetPDFPath();
            PdfRasterizer pdfReader = new PdfRasterizer(System.IO.Path.Combine(PDFPath, "DocumentA.pdf"));

            // Set rasterize rendering options
            GifImageFormat GIFImageFormat = new GifImageFormat();
            // Floyd-Steinberg at full strength spreads each pixel's colour error to its
            // neighbours, which softens banding from the limited web palette.
            GIFImageFormat.DitheringAlgorithm = DitheringAlgorithm.FloydSteinberg;
            GIFImageFormat.DitheringPercent = 100;
            GIFImageFormat.ColorPalette = Palette.WebPalette;
            GIFImageFormat.AntiAliasing = true;

            FixedImageSize imageSize = new FixedImageSize(595, 841);

            // Rasterize current page into gif file
            pdfReader.Draw(AppDomain.CurrentDomain.BaseDirectory + @"\Output\GifWithWebPalette.Gif", GIFImageFormat, imageSize);
            // This relative URL must match the file path written by Draw above.
            RasterizerOutput.ImageUrl = @"Output\GifWithWebPalette.Gif";
        }

        static private string GetPDFPath()
        {
            // Get path of /PDFs floder
            string exampleDirectory = AppDomain.CurrentDomain.BaseDirectory;
            // Dropping a trailing separator makes each GetDirectoryName call below go up one real
            // level instead of only removing the separator.
            if (exampleDirectory.EndsWith(new String(System.IO.Path.DirectorySeparatorChar, 1)))
                exampleDirectory = System.IO.Path.GetDirectoryName(exampleDirectory);

            // At the root GetDirectoryName returns null, and the loop then stops because
            // Directory.Exists(null) is false.
            while (System.IO.Directory.Exists(exampleDirectory) && !System.IO.Directory.Exists(System.IO.Path.Combine(exampleDirectory, "PDFs")))
                exampleDirectory = System.IO.Path.GetDirectoryName(exampleDirectory);

            // A null result means the root was reached without finding PDFs.
            if (exampleDirectory == null || !System.IO.Directory.Exists(System.IO.Path.Combine(exampleDirectory, "PDFs")))
                throw new Exception("File path for pdf files could not be found.");

            return exampleDirectory + @"\PDFs";
        }
    }
}
