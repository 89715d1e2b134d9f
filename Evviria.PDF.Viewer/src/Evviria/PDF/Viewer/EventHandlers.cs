/*
 * Delegate types for the viewer's events, each taking the sending object and its own EventArgs
 * subclass, so a handler gets typed event data without casting. PdfViewer declares
 * ExceptionOccurred, DialogShowing and DocumentPrinting with three of these. Handlers run
 * synchronously on the thread that raises the event, before the raising method goes on.
 */
namespace Evviria.PDF.Viewer
{
	public delegate void CursorModeChangedEventHandler(object sender, CursorModeChangedEventArgs e);
	public delegate void DialogShowingEventHandler(object sender, DialogShowingEventArgs e);
	public delegate void DocumentDisplayedEventHandler(object sender, DocumentDisplayedEventArgs e);
	public delegate void DocumentDisplayingEventHandler(object sender, DocumentDisplayingEventArgs e);
	public delegate void DocumentPrintedEventHandler(object sender, DocumentPrintedEventArgs e);
	/// <summary>
	/// Handlers can stop printing by setting CancelPrinting on the event data.
	/// </summary>
	public delegate void DocumentPrintingEventHandler(object sender, DocumentPrintingEventArgs e);
	/// <summary>
	/// The viewer, its find dialog and the navigation panel pass caught exceptions to this event
	/// instead of throwing them.
	/// </summary>
	public delegate void ExceptionOccurredEventHandler(object sender, ExceptionOccurredEventArgs e);
	public delegate void FileOpenDialogShowingEventHandler(object sender, FileOpenDialogShowingEventArgs e);
	public delegate void FileOpenFailedEventHandler(object sender, FileOpenFailedEventArgs e);
	public delegate void FileOpenedEventHandler(object sender, FileOpenedEventArgs e);
	public delegate void FileOpeningEventHandler(object sender, FileOpeningEventArgs e);
	public delegate void LinkClickEventHandler(object sender, LinkClickedEventArgs e);
	public delegate void PagePrintingEventHandler(object sender, PagePrintingEventArgs e);
	public delegate void PasswordRequiredEventHandler(object sender, PasswordRequiredEventArgs e);
	public delegate void PdfViewerMouseEventHandler(object sender, PdfViewerMouseEventArgs e);
	public delegate void SearchDialogShowingEventHandler(object sender, SearchDialogShowingEventArgs e);
	public delegate void SearchProgressingEventHandler(object sender, SearchProgressingEventArgs e);
	public delegate void SearchedEventHandler(object sender, SearchedEventArgs e);
	public delegate void TextSelectedEventHandler(object sender, TextSelectedEventArgs e);
	public delegate void TextSelectingEventHandler(object sender, TextSelectingEventArgs e);
	public delegate void ViewChangedEventHandler(object sender, ViewChangedEventArgs e);
}
