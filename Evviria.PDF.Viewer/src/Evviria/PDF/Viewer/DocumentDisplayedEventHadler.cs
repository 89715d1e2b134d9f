namespace Evviria.PDF.Viewer
{

    /// <summary>
    /// Represents the method that handles the <see cref="E:Evviria.PDF.Viewer.PDFViewCtrl.DocumentDisplayed"/> event raised when document finished displaying.
    /// </summary>
    public delegate void DocumentDisplayedEventHadler(object sender, DocumentDisplayedEventArgs e);

}
