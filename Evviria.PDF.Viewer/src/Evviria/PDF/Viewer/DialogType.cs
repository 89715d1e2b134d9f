/*
 * Which dialog a DialogShowing event announces: open-file or print.
 */
namespace Evviria.PDF.Viewer
{
	public enum DialogType
	{
		FileOpenDialog,
		PrintDialog
	}
}
