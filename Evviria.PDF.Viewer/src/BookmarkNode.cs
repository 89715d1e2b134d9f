/*
 * Implements a single row of a bookmark tree as a WinForms control: an expand arrow, an icon and
 * the title label, placed by ArrangeRow and indented by level. Pressing the mouse on the node or
 * on any of its parts selects the node through the owning BookmarkPanel. Clicking the title raises
 * BookmarkAction with the node's bookmark, and clicking the arrow asks the panel to expand or
 * collapse the node. The expanded flag is kept here and controls both the arrow image and, through
 * Shown, whether descendants count as visible. Key presses are passed on to the panel.
 */
using Evviria.PDF.Viewer;
using System;
using System.ComponentModel;
using System.Drawing;
using System.Runtime.CompilerServices;
using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;
using System.Windows.Forms;

internal partial class BookmarkNode: UserControl
{

    /// <summary>
    /// Claims Left through Down, with or without the Alt bit, as input keys so they reach OnKeyDown
    /// instead of moving focus between controls; every other key falls to the base rule.
    /// </summary>
    protected override bool IsInputKey(Keys keyData)
    {
        if (keyData >= (Keys.Left))
            if (keyData <= (Keys.Down) || keyData >= (Keys.Left | Keys.Alt) && keyData <= (Keys.Down | Keys.Alt))
                return true;
        return base.IsInputKey(keyData);
    }

    protected override void OnKeyDown(KeyEventArgs e)
    {
        // Every key pressed while the node has focus is handed to the owning panel, including the
        // arrow keys claimed in IsInputKey.
        bookmarkPanel.OnKeyDown(e);
    }

    /// <summary>
    /// Setting it changes only the label: the tooltip keeps the title given at construction, and
    /// ArrangeRow must run again for the row to fit the new label width.
    /// </summary>
    internal string Title
    {
        get
        {
            return titleLabel.Text;
        }
        set
        {
            titleLabel.Text = value;
        }
    }

    /// <summary>
    /// Only stored: nothing in this class reads it, and it is separate from the control's own
    /// Location.
    /// </summary>
    internal Point NodeLocation
    {
        get
        {
            return nodeLocation;
        }
        set
        {
            nodeLocation = value;
        }
    }

    /// <summary>
    /// Shown walks this link upward, so changing it changes which ancestors must be expanded for
    /// the node to count as shown.
    /// </summary>
    internal BookmarkNode ParentNode
    {
        get
        {
            return parentNode;
        }

        set
        {
            parentNode = value;
        }
    }

    /// <summary>
    /// Replacing it changes what HandleTitleClick sends, but not the title, tooltip or arrow
    /// visibility that were set from the first bookmark.
    /// </summary>
    internal Evviria.PDF.Viewer.Bookmark Bookmark
    {
        get
        {
            return bookmark;
        }
        set
        {
            bookmark = value;
        }
    }

    /// <summary>
    /// Raised when the title is clicked, with this node as sender and its current bookmark in the
    /// arguments.
    /// </summary>
    [System.ComponentModel.Category("PDF Viewer")]
    [System.ComponentModel.Browsable(true)]
    [System.ComponentModel.Description("")]
    internal event BookmarkActionEventHandler BookmarkAction
    {
        // Synchronized add and remove lock on this node, so handlers changed from several threads
        // don't lose each other's updates.
        [MethodImpl(MethodImplOptions.Synchronized)]
        add
        {
            bookmarkActionHandler = (BookmarkActionEventHandler)System.Delegate.Combine(bookmarkActionHandler, value);
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        remove
        {
            // Removing a handler that was never added leaves the list unchanged.
            bookmarkActionHandler = (BookmarkActionEventHandler)System.Delegate.Remove(bookmarkActionHandler, value);
        }
    }

    [System.Runtime.CompilerServices.SpecialName]
    protected void OnBookmarkAction(object sender, BookmarkActionEventArgs e)
    {
        // The local copy keeps a handler removed between the null check and the call from causing
        // a null reference.
        BookmarkActionEventHandler handler = bookmarkActionHandler;
        if (handler != null)
            handler(sender, e);
    }
    /// <summary>
    /// Combined list of BookmarkAction handlers; null while none are attached.
    /// </summary>
    private BookmarkActionEventHandler bookmarkActionHandler;

    /// <summary>
    /// Owns the tooltip, so disposing it in DisposeComponents also disposes the tooltip.
    /// </summary>
    private Container components;

    private Label titleLabel;

    private PictureBox iconPictureBox;

    private PictureBox expandPictureBox;

    private ToolTip toolTip;

    private BookmarkPanel bookmarkPanel;

    private Evviria.PDF.Viewer.Bookmark bookmark;

    /// <summary>
    /// Depth in the tree; ArrangeRow indents the row 16 pixels per level.
    /// </summary>
    private int level;

    private Image iconImage;

    private Image selectedIconImage;

    /// <summary>
    /// The four arrow images are gray when idle and black while the pointer is over the title; each
    /// node draws its own set.
    /// </summary>
    private Image collapsedImage;

    private Image collapsedHotImage;

    private Image expandedImage;

    private Image expandedHotImage;

    /// <summary>
    /// Light blue title background set by HighlightTitle and removed by ResetTitleBackColor.
    /// </summary>
    private Color highlightColor;

    private Point nodeLocation;

    private BookmarkNode parentNode;

    private BookmarkNode previousNode;


    /// <summary>
    /// Undoes HighlightTitle by returning the label to the row's white background.
    /// </summary>
    internal void ResetTitleBackColor()
    {
        titleLabel.BackColor = Color.White;
    }

    /// <summary>
    /// Unhooks the handlers attached in the constructor, then disposes the container and with it
    /// the tooltip.
    /// </summary>
    private void DisposeComponents()
    {
        if (expandPictureBox != null)
        {
            expandPictureBox.Click -= new EventHandler(this.HandleExpandClick);
            expandPictureBox.MouseDown -= new MouseEventHandler(this.HandleExpandMouseDown);
        }
        if (titleLabel != null)
        {
            titleLabel.MouseEnter -= new EventHandler(this.HandleTitleMouseEnter);
            titleLabel.MouseLeave -= new EventHandler(this.HandleTitleMouseLeave);
            titleLabel.Click -= new EventHandler(this.HandleTitleClick);
            titleLabel.MouseDown -= new MouseEventHandler(this.SelectOnMouseDown);
        }
        if (iconPictureBox != null)
            iconPictureBox.MouseDown -= new MouseEventHandler(this.HandleIconMouseDown);
        this.Paint -= new PaintEventHandler(this.HandlePaint);
        this.MouseDown -= new MouseEventHandler(this.HandleMouseDown);
        this.KeyDown -= new KeyEventHandler(this.HandleKeyDown);
        if (components != null)
            components.Dispose();
    }

    /// <summary>
    /// Pair each call with ResumeAllLayout; until then the node and its three parts defer layout,
    /// so many rows can change without a relayout at every step.
    /// </summary>
    internal void SuspendAllLayout()
    {
        this.SuspendLayout();
        titleLabel.SuspendLayout();
        expandPictureBox.SuspendLayout();
        iconPictureBox.SuspendLayout();
    }

    internal void ResumeAllLayout()
    {
        // Passing true performs any layout deferred since SuspendAllLayout.
        this.ResumeLayout(true);
        titleLabel.ResumeLayout(true);
        expandPictureBox.ResumeLayout(true);
        iconPictureBox.ResumeLayout(true);
    }

    private void HandlePaint(object sender, System.Windows.Forms.PaintEventArgs e)
    {
        // Only the selected node draws anything here; see DrawFocusRectangle.
        this.DrawFocusRectangle(e.Graphics);
    }

    private void HandleKeyDown(object sender, KeyEventArgs e)
    {
    }

    /// <summary>
    /// Runs on every RightToLeftChanged and mirrors the four arrows in place, so the collapsed
    /// arrow, drawn pointing right, points left after one change.
    /// </summary>
    private void FlipArrowImages(object sender, System.EventArgs e)
    {
        collapsedImage.RotateFlip(RotateFlipType.RotateNoneFlipX);
        collapsedHotImage.RotateFlip(RotateFlipType.RotateNoneFlipX);
        expandedHotImage.RotateFlip(RotateFlipType.RotateNoneFlipX);
        expandedImage.RotateFlip(RotateFlipType.RotateNoneFlipX);
    }

    [HandleProcessCorruptedStateExceptions]
    protected override void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
    {
        // Handlers are unhooked and components disposed only on explicit disposal; the finally
        // block still runs base disposal if that step throws.
        if (disposing)
        {
            try
            {
                DisposeComponents();
            }
            finally
            {
                base.Dispose(true);
            }
        }
        else
            base.Dispose(false);
    }

    /// <summary>
    /// Read directly by Shown on the parent and by the hover handlers; it is set through Expanded
    /// so the arrow image follows it.
    /// </summary>
    private bool expanded;

    /// <summary>
    /// A row of the bookmark tree: the expand arrow (shown when the bookmark has children), an
    /// icon and the title, indented 16 pixels per level. Children start collapsed.
    /// </summary>
    internal BookmarkNode(BookmarkPanel panel, Evviria.PDF.Viewer.Bookmark bookmark, BookmarkNode parent, int level)
    {
        this.bookmarkPanel = panel;
        this.bookmark = bookmark;
        this.parentNode = parent;
        this.level = level;
        components = new Container();
        highlightColor = Color.FromArgb(204, 224, 255);
        collapsedImage = Arrow(false, Color.Gray);
        collapsedHotImage = Arrow(false, Color.Black);
        expandedImage = Arrow(true, Color.Gray);
        expandedHotImage = Arrow(true, Color.Black);
        expandPictureBox = new PictureBox();
        expandPictureBox.Size = new Size(16, 16);
        expandPictureBox.Image = collapsedImage;
        // The arrow shows only for bookmarks with children; a null bookmark or a null Children
        // list throws here.
        expandPictureBox.Visible = bookmark.Children.Count > 0;
        iconPictureBox = new PictureBox();
        iconPictureBox.Size = new Size(16, 16);
        titleLabel = new Label();
        titleLabel.AutoSize = true;
        titleLabel.BackColor = Color.White;
        Title = bookmark.Title;
        toolTip = new ToolTip(components);
        toolTip.SetToolTip(titleLabel, bookmark.Title);
        this.BackColor = Color.White;
        // Because the parts are added to Controls, the base disposal also disposes them.
        this.Controls.AddRange(new Control[] { expandPictureBox, iconPictureBox, titleLabel });
        expandPictureBox.Click += new EventHandler(this.HandleExpandClick);
        expandPictureBox.MouseDown += new MouseEventHandler(this.HandleExpandMouseDown);
        titleLabel.MouseEnter += new EventHandler(this.HandleTitleMouseEnter);
        titleLabel.MouseLeave += new EventHandler(this.HandleTitleMouseLeave);
        titleLabel.Click += new EventHandler(this.HandleTitleClick);
        // Pressing the title selects the node before the Click that raises BookmarkAction.
        titleLabel.MouseDown += new MouseEventHandler(this.SelectOnMouseDown);
        iconPictureBox.MouseDown += new MouseEventHandler(this.HandleIconMouseDown);
        this.Paint += new PaintEventHandler(this.HandlePaint);
        this.MouseDown += new MouseEventHandler(this.HandleMouseDown);
        this.KeyDown += new KeyEventHandler(this.HandleKeyDown);
        // Each right-to-left change mirrors the arrows, while ArrangeRow separately mirrors the
        // positions.
        this.RightToLeftChanged += new EventHandler(this.FlipArrowImages);
    }

    /// <summary>
    /// Setting it records the state and shows the idle arrow; it neither lays out rows nor shows or
    /// hides children, whose visibility follows through Shown.
    /// </summary>
    internal bool Expanded
    {
        get
        {
            return expanded;
        }
        set
        {
            expanded = value;
            expandPictureBox.Image = value ? expandedImage : collapsedImage;
        }
    }

    /// <summary>
    /// True when every ancestor is expanded.
    /// </summary>
    internal bool Shown
    {
        get
        {
            // For a node at level 2, both its parent and its grandparent need expanded set; a node
            // with no parent is always shown.
            return parentNode == null || parentNode.expanded && parentNode.Shown;
        }
    }

    /// <summary>
    /// Invalidate repaints the node so the focus rectangle around the label is redrawn as well.
    /// </summary>
    internal void HighlightTitle()
    {
        titleLabel.BackColor = highlightColor;
        this.Invalidate();
    }

    /// <summary>
    /// Sizes the row to its content and places its parts, mirrored when right to left.
    /// </summary>
    internal void ArrangeRow()
    {
        // Worked example at level 2 with a title 100 wide and 13 high: height is max(16, 13) + 4 =
        // 20 and width is 32 + 38 + 100 = 170, where 38 covers two 18-pixel slots for the arrow
        // and icon plus 2 pixels.
        int height = Math.Max(16, titleLabel.PreferredHeight) + 4;
        int x = level * 16;
        this.Size = new Size(x + 38 + titleLabel.PreferredWidth, height);
        bool mirror = RightToLeft == RightToLeft.Yes;
        foreach (Control part in new Control[] { expandPictureBox, iconPictureBox, titleLabel })
        {
            // Left to right, the arrow, icon and label land at x 32, 50 and 68; mirrored, they
            // land at 170 - 32 - 16 = 122, then 104 and 2. The 16-pixel boxes sit at y 2 and the
            // 13-pixel label at y (20 - 13) / 2 = 3.
            part.Location = new Point(mirror ? this.Width - x - part.Width : x, (height - part.Height) / 2);
            // The label is placed last, so no slot is added after it.
            x += part == titleLabel ? 0 : 18;
        }
    }

    /// <summary>
    /// Returns a new 16 by 16 bitmap with a filled triangle pointing down when down is true and
    /// pointing right otherwise; the caller owns the bitmap, while the graphics and brush are
    /// released here.
    /// </summary>
    private static Image Arrow(bool down, Color color)
    {
        Bitmap image = new Bitmap(16, 16);
        using (Graphics g = Graphics.FromImage(image))
        using (Brush brush = new SolidBrush(color))
            g.FillPolygon(brush, down ? new Point[] { new Point(4, 6), new Point(12, 6), new Point(8, 11) } : new Point[] { new Point(6, 4), new Point(11, 8), new Point(6, 12) });
        return image;
    }

    // Mouse down on the node or its parts selects it; the right button opens the panel's menu.
    private void HandleMouseDown(object sender, MouseEventArgs e)
    {
        SelectOnMouseDown(sender, e);
    }

    private void HandleIconMouseDown(object sender, MouseEventArgs e)
    {
        SelectOnMouseDown(sender, e);
    }

    private void HandleExpandMouseDown(object sender, MouseEventArgs e)
    {
        SelectOnMouseDown(sender, e);
    }

    private void SelectOnMouseDown(object sender, MouseEventArgs e)
    {
        // Selection comes first, so SelectedNode is already this node when the menu appears.
        bookmarkPanel.SelectNode(this);
        // e.Location is relative to the control that was pressed, so the menu is shown against
        // sender rather than the node.
        if (e.Button == MouseButtons.Right && bookmarkPanel.ContextMenu != null)
            bookmarkPanel.ContextMenu.Show((Control)sender, e.Location);
    }

    // A click on the title goes to the bookmark's page.
    private void HandleTitleClick(object sender, EventArgs e)
    {
        // The node is the sender, and the current bookmark field goes in the arguments.
        OnBookmarkAction(this, new BookmarkActionEventArgs(bookmark));
    }

    // The pointer over the title shows the arrow hot.
    private void HandleTitleMouseEnter(object sender, EventArgs e)
    {
        expandPictureBox.Image = expanded ? expandedHotImage : collapsedHotImage;
    }

    private void HandleTitleMouseLeave(object sender, EventArgs e)
    {
        // Reassigning through the setter restores the idle arrow without changing the state.
        Expanded = expanded;
    }

    private void HandleExpandClick(object sender, EventArgs e)
    {
        // Requests the opposite state from the panel; this node does not set expanded itself here.
        bookmarkPanel.Expand(this, !expanded);
    }

    /// <summary>
    /// The selected node gets a focus rectangle around its title.
    /// </summary>
    private void DrawFocusRectangle(Graphics graphics)
    {
        // The label covers its own bounds, so the rectangle is inflated by one pixel to fall on
        // the node's surface just outside the label.
        if (bookmarkPanel.SelectedNode == this)
            ControlPaint.DrawFocusRectangle(graphics, Rectangle.Inflate(titleLabel.Bounds, 1, 1));
    }
}
