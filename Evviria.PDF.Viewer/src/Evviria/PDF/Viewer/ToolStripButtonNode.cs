using System.Windows.Forms;

namespace Evviria.PDF.Viewer
{
    /// <summary>
    /// A tool strip button with the functionality and mouse tool it stands for.
    /// </summary>
    internal class ToolStripButtonNode
    {
        internal ToolStripButton Item { get; set; }

        internal ToolStripCursorType CursorType { get; set; }

        internal PdfToolStripFunctionality Functionality { get; set; }
    }
}
