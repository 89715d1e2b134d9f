using System.Drawing;

namespace Evviria.PDF.Rasterizer
{
	/// <summary>
	/// A palette of the caller's own colours (at most 256; alpha is ignored).
	/// </summary>
	public class UserPalette : Palette
	{
		private Rgb[] colors;

		/// <summary>
		/// Creates a palette of the given colours.
		/// </summary>
		public UserPalette(Color[] colors)
		{
			this.colors = new Rgb[colors.Length];
			for (int i = 0; i < colors.Length; i++)
			{
				this.colors[i] = new Rgb(colors[i].R, colors[i].G, colors[i].B);
			}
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
