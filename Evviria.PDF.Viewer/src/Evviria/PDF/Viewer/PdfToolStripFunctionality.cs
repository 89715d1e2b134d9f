namespace Evviria.PDF.Viewer
{
	public enum PdfToolStripFunctionality
	{
		Print = 0,
		FirstPage = 1,
		PreviousPage = 2,
		NextPage = 3,
		LastPage = 4,
		/// <summary>
		/// NextView is listed after PreviousView but keeps value 6, and PreviousView keeps 5. The
		/// numbers are fixed explicitly, so moving lines does not change them; changing a number
		/// does.
		/// </summary>
		NextView = 6,
		PreviousView = 5,
		Pan = 7,
		TextSelection = 8,
		ZoomIn = 9,
		ZoomOut = 10,
		MarqueeZoom = 11,
		SinglePage = 12,
		SinglePageContinuous = 13,
		TwoPage = 14,
		TwoPageContinuous = 15,
		RotateClockwise = 16,
		RotateCounterClockwise = 17,
		Find = 18
	}
}
