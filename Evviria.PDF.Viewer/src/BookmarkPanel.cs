using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

/// <summary>
/// The bookmark panel inside BookmarkPane: one BookmarkNode per outline entry, depth first; it
/// lays out the shown nodes and keeps the selection.
/// </summary>
internal class BookmarkPanel : Panel
{
    private BookmarkPane pane;

    private Evviria.PDF.Viewer.PdfViewer viewer;

    private List<BookmarkNode> nodes = new List<BookmarkNode>();

    private BookmarkNode selectedNode;

    private Size contentSize;

    internal BookmarkPanel(BookmarkPane pane, Evviria.PDF.Viewer.PdfViewer viewer)
    {
        this.pane = pane;
        this.viewer = viewer;
        this.BackColor = Color.White;
        this.Font = new Font(FontFamily.GenericSansSerif, 13, GraphicsUnit.Pixel);
    }

    internal List<BookmarkNode> Nodes
    {
        get
        {
            return nodes;
        }
    }

    internal BookmarkNode SelectedNode
    {
        get
        {
            return selectedNode;
        }
    }

    /// <summary>
    /// Width of the widest shown node and height of all of them, as LayOutNodes() last laid them out.
    /// </summary>
    internal Size ContentSize
    {
        get
        {
            return contentSize;
        }
    }

    internal void AddNodes(List<Evviria.PDF.Viewer.Bookmark> bookmarks, BookmarkNode parent, int level)
    {
        foreach (Evviria.PDF.Viewer.Bookmark bookmark in bookmarks)
        {
            BookmarkNode node = new BookmarkNode(this, bookmark, parent, level);
            node.BookmarkAction += new BookmarkActionEventHandler(this.GoToBookmark);
            nodes.Add(node);
            this.Controls.Add(node);
            AddNodes(bookmark.Children, node, level + 1);
        }
    }

    /// <summary>
    /// Lays the shown nodes out one under the other from the pane's vertical scroll value, right
    /// aligned when right to left; hides the others.
    /// </summary>
    internal void LayOutNodes()
    {
        int top = -pane.VerticalScrollBar.Value;
        int y = top;
        int width = 0;
        this.SuspendLayout();
        foreach (BookmarkNode node in nodes)
        {
            node.Visible = node.Shown;
            if (!node.Visible)
                continue;
            node.ArrangeRow();
            node.NodeLocation = new Point(RightToLeft == RightToLeft.Yes ? this.Width - node.Width : 0, y);
            node.Location = node.NodeLocation;
            y += node.Height;
            width = Math.Max(width, node.Width);
        }
        this.ResumeLayout();
        contentSize = new Size(width, y - top);
    }

    /// <summary>
    /// Up and Down move the selection over the shown nodes, Right expands, Left collapses or
    /// selects the parent, Enter goes to the selected bookmark's page.
    /// </summary>
    internal new void OnKeyDown(KeyEventArgs e)
    {
        if (selectedNode == null)
            return;
        List<BookmarkNode> shown = nodes.FindAll(node => node.Shown);
        int index = shown.IndexOf(selectedNode);
        switch (e.KeyCode)
        {
            case Keys.Up:
                if (index > 0)
                    SelectNode(shown[index - 1]);
                break;
            case Keys.Down:
                if (index < shown.Count - 1)
                    SelectNode(shown[index + 1]);
                break;
            case Keys.Right:
                if (selectedNode.Bookmark.Children.Count > 0)
                    Expand(selectedNode, true);
                break;
            case Keys.Left:
                if (selectedNode.Expanded)
                    Expand(selectedNode, false);
                else if (selectedNode.ParentNode != null)
                    SelectNode(selectedNode.ParentNode);
                break;
            case Keys.Enter:
                GoToBookmark(this, new BookmarkActionEventArgs(selectedNode.Bookmark));
                break;
        }
        e.Handled = true;
    }

    /// <summary>
    /// Selects and focuses a node, scrolling it into view.
    /// </summary>
    internal void SelectNode(BookmarkNode node)
    {
        if (selectedNode != null)
        {
            selectedNode.ResetTitleBackColor();
            selectedNode.Invalidate();
        }
        selectedNode = node;
        node.HighlightTitle();
        node.Focus();
        VScrollBar scrollBar = pane.VerticalScrollBar;
        int offset = node.Top < 0 ? node.Top : Math.Max(0, node.Bottom - this.Height);
        scrollBar.Value = Math.Max(0, Math.Min(scrollBar.Value + offset, scrollBar.Maximum - scrollBar.LargeChange + 1));
    }

    internal void Expand(BookmarkNode node, bool expand)
    {
        node.Expanded = expand;
        pane.HandleLayoutChanged(this, EventArgs.Empty);
    }

    /// <summary>
    /// Sets the nodes' text size in pixels.
    /// </summary>
    internal void SetTextSize(float size)
    {
        this.Font = new Font(FontFamily.GenericSansSerif, size, GraphicsUnit.Pixel);
        pane.HandleLayoutChanged(this, EventArgs.Empty);
    }

    internal void GoToBookmark(object sender, BookmarkActionEventArgs e)
    {
        try
        {
            // A bookmark without a page destination goes nowhere.
            if (e.Bookmark.PageIndex >= 0)
                viewer.GoToPage(e.Bookmark.PageIndex);
        }
        catch (Exception ex)
        {
            viewer.ReportException(ex);
        }
    }
}
