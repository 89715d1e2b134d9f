using System;
using System.Drawing;
using System.Windows.Forms;

internal partial class ThumbnailPanel
{
    /// <summary>
    /// Text size of the bookmark nodes in pixels; medium to begin with.
    /// </summary>
    float m_bookmarkTextSize = 13;

    internal static Size ThumbnailSize
    {
        get { return IconSize; }
    }

    internal BookmarkView BookmarkView
    {
        get { return m_bookmarkView; }
    }

    internal ThumbnailView ThumbnailView
    {
        get { return m_thumbnailView; }
    }

    /// <summary>
    /// The shrink button sits at the right (left when right to left) above the title; the view
    /// fills the rest.
    /// </summary>
    private void ThumbnailPanel_Resize(object sender, EventArgs e)
    {
        m_btnShrink.Left = this.RightToLeft == RightToLeft.Yes ? 4 : this.Width - m_btnShrink.Width - 4;
        m_labTitle.Width = this.Width;
        if (m_control != null && !m_control.IsDisposed)
            m_control.SetBounds(0, m_labTitle.Bottom, this.Width, Math.Max(this.Height - m_labTitle.Bottom, 1));
    }

    /// <summary>
    /// Shows the page thumbnails of the viewer's document at IconSize in a view of the given
    /// panel size; with no document open the panel stays empty.
    /// </summary>
    internal void CreateThumbnail(Size bordSize)
    {
        ClearResources();
        if (m_PDFReader.DocumentHandle == IntPtr.Zero)
            return;
        m_thumbnailView = new ThumbnailView(m_PDFReader, IconSize);
        m_thumbnailView.MouseDown += new MouseEventHandler(this.DrawnBitmap_MouseDown);
        ShowView(m_thumbnailView, "Thumbnails_PageThumbnails", bordSize);
    }

    /// <summary>
    /// Shows the outline of the viewer's document as a bookmark tree.
    /// </summary>
    internal void CreateBookmark(Size bordSize)
    {
        ClearResources();
        if (m_PDFReader.DocumentHandle == IntPtr.Zero)
            return;
        m_bookmarkView = new BookmarkView(m_PDFReader, m_navigationPanel);
        m_bookmarkView.BookmarkPanel.ContextMenu = m_contextMenu;
        ShowView(m_bookmarkView, "Thumbnails_Bookmarks", bordSize);
        // Laid out once in place, where it has its size and right-to-left setting.
        m_bookmarkView.BookmarkPanel.SetTextSize(m_bookmarkTextSize);
    }

    /// <summary>
    /// Places the view under the title and keeps only the menu items of its pane.
    /// </summary>
    private void ShowView(Control view, string titleKey, Size bordSize)
    {
        bool thumbnails = view == m_thumbnailView;
        m_increaseThumbnailSize.Visible = thumbnails;
        m_decreaseThumbnailSize.Visible = thumbnails;
        m_gotoBookmark.Visible = !thumbnails;
        m_menuBookmarkTextSize.Visible = !thumbnails;
        this.BackColor = Color.FromArgb(230, 230, 230);
        m_labTitle.Text = m_PDFReader.GetLanguageString(titleKey);
        m_control = view;
        view.SetBounds(0, m_labTitle.Bottom, bordSize.Width, Math.Max(bordSize.Height - m_labTitle.Bottom, 1));
        this.Controls.Add(view);
    }

    private void GoToBookmark_Click(object sender, EventArgs e)
    {
        try
        {
            BookmarkPanel panel = m_bookmarkView.BookmarkPanel;
            if (panel.SelectedNode != null)
                panel.GoToBookmark(this, new BookmarkActionEventArgs(panel.SelectedNode.Bookmark));
        }
        catch (Exception ex)
        {
            if (m_PDFReader != null)
                m_PDFReader.SetOwnerExceptionMsg(ex);
        }
    }

    private void SmallText_Click(object sender, EventArgs e)
    {
        SetBookmarkTextSize(m_bookmarkTextSizeSmall, 11);
    }

    private void MediumText_Click(object sender, EventArgs e)
    {
        SetBookmarkTextSize(m_bookmarkTextSizeMedium, 13);
    }

    private void LargeText_Click(object sender, EventArgs e)
    {
        SetBookmarkTextSize(m_bookmarkTextSizeLarge, 16);
    }

    private void SetBookmarkTextSize(MenuItem item, float size)
    {
        try
        {
            m_bookmarkTextSize = size;
            foreach (MenuItem sizeItem in m_menuBookmarkTextSize.MenuItems)
                sizeItem.Checked = sizeItem == item;
            if (m_bookmarkView != null)
                m_bookmarkView.BookmarkPanel.SetTextSize(size);
        }
        catch (Exception ex)
        {
            if (m_PDFReader != null)
                m_PDFReader.SetOwnerExceptionMsg(ex);
        }
    }

    /// <summary>
    /// A wheel turn the viewer received scrolls the thumbnails when the pointer is over this
    /// panel and it shows a pane.
    /// </summary>
    private void PDFReader_NPScrollThumbnails(object sender, MouseEventArgs e)
    {
        Point point = this.PointToClient(Control.MousePosition);
        if (this.Visible && m_control != null && this.ClientRectangle.Contains(point))
            ThumbnailPanel_MouseWheel(this, new MouseEventArgs(e.Button, e.Clicks, point.X, point.Y, e.Delta));
    }
}
