/*
 * Runs on page load: it finds a PDFs folder by walking up from the application base directory and
 * rasterizes DocumentA.pdf into an indexed PNG limited to eight fixed colors with Floyd-Steinberg
 * dithering. The PNG is written at a fixed 595 by 841 size under the application's Output folder,
 * and the page's image control is pointed at that file. GetPDFPath must succeed first, because it
 * throws when no ancestor folder holds PDFs.
 */
using System;
using System.Drawing;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using Evviria.PDF.Rasterizer;

namespace PngImage_Example
{
    public class PngImageWithUserPalette : System.Web.UI.Page
    {
        protected System.Web.UI.HtmlControls.HtmlForm form1;
        protected System.Web.UI.WebControls.Image RasterizerOutput;

        protected void Page_Load(object sender, EventArgs e)
        {
            string dataPath = GetPDFPath();

            //Load the pdf using filepath
            PdfRasterizer rasterizer = new PdfRasterizer(System.IO.Path.Combine(dataPath, "DocumentA.pdf"));

            //Create the user defined palette
            Color[] colors = new Color[]
            {
                Color.FromArgb(255, 0, 0, 0),
                Color.FromArgb(255, 255, 255, 255),
                Color.FromArgb(255, 255, 0, 0),
                Color.FromArgb(255, 0, 255, 0),
                Color.FromArgb(255, 0, 0, 255),
                Color.FromArgb(255, 255, 255, 0),
                Color.FromArgb(255, 0, 255, 255),
                Color.FromArgb(255, 255, 0, 255)
            };

            // Eight opaque entries: black, white, red, green, blue, yellow, cyan and magenta.
            UserPalette userPalette = new UserPalette(colors);

            //Create PNG Image format with user defined palette and default dithering algorithm
            PngIndexedColorFormat format = new PngIndexedColorFormat(userPalette, 100, DitheringAlgorithm.FloydSteinberg);

            //Set the user defined palette
            format.ColorPalette = userPalette;

            PngImageFormat pngImageFormat = new PngImageFormat(format);

            //Create an A4 size image
            FixedImageSize size = new FixedImageSize(595f, 841f);
            rasterizer.Draw(AppDomain.CurrentDomain.BaseDirectory + "\\Output\\PngImageWithUserPalette.png", pngImageFormat, size);

            RasterizerOutput.ImageUrl = "Output\\PngImageWithUserPalette.png";
        }

        // Searches the application folder and its parent folders for a "PDFs" folder.
        private static string GetPDFPath()
        {
            string dataPath = AppDomain.CurrentDomain.BaseDirectory;
            // Strips a trailing separator so GetDirectoryName moves up a level. For example,
            // "C:\App\" would only yield "C:\App", while "C:\App" yields "C:\".
            if (dataPath.EndsWith("" + System.IO.Path.DirectorySeparatorChar))
                dataPath = System.IO.Path.GetDirectoryName(dataPath);
            // Each pass climbs one level. Past the root, GetDirectoryName returns null,
            // Directory.Exists(null) is false, and the loop ends.
            while (System.IO.Directory.Exists(dataPath) && !System.IO.Directory.Exists(System.IO.Path.Combine(dataPath, "PDFs")))
                dataPath = System.IO.Path.GetDirectoryName(dataPath);
            // A null here means the search passed the root without finding PDFs.
            if ((dataPath == null) || !System.IO.Directory.Exists(System.IO.Path.Combine(dataPath, "PDFs")))
            {
                throw new Exception("File path for pdf files could not be found.");
            }
            return dataPath + "\\PDFs";
        }
    }
}
