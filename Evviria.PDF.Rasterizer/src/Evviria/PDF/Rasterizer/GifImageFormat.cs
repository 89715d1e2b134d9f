using System.Drawing;
using System.IO;

namespace Evviria.PDF.Rasterizer
{
	/// <summary>
	/// The GIF image file format: a palette of at most 256 colours.
	/// </summary>
	public class GifImageFormat : ImageFormat
	{
		/// <summary>
		/// Creates a GIF format: Floyd-Steinberg at 100 percent into an AutoPalette, anti-aliased.
		/// </summary>
		public GifImageFormat()
		{
			DitheringAlgorithm = DitheringAlgorithm.FloydSteinberg;
			DitheringPercent = 100;
			ColorPalette = new AutoPalette();
			AntiAliasing = true;
		}

		/// <summary>
		/// How the colour error of a pixel is spread.
		/// </summary>
		public DitheringAlgorithm DitheringAlgorithm { get; set; }

		/// <summary>
		/// How much of each pixel's colour error is spread, 0 (nearest colour) to 100.
		/// </summary>
		public int DitheringPercent { get; set; }

		/// <summary>
		/// The palette of the image.
		/// </summary>
		public Palette ColorPalette { get; set; }

		/// <summary>
		/// Whether text, images and paths are rendered smoothed.
		/// </summary>
		public bool AntiAliasing { get; set; }

		internal override int RenderFlags
		{
			get { return AntiAliasing ? base.RenderFlags : base.RenderFlags | Pdfium.FPDF_NO_SMOOTHING; }
		}

		internal override void Write(Bitmap page, Stream stream)
		{
			using (Bitmap image = IndexedImage.Create(page, ColorPalette, DitheringAlgorithm, DitheringPercent))
			{
				image.Save(stream, System.Drawing.Imaging.ImageFormat.Gif);
			}
		}
	}
}
