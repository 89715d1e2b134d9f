using System.Collections.Generic;
using System.Windows.Forms;

namespace Evviria.PDF.Viewer
{
    /// <summary>
    /// The button of one tool strip functionality and its nodes.
    /// </summary>
    internal class ToolStripButtons
    {
        internal List<ToolStripButtonNode> Nodes { get; set; }

        internal ToolStripButton Button { get; set; }
    }
}
