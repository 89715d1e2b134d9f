using System;

using Evviria.PDF.Rasterizer;


namespace PngImage_Example
{
    /// <summary>
    /// Renders the first page of DocumentA.pdf to a 595 by 841 PNG on every load and shows it in
    /// RasterizerOutput.
    /// </summary>
    public class PngRgbImageExample : System.Web.UI.Page
    {
        protected System.Web.UI.HtmlControls.HtmlForm form1;

        protected System.Web.UI.WebControls.Image RasterizerOutput;

        /// <summary>
        /// Page load event
        /// </summary>
        /// <param name="sender"> sender</param>
        /// <param name="e">EventArgs</param>
        protected void Page_Load(object sender, System.EventArgs e)
        {
            string InputPDFPath = GetPDFPath();


            // Instantiate PDF Rasterizer object by input pdf path
            PdfRasterizer objPdfRasterzier = new PdfRasterizer(System.IO.Path.Combine(InputPDFPath, "DocumentA.pdf"));

            // Specify rasterized image size
            FixedImageSize ImageSize = new FixedImageSize(595, 841);

            // Specify PNG RGB Image Format
            PngImageFormat imageFormat = new PngImageFormat(PngColorFormat.Rgb);

            // Rasterize the pdf to PNG file in rgb color format 
            objPdfRasterzier.Draw((AppDomain.CurrentDomain.BaseDirectory) + @"\Output\PngRgbImage.png", imageFormat, ImageSize);

            // This URL is relative to the page, while the file is written under BaseDirectory, so
            // the two only match when the page sits in the application root.
            RasterizerOutput.ImageUrl = @"Output\PngRgbImage.png";
        }

        /// <summary>
        /// Find the PDFs directory in the application directory or one of its parents
        /// </summary>
        /// <returns>Path of the PDFs directory</returns>
        private static String GetPDFPath()
        {
            string binDirectory = AppDomain.CurrentDomain.BaseDirectory;

            // Remove the last character if it is separator character
            if (binDirectory.EndsWith(new string(System.IO.Path.DirectorySeparatorChar, 1)))
            {
                // GetDirectoryName on a path ending in a separator returns that same folder, so
                // dropping the separator first lets each later call step up one level.
                binDirectory = System.IO.Path.GetDirectoryName(binDirectory);
            }

            // Select a directory as parent directory
            while (System.IO.Directory.Exists(binDirectory) &&
                !System.IO.Directory.Exists(System.IO.Path.Combine(binDirectory, "PDFs")))
            {
                // At a filesystem root GetDirectoryName returns null and Directory.Exists(null) is
                // false, so the loop ends there instead of running forever.
                binDirectory = System.IO.Path.GetDirectoryName(binDirectory);
                    
            }

            // Return the PDFs directory if it was found
            if (binDirectory != null && System.IO.Directory.Exists(System.IO.Path.Combine(binDirectory, "PDFs")))
            {
                return binDirectory + "\\" + "PDFs";
            }
            else
                throw new System.Exception("File path for pdf files could not be found.");
        }
    }
}
