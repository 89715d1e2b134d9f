namespace Evviria.PDF.Viewer
{
	/// <summary>
	/// Values are implicit from position, so PdfPoints is 4. Reordering members changes their
	/// numbers.
	/// </summary>
	public enum Units
	{
		Picas,
		Centimeters,
		Millimeters,
		Inches,
		PdfPoints
	}
}
