namespace Evviria.PDF.Rasterizer
{
	/// <summary>
	/// The Windows system palette: its 20 static colours (the first ten and last ten entries of
	/// the default 256-entry system palette).
	/// </summary>
	public class WindowsPalette : Palette
	{
		private static readonly Rgb[] colors =
		{
			new Rgb(0, 0, 0), new Rgb(128, 0, 0), new Rgb(0, 128, 0), new Rgb(128, 128, 0),
			new Rgb(0, 0, 128), new Rgb(128, 0, 128), new Rgb(0, 128, 128), new Rgb(192, 192, 192),
			new Rgb(192, 220, 192), new Rgb(166, 202, 240),
			new Rgb(255, 251, 240), new Rgb(160, 160, 164), new Rgb(128, 128, 128), new Rgb(255, 0, 0),
			new Rgb(0, 255, 0), new Rgb(255, 255, 0), new Rgb(0, 0, 255), new Rgb(255, 0, 255),
			new Rgb(0, 255, 255), new Rgb(255, 255, 255)
		};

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
