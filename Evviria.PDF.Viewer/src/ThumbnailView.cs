/*
 * Creates one PictureBox per page of the viewer's document. Each box holds a bitmap rendered when
 * the view is built and keeps its page index in Tag, and clicking a box moves the viewer to that
 * page. The view listens to the viewer's ToolStripPageChanged event and recolours the box
 * backgrounds so the current page stands out. On disposal it stops listening and disposes the
 * bitmaps. Mouse-down events from a thumbnail are passed on in this panel's coordinates, and wheel
 * turns scroll by rows.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

/// <summary>
/// A thumbnail of each page of the viewer's open document, flowing in as many columns as fit;
/// the current page's thumbnail is marked.
/// </summary>
internal class ThumbnailView : FlowLayoutPanel
{
    private Evviria.PDF.Viewer.PdfViewer viewer;

    private Size iconSize;

    /// <summary>
    /// This colour shows in the margin left around each centred image when its page is current.
    /// </summary>
    private static Color currentColor = Color.FromArgb(51, 153, 255);

    internal ThumbnailView(Evviria.PDF.Viewer.PdfViewer pdfViewer, Size size)
    {
        viewer = pdfViewer;
        iconSize = size;
        this.AutoScroll = true;
        this.BackColor = Color.FromArgb(230, 230, 230);
        // Every page is rendered here up front, so building the view takes longer as the page
        // count grows.
        for (int i = 0; i < viewer.PageCount; i++)
        {
            PictureBox thumbnail = new PictureBox();
            thumbnail.Size = size;
            thumbnail.SizeMode = PictureBoxSizeMode.CenterImage;
            thumbnail.Image = RenderPage(i);
            // MarkCurrentPage and Thumbnail_Click cast this Tag to int, so every child control of
            // this view must carry its page index here.
            thumbnail.Tag = i;
            thumbnail.Click += new EventHandler(this.Thumbnail_Click);
            thumbnail.MouseDown += new MouseEventHandler(this.Thumbnail_MouseDown);
            thumbnail.MouseWheel += new MouseEventHandler(this.Thumbnail_MouseWheel);
            this.Controls.Add(thumbnail);
        }
        viewer.ToolStripPageChanged += this.PDFReader_PageChanged;
        MarkCurrentPage();
    }

    /// <summary>
    /// The page fitted, 8 pixels in from each side, into a thumbnail.
    /// </summary>
    private Image RenderPage(int pageIndex)
    {
        IntPtr page = Evviria.PDF.Pdfium.FPDF_LoadPage(viewer.DocumentHandle, pageIndex);
        try
        {
            double width = Evviria.PDF.Pdfium.FPDF_GetPageWidth(page);
            double height = Evviria.PDF.Pdfium.FPDF_GetPageHeight(page);
            // The 16 leaves 8 pixels on each side. Example: a 595 x 842 pt page in a 100 x 140
            // icon gives min(84 / 595, 124 / 842) = min(0.141, 0.147) = 0.141, which is about 84 x
            // 118 pixels.
            double scale = Math.Min((iconSize.Width - 16) / width, (iconSize.Height - 16) / height);
            return Evviria.PDF.Pdfium.RenderPage(page, (int)(width * scale), (int)(height * scale), 0, Evviria.PDF.Pdfium.FPDF_ANNOT);
        }
        finally
        {
            Evviria.PDF.Pdfium.FPDF_ClosePage(page);
        }
    }

    private void MarkCurrentPage()
    {
        foreach (Control thumbnail in this.Controls)
            thumbnail.BackColor = (int)thumbnail.Tag == viewer.CurrentPageIndex ? currentColor : this.BackColor;
    }

    /// <summary>
    /// Scrolls one row of thumbnails per wheel notch.
    /// </summary>
    internal void ScrollByWheel(MouseEventArgs e)
    {
        // AutoScrollPosition reads back as negative, so it is negated. Each wheel event moves one
        // row (the icon height plus the 6 pixels of the default 3-pixel margins on either side),
        // whatever the Delta size, and Math.Max stops the offset at 0. Example: with 120-pixel
        // icons at offset 300, a forward turn gives 300 - 126 = 174.
        int y = -this.AutoScrollPosition.Y - Math.Sign(e.Delta) * (iconSize.Height + 6);
        this.AutoScrollPosition = new Point(-this.AutoScrollPosition.X, Math.Max(0, y));
    }

    private void PDFReader_PageChanged(object sender, EventArgs e)
    {
        MarkCurrentPage();
    }

    private void Thumbnail_Click(object sender, EventArgs e)
    {
        try
        {
            viewer.GoToPage((int)((Control)sender).Tag);
        }
        catch (Exception ex)
        {
            viewer.ReportException(ex);
        }
    }

    // A mouse down on a thumbnail is passed on in this view's coordinates.
    private void Thumbnail_MouseDown(object sender, MouseEventArgs e)
    {
        Control thumbnail = (Control)sender;
        // The thumbnail's Left and Top are relative to this panel, so adding them converts the
        // point to view coordinates for handlers attached to this view's MouseDown.
        this.OnMouseDown(new MouseEventArgs(e.Button, e.Clicks, thumbnail.Left + e.X, thumbnail.Top + e.Y, e.Delta));
    }

    private void Thumbnail_MouseWheel(object sender, MouseEventArgs e)
    {
        ScrollByWheel(e);
    }

    protected override void Dispose(bool disposing)
    {
        if (disposing)
        {
            // Unsubscribing stops the viewer from keeping this disposed view alive and from
            // calling it. The bitmaps came from RenderPage and belong to this view.
            viewer.ToolStripPageChanged -= this.PDFReader_PageChanged;
            foreach (PictureBox thumbnail in this.Controls)
                thumbnail.Image.Dispose();
        }
        base.Dispose(disposing);
    }
}
