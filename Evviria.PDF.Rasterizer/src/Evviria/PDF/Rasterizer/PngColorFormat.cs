namespace Evviria.PDF.Rasterizer
{
	/// <summary>
	/// Colour formats of a PNG image that need no palette.
	/// </summary>
	public enum PngColorFormat
	{
		/// <summary>
		/// 24-bit RGB.
		/// </summary>
		Rgb
	}
}
