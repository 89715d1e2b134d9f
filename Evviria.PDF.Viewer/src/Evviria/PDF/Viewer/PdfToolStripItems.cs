/*
 * Names of the tool strip's items, for looking an item up by its Name in a ToolStrip's Items
 * collection. The values are const, so C# copies them into each assembly that uses them, and a
 * changed string reaches those assemblies only when they are rebuilt.
 */
namespace Evviria.PDF.Viewer
{
    /// <summary>
    /// The names of the PdfToolStrip's items, to find them in its ToolStrip's Items.
    /// </summary>
    public static class PdfToolStripItems
    {
        public const string OpenFile = "OpenFileButton";
        public const string PrintButton = "PrintButton";
        public const string FirstPage = "FirstPageButton";
        public const string PreviousPage = "PreviousPageButton";
        public const string NextPage = "NextPageButton";
        public const string LastPage = "LastPageButton";
        /// <summary>
        /// Not every name is a button: this one, TotalPages, ZoomValueTextBox and ZoomLevels name
        /// other kinds of item, as their values say.
        /// </summary>
        public const string PageNumberTextBox = "PageNumberTextBox";
        public const string TotalPages = "TotalPagesLabel";
        public const string PreviousView = "PreviousViewButton";
        public const string NextView = "NextViewButton";
        public const string Pan = "PanButton";
        public const string TextSelect = "TextSelectButton";
        public const string ZoomValueTextBox = "ZoomValueTextBox";
        public const string ZoomLevels = "ZoomLevelsDropDown";
        public const string ZoomIn = "ZoomInButton";
        public const string ZoomOut = "ZoomOutButton";
        public const string MarqueeZoom = "MarqueeZoomButton";
        public const string RotateClockwise = "RotateClockwiseButton";
        public const string RotateCounterClockwise = "RotateCounterClockwiseButton";
        public const string SinglePage = "SinglePageButton";
        public const string SingleContinuous = "SingleContinuousButton";
        public const string TwoPage = "TwoPageButton";
        public const string TwoPageContinuous = "TwoPageContinuousButton";
        public const string Find = "FindButton";
    }
}
