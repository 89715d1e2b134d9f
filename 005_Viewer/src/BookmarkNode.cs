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
    /// Arrow keys, plain or with Alt, are claimed as input keys so they reach OnKeyDown instead of
    /// moving focus between controls.
    /// </summary>
    protected override bool IsInputKey(Keys keyData)
    {
        // Relies on Left, Up, Right and Down being consecutive Keys values, both alone and
        // combined with Alt.
        if (keyData >= (Keys.Left))
            if (keyData <= (Keys.Down) || keyData >= (Keys.Left | Keys.Alt) && keyData <= (Keys.Down | Keys.Alt))
                return true;
        return base.IsInputKey(keyData);
    }

    /// <summary>
    /// Key handling is forwarded to the owning panel, which moves the selection across nodes; the
    /// base handler is not called.
    /// </summary>
    protected override void OnKeyDown(KeyEventArgs e)
    {
        bookmarkPanel.OnKeyDown(e);
    }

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

    [System.ComponentModel.Category("PDF Viewer")]
    [System.ComponentModel.Browsable(true)]
    [System.ComponentModel.Description("")]
    internal event ap BookmarkAction
    {
        // Synchronized accessors lock on the instance so concurrent add and remove cannot lose a
        // subscriber.
        [MethodImpl(MethodImplOptions.Synchronized)]
        add
        {
            bookmarkActionHandler = (ap)System.Delegate.Combine(bookmarkActionHandler, value);
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        remove
        {
            bookmarkActionHandler = (ap)System.Delegate.Remove(bookmarkActionHandler, value);
        }
    }

    [System.Runtime.CompilerServices.SpecialName]
    protected void OnBookmarkAction(object sender, ao e)
    {
        // The handler is copied to a local so a concurrent unsubscribe between the null check and
        // the call cannot cause a null invocation.
        ap handler = bookmarkActionHandler;
        if (handler != null)
            handler(sender, e);
    }
    private ap bookmarkActionHandler;

    private Container components;

    private Label titleLabel;

    private PictureBox iconPictureBox;

    private PictureBox expandPictureBox;

    private ToolTip toolTip;

    private @as bookmarkPanel;

    private Evviria.PDF.Viewer.Bookmark bookmark;

    private int level;

    private Image iconImage;

    private Image selectedIconImage;

    private Image collapsedImage;

    private Image collapsedHotImage;

    private Image expandedImage;

    private Image expandedHotImage;

    private Color highlightColor;

    private Point nodeLocation;

    private BookmarkNode parentNode;

    private BookmarkNode previousNode;


    /// <summary>
    /// Only the title label is reset to white; the control's own background is left unchanged.
    /// </summary>
    internal void ResetBackColor()
    {
        Color backColor = Color.White;
        titleLabel.BackColor = backColor;
    }

    /// <summary>
    /// Detaches every handler attached to the child controls before disposing the component
    /// container, so disposed nodes are not kept alive by those subscriptions.
    /// </summary>
    private void DisposeComponents()
    {
        if (expandPictureBox != null)
        {
            expandPictureBox.Click -= new EventHandler(this.e);
            expandPictureBox.MouseDown -= new MouseEventHandler(this.c);
        }
        if (titleLabel != null)
        {
            titleLabel.MouseEnter -= new EventHandler(this.d);
            titleLabel.MouseLeave -= new EventHandler(this.c);
            titleLabel.Click -= new EventHandler(this.b);
            titleLabel.MouseDown -= new MouseEventHandler(this.d);
        }
        if (iconPictureBox != null)
            iconPictureBox.MouseDown -= new MouseEventHandler(this.b);
        this.Paint -= new PaintEventHandler(this.HandlePaint);
        this.MouseDown -= new MouseEventHandler(this.a);
        this.KeyDown -= new KeyEventHandler(this.HandleKeyDown);
        Container container = components;
        if (container != null)
            ((IDisposable)container).Dispose();
    }

    /// <summary>
    /// Suspend and ResumeAllLayout must be called in pairs, or the node and its children stop
    /// laying out.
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
        // The node resumes before its children, each performing any pending layout at once.
        this.ResumeLayout(true);
        titleLabel.ResumeLayout(true);
        expandPictureBox.ResumeLayout(true);
        iconPictureBox.ResumeLayout(true);
    }

    private void HandlePaint(object sender, System.Windows.Forms.PaintEventArgs e)
    {
        this.a(e.Graphics);
    }

    private void HandleKeyDown(object sender, KeyEventArgs e)
    {
    }

    /// <summary>
    /// Mirrors all four arrow images horizontally; each call flips them again, so it must run once
    /// per right-to-left change or the arrows point the wrong way.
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
        // Base disposal runs in finally so the control is released even if detaching handlers
        // throws.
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

}
