namespace Evviria.PDF.Rasterizer
{
	/// <summary>
	/// How the colour error of a pixel is spread to the pixels not yet drawn.
	/// </summary>
	public enum DitheringAlgorithm
	{
		/// <summary>
		/// Floyd-Steinberg: 7/16 to the right, 3/16 below left, 5/16 below, 1/16 below right.
		/// </summary>
		FloydSteinberg,

		/// <summary>
		/// Simple error diffusion: half to the right, half below.
		/// </summary>
		ErrorDiffusion
	}
}
