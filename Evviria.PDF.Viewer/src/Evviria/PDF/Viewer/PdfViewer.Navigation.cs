using System.Windows.Forms;

namespace Evviria.PDF.Viewer
{
    public partial class PdfViewer
    {
        /// <summary>
        /// The viewer's mouse wheel (the focused control gets the wheel), so a navigation panel
        /// under the pointer scrolls its thumbnails.
        /// </summary>
        internal event MouseEventHandler NPScrollThumbnails
        {
            add { this.MouseWheel += value; }
            remove { this.MouseWheel -= value; }
        }
    }
}
