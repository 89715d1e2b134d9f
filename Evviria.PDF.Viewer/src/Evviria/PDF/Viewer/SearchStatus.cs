/*
 * The states a search can be in: finished, still running, or stopped.
 */
namespace Evviria.PDF.Viewer
{
	public enum SearchStatus
	{
		Completed,
		Progressing,
		Canceled
	}
}
