/*
 * Zoom modes: fitting page, width or height, actual size, or a percent.
 */
namespace Evviria.PDF.Viewer
{
	public enum Zoom
	{
		FitPage,
		FitWidth,
		FitHeight,
		ActualSize,
		ZoomPercent
	}
}
