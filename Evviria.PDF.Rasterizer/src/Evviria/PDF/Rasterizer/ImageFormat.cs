using System.Drawing;
using System.IO;

namespace Evviria.PDF.Rasterizer
{
	/// <summary>
	/// Abstract base class for the image file formats PdfRasterizer writes.
	/// </summary>
	public abstract class ImageFormat
	{
		/// <summary>
		/// The FPDF_RenderPageBitmap flags the page is rendered with.
		/// </summary>
		internal virtual int RenderFlags
		{
			get { return Pdfium.FPDF_ANNOT; }
		}

		/// <summary>
		/// Encodes the rendered page into the stream.
		/// </summary>
		internal abstract void Write(Bitmap page, Stream stream);
	}
}
