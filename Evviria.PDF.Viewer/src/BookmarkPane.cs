/*
 * Hosts a BookmarkPanel beside a vertical and a horizontal scroll bar inside a white control.
 * Resizing or a right-to-left change runs FitScrollBars, which first lays out the nodes and then
 * sizes both bars from the panel's content size. It then widens the panel to at least the visible
 * width and replays a horizontal scroll to place it. Horizontal scrolling moves the whole panel,
 * while vertical scrolling leaves it in place and has the panel lay out its nodes again. In
 * right-to-left mode the vertical bar moves to the left edge and the panel is aligned from the
 * right.
 */
using System;
using System.Windows.Forms;

internal partial class BookmarkPane: System.Windows.Forms.UserControl
{

    internal BookmarkPanel BookmarkPanel
    {
        get
        {
            return bookmarkPanel;
        }
    }

    internal BookmarkPane(Evviria.PDF.Viewer.PdfViewer pdfViewer, Evviria.PDF.Viewer.PdfNavigationPanel pdfNavigationPanel)
    {
        // If InitializeComponent throws, the partly built controls are disposed and the exception
        // still propagates; viewer is set first because the new BookmarkPanel receives it.
        var succeeded = false;
        try
        {
            viewer = pdfViewer;
            navigationPanel = pdfNavigationPanel;
            InitializeComponent();
            succeeded = true;
        }
        finally
        {
            if (!succeeded)
                base.Dispose(true);
        }
    }

    internal System.Windows.Forms.VScrollBar VerticalScrollBar
    {
        get
        {
            return verticalScrollBar;
        }
    }

    internal System.Windows.Forms.HScrollBar HorizontalScrollBar
    {
        get
        {
            return horizontalScrollBar;
        }
    }

    internal int ScrollBarSize
    {
        get
        {
            return scrollBarSize;
        }
    }

    /// <summary>
    /// Hooked to this pane's Resize and RightToLeftChanged events.
    /// </summary>
    internal void HandleLayoutChanged(object sender, System.EventArgs e)
    {
        FitScrollBars(sender, e);
    }


    private BookmarkPanel bookmarkPanel;

    private System.Windows.Forms.HScrollBar horizontalScrollBar;

    private System.Windows.Forms.VScrollBar verticalScrollBar;

    private Evviria.PDF.Viewer.PdfViewer viewer;

    private Evviria.PDF.Viewer.PdfNavigationPanel navigationPanel;

    /// <summary>
    /// Current horizontal scroll value, updated on each horizontal scroll.
    /// </summary>
    private int scrollOffset;

    private void IgnoreEvent(object sender, System.EventArgs e)
    {
    }

    private void HandleHorizontalScroll(object sender, System.Windows.Forms.ScrollEventArgs e)
    {
        try
        {
            this.scrollOffset = e.NewValue;
            if (RightToLeft == System.Windows.Forms.RightToLeft.Yes)
            {
                // With a 215-wide pane, a visible width of 200 and a panel 500 wide, offset 0
                // gives x = 200 + 0 + 15 - 500 = -285, which puts the panel's right edge at the
                // pane's right edge; the last offset, 300, gives x = 15, just past the vertical
                // bar.
                int xpos = scrollBarSize - bookmarkPanel.Width;
                bookmarkPanel.Location = new System.Drawing.Point(horizontalScrollBar.LargeChange + this.scrollOffset + xpos, 0);
            }
            else
            {
                bookmarkPanel.Location = new System.Drawing.Point(-this.scrollOffset, 0);
            }
            bookmarkPanel.LayOutNodes();
        }
        catch (Exception ex)
        {
            // Errors are passed to the viewer instead of escaping the event handler; with no
            // viewer they are dropped.
            Evviria.PDF.Viewer.PdfViewer pdfViewer = viewer;
            if (pdfViewer != null)
                pdfViewer.ReportException(ex);
        }
    }

    /// <summary>
    /// Thickness of both bars, shared by every pane.
    /// </summary>
    private static int scrollBarSize = 15;

    /// <summary>
    /// Builds the bookmark panel and its scroll bars; the vertical bar always shows (at the left
    /// when right to left), as the right-to-left position in HandleHorizontalScroll counts on it.
    /// </summary>
    private void InitializeComponent()
    {
        this.BackColor = System.Drawing.Color.White;
        bookmarkPanel = new BookmarkPanel(this, viewer);
        horizontalScrollBar = new System.Windows.Forms.HScrollBar();
        verticalScrollBar = new System.Windows.Forms.VScrollBar();
        verticalScrollBar.SmallChange = 16;
        horizontalScrollBar.SmallChange = 16;
        horizontalScrollBar.Scroll += new System.Windows.Forms.ScrollEventHandler(this.HandleHorizontalScroll);
        verticalScrollBar.ValueChanged += delegate { bookmarkPanel.LayOutNodes(); };
        this.Controls.Add(verticalScrollBar);
        this.Controls.Add(horizontalScrollBar);
        this.Controls.Add(bookmarkPanel);
        this.Resize += new EventHandler(this.HandleLayoutChanged);
        this.RightToLeftChanged += new EventHandler(this.HandleLayoutChanged);
    }

    /// <summary>
    /// Fits the scroll bars to the nodes' extent and places the panel for the current offsets.
    /// </summary>
    private void FitScrollBars(object sender, System.EventArgs e)
    {
        // The nodes are laid out first so ContentSize is current.
        bookmarkPanel.LayOutNodes();
        System.Drawing.Size content = bookmarkPanel.ContentSize;
        bool rightToLeft = RightToLeft == System.Windows.Forms.RightToLeft.Yes;
        // Both sizes stay at least 1, so bars and LargeChange never become zero or negative on a
        // tiny pane.
        int width = Math.Max(Width - ScrollBarSize, 1);
        bool horizontal = content.Width > width;
        int height = Math.Max(Height - (horizontal ? ScrollBarSize : 0), 1);
        verticalScrollBar.SetBounds(rightToLeft ? 0 : width, 0, ScrollBarSize, height);
        verticalScrollBar.Enabled = content.Height > height;
        verticalScrollBar.Maximum = Math.Max(content.Height, height) - 1;
        verticalScrollBar.LargeChange = height;
        // With content 800 high and 285 visible, the top value is 515, the highest a scroll bar
        // allows with Maximum 799 and LargeChange 285; a shrinking tree pulls a larger value back.
        verticalScrollBar.Value = Math.Min(verticalScrollBar.Value, Math.Max(content.Height - height, 0));
        horizontalScrollBar.Visible = horizontal;
        horizontalScrollBar.SetBounds(rightToLeft ? ScrollBarSize : 0, height, width, ScrollBarSize);
        // The range covers the whole panel, so LargeChange stays the visible width that the
        // right-to-left position in HandleHorizontalScroll counts on.
        horizontalScrollBar.Maximum = Math.Max(content.Width, width) - 1;
        horizontalScrollBar.LargeChange = width;
        horizontalScrollBar.Value = Math.Min(horizontalScrollBar.Value, Math.Max(content.Width - width, 0));
        // The panel is never narrower than the visible width, so right-to-left placement keeps its
        // right edge at the pane's edge.
        bookmarkPanel.Size = new System.Drawing.Size(Math.Max(content.Width, width), height);
        // Replays the current horizontal value so the panel is placed correctly for the new sizes.
        HandleHorizontalScroll(this, new System.Windows.Forms.ScrollEventArgs(System.Windows.Forms.ScrollEventType.EndScroll, horizontalScrollBar.Value));
    }
}
