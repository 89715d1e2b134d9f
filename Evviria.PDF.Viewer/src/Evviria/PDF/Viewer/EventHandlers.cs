namespace Evviria.PDF.Viewer
{
	public delegate void CursorModeChangedEventHandler(object sender, CursorModeChangedEventArgs e);
	public delegate void DialogShowingEventHandler(object sender, DialogShowingEventArgs e);
	public enum DialogType
	{
		FileOpenDialog,
		PrintDialog
	}
	public delegate void DocumentDisplayedEventHandler(object sender, DocumentDisplayedEventArgs e);
	public delegate void DocumentDisplayingEventHandler(object sender, DocumentDisplayingEventArgs e);
	public delegate void DocumentPrintedEventHandler(object sender, DocumentPrintedEventArgs e);
	public delegate void DocumentPrintingEventHandler(object sender, DocumentPrintingEventArgs e);
	public delegate void ExceptionOccurredEventHandler(object sender, ExceptionOccurredEventArgs e);
	public delegate void FileOpenDialogShowingEventHandler(object sender, FileOpenDialogShowingEventArgs e);
	public delegate void FileOpenFailedEventHandler(object sender, FileOpenFailedEventArgs e);
	public delegate void FileOpenedEventHandler(object sender, FileOpenedEventArgs e);
	public delegate void FileOpeningEventHandler(object sender, FileOpeningEventArgs e);
	public delegate void LinkClickEventHandler(object sender, LinkClickedEventArgs e);
	/// <summary>
	/// These are sequential values (0 to 3), not bit flags. All is 3, which equals CaseSensitive |
	/// WholeWordOnly (1 | 2), so combining the two with | yields All.
	/// </summary>
	public enum MatchOptions
	{
		None,
		CaseSensitive,
		WholeWordOnly,
		All
	}
	public enum NavigationPane
	{
		None,
		Bookmark,
		PageThumbnail
	}
	/// <summary>
	/// Each value times 90 gives the clockwise rotation in degrees. For example,
	/// RotatedCounterClockwise90d is 3, which is 270 degrees clockwise. Keep this order.
	/// </summary>
	public enum Orientation
	{
		Normal,
		RotatedClockwise90d,
		Rotated180d,
		RotatedCounterClockwise90d
	}
	/// <summary>
	/// Values are implicit from declaration order, so inserting or reordering members changes the
	/// numbers of every member after that point.
	/// </summary>
	public enum PageDisplayMode
	{
		SinglePage,
		SinglePageContinuous,
		TwoUp,
		TwoUpContinuous,
		TwoUpWithCoverPage,
		TwoUpContinuousWithCoverPage
	}
	public delegate void PagePrintingEventHandler(object sender, PagePrintingEventArgs e);
	public delegate void PasswordRequiredEventHandler(object sender, PasswordRequiredEventArgs e);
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
	public delegate void PdfViewerMouseEventHandler(object sender, PdfViewerMouseEventArgs e);
	public delegate void SearchDialogShowingEventHandler(object sender, SearchDialogShowingEventArgs e);
	public delegate void SearchProgressingEventHandler(object sender, SearchProgressingEventArgs e);
	public enum SearchStatus
	{
		Completed,
		Progressing,
		Canceled
	}
	public delegate void SearchedEventHandler(object sender, SearchedEventArgs e);
	public delegate void TextSelectedEventHandler(object sender, TextSelectedEventArgs e);
	public delegate void TextSelectingEventHandler(object sender, TextSelectingEventArgs e);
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
	public delegate void ViewChangedEventHandler(object sender, ViewChangedEventArgs e);
	public enum Zoom
	{
		FitPage,
		FitWidth,
		FitHeight,
		ActualSize,
		ZoomPercent
	}
}
