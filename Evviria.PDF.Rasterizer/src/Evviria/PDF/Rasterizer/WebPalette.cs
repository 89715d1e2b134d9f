namespace Evviria.PDF.Rasterizer
{
	/// <summary>
	/// The 216 web-safe colours: each of red, green and blue is 0, 51, 102, 153, 204 or 255.
	/// </summary>
	public class WebPalette : Palette
	{
		private static readonly Rgb[] colors = CreateColors();

		private static Rgb[] CreateColors()
		{
			Rgb[] result = new Rgb[216];
			for (int i = 0; i < 216; i++)
			{
				result[i] = new Rgb((byte)(i / 36 * 51), (byte)(i / 6 % 6 * 51), (byte)(i % 6 * 51));
			}
			return result;
		}

		internal override PdfRasterizerAssignment Assignment
		{
			get { return PdfRasterizerAssignment.Fixed; }
		}

		internal override PaletteBuilder CreateBuilder()
		{
			return new NearestColorPaletteBuilder(colors);
		}
	}
}
