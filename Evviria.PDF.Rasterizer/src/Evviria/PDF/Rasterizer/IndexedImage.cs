using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.Runtime.InteropServices;

namespace Evviria.PDF.Rasterizer
{
	/// <summary>
	/// Turns a rendered page into an 8-bit indexed image that carries the palette.
	/// </summary>
	internal static class IndexedImage
	{
		/// <summary>
		/// Triples of column offset, row offset and weight in sixteenths, per DitheringAlgorithm.
		/// </summary>
		private static readonly int[][] kernels =
		{
			new int[] { 1, 0, 7, -1, 1, 3, 0, 1, 5, 1, 1, 1 },
			new int[] { 1, 0, 8, 0, 1, 8 }
		};

		internal static Bitmap Create(Bitmap page, Palette palette, DitheringAlgorithm algorithm, int ditheringPercent)
		{
			int width = page.Width;
			int height = page.Height;
			Rectangle rectangle = new Rectangle(0, 0, width, height);
			byte[] bgra = new byte[width * height * 4];
			BitmapData data = page.LockBits(rectangle, ImageLockMode.ReadOnly, PixelFormat.Format32bppArgb);
			Marshal.Copy(data.Scan0, bgra, 0, bgra.Length);
			page.UnlockBits(data);

			PaletteBuilder builder = palette.CreateBuilder();
			if (palette.Assignment == PdfRasterizerAssignment.Assigned)
			{
				for (int i = 0; i < bgra.Length; i += 4)
				{
					builder.AddColor(bgra[i + 2], bgra[i + 1], bgra[i]);
				}
			}
			builder.Build();
			Rgb[] colors = builder.Colors;

			// Error carried to each pixel, in the same B, G, R, A slots as bgra.
			float[] error = new float[bgra.Length];
			float scale = ditheringPercent / 1600f;
			int[] kernel = kernels[(int)algorithm];
			byte[] indices = new byte[width * height];
			for (int y = 0; y < height; y++)
			{
				for (int x = 0; x < width; x++)
				{
					int p = (y * width + x) * 4;
					int b = Clamp(bgra[p] + error[p]);
					int g = Clamp(bgra[p + 1] + error[p + 1]);
					int r = Clamp(bgra[p + 2] + error[p + 2]);
					int index = builder.GetColorIndex((byte)r, (byte)g, (byte)b);
					indices[p / 4] = (byte)index;
					Color color = colors[index].ToColor();
					for (int k = 0; k < kernel.Length; k += 3)
					{
						int nx = x + kernel[k];
						int ny = y + kernel[k + 1];
						if (nx >= 0 && nx < width && ny < height)
						{
							int q = (ny * width + nx) * 4;
							float weight = kernel[k + 2] * scale;
							error[q] += (b - color.B) * weight;
							error[q + 1] += (g - color.G) * weight;
							error[q + 2] += (r - color.R) * weight;
						}
					}
				}
			}

			Bitmap image = new Bitmap(width, height, PixelFormat.Format8bppIndexed);
			ColorPalette entries = image.Palette;
			// The 8-bit palette has 256 entries: those past the palette's repeat its first colour.
			for (int i = 0; i < entries.Entries.Length; i++)
			{
				entries.Entries[i] = colors[i < colors.Length ? i : 0].ToColor();
			}
			image.Palette = entries;
			data = image.LockBits(rectangle, ImageLockMode.WriteOnly, PixelFormat.Format8bppIndexed);
			for (int y = 0; y < height; y++)
			{
				Marshal.Copy(indices, y * width, data.Scan0 + y * data.Stride, width);
			}
			image.UnlockBits(data);
			return image;
		}

		private static int Clamp(float value)
		{
			return value < 0 ? 0 : value > 255 ? 255 : (int)(value + 0.5f);
		}
	}
}
