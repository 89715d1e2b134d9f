using System.Windows.Forms;

namespace Evviria.PDF.Viewer
{
    /// <summary>
    /// Renders the PDF tool strip.
    /// </summary>
    internal class ToolstripRendererForPdfToolStrip : ToolStripProfessionalRenderer
    {
        internal ToolstripRendererForPdfToolStrip(ToolStrip toolStrip)
        {
        }
    }
}
