namespace Evviria.PDF.Viewer
{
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
}
