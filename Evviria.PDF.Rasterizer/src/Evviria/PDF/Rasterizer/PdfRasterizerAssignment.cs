namespace Evviria.PDF.Rasterizer
{
	/// <summary>
	/// When a palette's colours are assigned.
	/// </summary>
	internal enum PdfRasterizerAssignment
	{
		/// <summary>
		/// The colours are fixed before rendering.
		/// </summary>
		Fixed,

		/// <summary>
		/// The colours are assigned from the rendered page.
		/// </summary>
		Assigned
	}
}
