using System.Drawing;
using System.Drawing.Imaging;
using System.IO;

namespace Evviria.PDF.Rasterizer
{
	/// <summary>
	/// The PNG image file format, in RGB or with a palette.
	/// </summary>
	public class PngImageFormat : ImageFormat
	{
		/// <summary>
		/// Null for an RGB image.
		/// </summary>
		private PngIndexedColorFormat indexedFormat;

		/// <summary>
		/// Creates a PNG format without a palette.
		/// </summary>
		public PngImageFormat(PngColorFormat colorFormat)
		{
		}

		/// <summary>
		/// Creates a PNG format with a palette.
		/// </summary>
		public PngImageFormat(PngIndexedColorFormat indexedColorFormat)
		{
			indexedFormat = indexedColorFormat;
		}

		internal override void Write(Bitmap page, Stream stream)
		{
			if (indexedFormat != null)
			{
				using (Bitmap image = IndexedImage.Create(page, indexedFormat.ColorPalette, indexedFormat.ditheringAlgorithm, indexedFormat.ditheringPercent))
				{
					image.Save(stream, System.Drawing.Imaging.ImageFormat.Png);
				}
				return;
			}
			using (Bitmap image = new Bitmap(page.Width, page.Height, PixelFormat.Format24bppRgb))
			{
				using (Graphics graphics = Graphics.FromImage(image))
				{
					graphics.DrawImageUnscaled(page, 0, 0);
				}
				image.Save(stream, System.Drawing.Imaging.ImageFormat.Png);
			}
		}
	}
}
