namespace Evviria.PDF.Rasterizer
{
	/// <summary>
	/// The indexed colour format of a PNG image: a palette and how pixels are dithered into it.
	/// </summary>
	public class PngIndexedColorFormat
	{
		internal DitheringAlgorithm ditheringAlgorithm;
		internal int ditheringPercent;

		/// <summary>
		/// Creates an indexed colour format.
		/// </summary>
		/// <param name="palette">The palette of the image.</param>
		/// <param name="ditheringPercent">How much of each pixel's colour error is spread, 0 to 100.</param>
		/// <param name="ditheringAlgorithm">How the error is spread.</param>
		public PngIndexedColorFormat(Palette palette, int ditheringPercent, DitheringAlgorithm ditheringAlgorithm)
		{
			ColorPalette = palette;
			this.ditheringPercent = ditheringPercent;
			this.ditheringAlgorithm = ditheringAlgorithm;
		}

		/// <summary>
		/// The palette of the image.
		/// </summary>
		public Palette ColorPalette { get; set; }
	}
}
