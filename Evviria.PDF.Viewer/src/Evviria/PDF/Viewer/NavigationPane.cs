/*
 * The pane the navigation panel shows; None shrinks the panel to its icons.
 */
namespace Evviria.PDF.Viewer
{
	public enum NavigationPane
	{
		None,
		Bookmark,
		PageThumbnail
	}
}
