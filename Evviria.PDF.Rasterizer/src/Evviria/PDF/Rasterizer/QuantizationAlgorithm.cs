namespace Evviria.PDF.Rasterizer
{
	/// <summary>
	/// How an <see cref="AutoPalette">AutoPalette</see> is built from the page's colours.
	/// </summary>
	public enum QuantizationAlgorithm
	{
		/// <summary>
		/// Median cut: splits the colour box with the widest channel at its median pixel.
		/// </summary>
		MedianCut
	}
}
