namespace Evviria.PDF.Viewer
{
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
}
