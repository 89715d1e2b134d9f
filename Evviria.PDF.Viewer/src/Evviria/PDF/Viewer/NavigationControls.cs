/*
 * Builds the content area of the navigation pane. It is a user control with a title label, a
 * shrink button and a context menu for thumbnail size and bookmark text size, and it hosts a
 * thumbnail view or a bookmark view that it disposes when cleared. The constructor stores the
 * viewer, the icon strip and the owning PdfNavigationPanel; DrawTitle then creates each child
 * control, wires the mouse, resize and right-to-left handlers, and subscribes to the viewer's
 * NPScrollThumbnails event, which Dispose removes. Mouse moves and leaves are re-raised as this
 * panel's own events, and the shrink button raises RestoreRequested, which the owning
 * PdfNavigationPanel handles by collapsing to its icons. Handler exceptions are caught and passed
 * to the viewer's SetOwnerExceptionMsg.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Resources;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Runtime.ExceptionServices;

#region PageThumbnail Panel Class.
/// <summary>
/// Page thumbnail panel on Navigation panel.
/// </summary>
internal partial class ThumbnailPanel : System.Windows.Forms.UserControl
{
    #region Fields
    /// <summary>
    /// Re-raised with this panel as sender by ThumbnailPanel_MouseMove, as the next event is by
    /// ThumbnailPanel_MouseLeave.
    /// </summary>
    internal event MouseEventHandler NavigationPanelMouseMoved;
    internal event EventHandler NavigationPanelMouseLeaved;
    /// <summary>
    /// Raised when the shrink button is clicked; PdfNavigationPanel subscribes and collapses itself
    /// to the icon strip.
    /// </summary>
    internal event RestoreRequestedHandler RestoreRequested;

    //back button & button toolTip
    ToolTip m_backToolTip;
    /// <summary>
    /// Created in DrawTitle from the executing assembly; it supplies the shrink button's image.
    /// </summary>
    System.Resources.ResourceManager rm;
    Button m_btnShrink;

    //Context Menu & Menu Item
    System.Windows.Forms.ContextMenu m_contextMenu;
    System.Windows.Forms.MenuItem m_increaseThumbnailSize;
    System.Windows.Forms.MenuItem m_decreaseThumbnailSize;
    System.Windows.Forms.MenuItem m_gotoBookmark;
    System.Windows.Forms.MenuItem m_menuBookmarkTextSize;
    System.Windows.Forms.MenuItem m_bookmarkTextSizeSmall;
    System.Windows.Forms.MenuItem m_bookmarkTextSizeMedium;
    System.Windows.Forms.MenuItem m_bookmarkTextSizeLarge;

    /// <summary>
    /// The navigation icon strip, passed in by the owning PdfNavigationPanel.
    /// </summary>
    ViewOptions m_parent;
    //Text Label
    Label m_labTitle;
    /// <summary>
    /// Its bounds limit where mouse-wheel scrolling applies; DrawTitle starts it at null.
    /// </summary>
    protected System.Windows.Forms.Control m_control;
    protected Evviria.PDF.Viewer.PdfViewer m_PDFReader;
    Evviria.PDF.Viewer.PdfNavigationPanel m_navigationPanel;
    /// <summary>
    /// Static, so every ThumbnailPanel shares one thumbnail size; the context menu scales it by 1.2
    /// or 0.8, starting from 180 by 150.
    /// </summary>
    static Size IconSize = new Size(180, 150);
    ThumbnailView m_thumbnailView;
    BookmarkView m_bookmarkView;
    #endregion

    #region Event raisers
    protected void RaiseMouseMoved(object sender, MouseEventArgs e)
    {
        // Copying the delegate to a local before the null check means an unsubscribe between the
        // check and the call cannot leave a null to invoke.
        MouseEventHandler handler = NavigationPanelMouseMoved;
        if (handler != null)
            handler(sender, e);
    }

    protected void RaiseMouseLeaved(object sender, EventArgs e)
    {
        EventHandler handler = NavigationPanelMouseLeaved;
        if (handler != null)
            handler(sender, e);
    }

    protected void RaiseRestoreRequested(object sender, EventArgs e)
    {
        RestoreRequestedHandler handler = RestoreRequested;
        if (handler != null)
            handler(sender, e);
    }
    #endregion

    #region Methods
    /// <summary>
    /// TabStop follows Visible, so the tab order matches what is shown.
    /// </summary>
    internal void SetNavButtonVisible(bool bVisible)
    {
        if (bVisible)
        {
            m_btnShrink.Visible = true;
            m_btnShrink.TabStop = true;
        }
        else
        {
            m_btnShrink.Visible = false;
            m_btnShrink.TabStop = false;
        }
    }

    //To clean the panel controler when being closed
    internal void ClearResources()
    {
        // Resets the panel to gray with an empty title and disposes both views, nulling the fields
        // so a second call leaves them alone; PdfNavigationPanel calls this when a document closes
        // or the pane is hidden.
        this.BackColor = System.Drawing.Color.Gray;
        this.m_labTitle.Text = "";

        if (this.m_bookmarkView != null)
        {
            m_bookmarkView.Dispose();
            this.m_bookmarkView = null;
        }
        if (this.m_thumbnailView != null)
        {
            m_thumbnailView.Dispose();
            this.m_thumbnailView = null;
        }
    }

    /// <summary>
    /// Used by Dispose to release the views.
    /// </summary>
    private void CleanCode()
    {
        ClearResources();
    }
    #endregion

    #region Constructors and destructors.
    internal ThumbnailPanel(Evviria.PDF.Viewer.PdfViewer pdfReader, ViewOptions parent, Evviria.PDF.Viewer.PdfNavigationPanel pdfNavigationPanel)
    {
        // Stays false if any setup step throws, so the finally disposes the half-built control
        // before the exception propagates; base.Dispose calls the base implementation directly, so
        // this class's Dispose override and its unsubscribe do not run.
        bool bLoadedAtRunTime = false;
        try
        {
            this.m_PDFReader = pdfReader;
            this.m_parent = parent;
            this.m_navigationPanel = pdfNavigationPanel;
            // Must follow the three assignments, because DrawTitle reads m_PDFReader for the
            // localized menu texts and the scroll subscription.
            this.DrawTitle();

            #region Adapte to Right-to-left begin
            // Mirrors the shrink image horizontally so it points the other way in a right-to-left
            // layout.
            if (this.RightToLeft == RightToLeft.Yes)
            {
                this.m_btnShrink.Image.RotateFlip(RotateFlipType.RotateNoneFlipX);
            }
            #endregion Adapte to Right-to-left  end

            bLoadedAtRunTime = true;
        }
        finally
        {
            if (!bLoadedAtRunTime)
                base.Dispose(true);
        }
    }

    #endregion

    #region Initial the shrink button operation.

    #region Private methods
    /// <summary>
    /// Returns the button's Point boxed as ValueType; callers must unbox it.
    /// </summary>
    internal ValueType BackButton_Location
    {
        get
        {
            return m_btnShrink.Location;
        }
    }

    internal void HandleRightToLeftChanged(object sender, EventArgs e)
    {
        // Flips on every raise, so each right-to-left change toggles the mirroring again; the
        // resize handler then runs as if the panel had been resized.
        this.m_btnShrink.Image.RotateFlip(RotateFlipType.RotateNoneFlipX);
        ThumbnailPanel_Resize(sender, e);
    }
    #endregion

    #region IDispose operation.

    [HandleProcessCorruptedStateExceptions()]
    protected override void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
    {
        if (disposing)
        {
            try
            {
                // Unsubscribes first so the viewer no longer calls into this panel; the finally
                // still runs base disposal if this or clearing the views throws.
                this.m_PDFReader.NPScrollThumbnails -= this.PDFReader_NPScrollThumbnails;
                CleanCode();
            }
            finally
            {
                base.Dispose(disposing);
            }
        }
        else
            base.Dispose(disposing);
    }
    #endregion

    #endregion

    #region Initial the shrink button and draw the title.
    /// <summary>
    /// The title of navigation pane
    /// </summary>
    private void DrawTitle()
    {
        // Looks up resources under this base name in the executing assembly; the shrink button's
        // image comes from here.
        rm = new ResourceManager("Evviria.PDF.Viewer.ViewerForNET", Assembly.GetExecutingAssembly());
        this.m_control = null;

        this.BackColor = System.Drawing.Color.FromArgb(230, 230, 230);

        //mouse move event
        this.MouseMove += new MouseEventHandler(this.ThumbnailPanel_MouseMove);

        //mouse leaved event.
        this.MouseLeave += new EventHandler(this.ThumbnailPanel_MouseLeave);

        // On Load the background is set again to the same light gray.
        Load += new EventHandler(this.ThumbnailPanel_Load);

        this.RightToLeftChanged += new EventHandler(HandleRightToLeftChanged);
        #region Set label for navigation pane title.
        m_labTitle = new Label();
        this.m_labTitle.AutoSize = false;
        this.m_labTitle.Left = 0;
        this.m_labTitle.Top = 25;
        this.m_labTitle.Height = 26;
        // The size is given in pixels, not points, so the title text keeps a 12-pixel height.
        this.m_labTitle.Font = new Font(FontFamily.GenericSansSerif, 12, FontStyle.Bold, GraphicsUnit.Pixel);
        this.m_labTitle.Name = "TitleLabel";
        this.Controls.Add(this.m_labTitle);
        #endregion

        // add mouse wheel event
        this.MouseWheel += new MouseEventHandler(ThumbnailPanel_MouseWheel);

        #region Create and Set back button & color.
        m_btnShrink = new System.Windows.Forms.Button();

        m_btnShrink.Name = "RestoreButton";
        m_btnShrink.AccessibleName = "Minimize Navigation Panel";
        m_btnShrink.Size = new System.Drawing.Size(15, 15);
        m_btnShrink.Top = 18;
        m_btnShrink.FlatStyle = FlatStyle.Flat;
        m_btnShrink.FlatAppearance.BorderSize = 1;
        m_btnShrink.BackColor = System.Drawing.Color.FromArgb(230, 230, 230); ;
        m_btnShrink.ImageAlign = System.Drawing.ContentAlignment.MiddleCenter;
        // The cast expects the resource to be an Image; the constructor and
        // HandleRightToLeftChanged flip this same Image object in place.
        m_btnShrink.Image = (System.Drawing.Image)rm.GetObject("NavigationPanelMinimize");

        m_btnShrink.Click += new EventHandler(this.IconBack_Click);
        this.Controls.Add(m_btnShrink);
        // Raised above the title label, added earlier, so the button stays clickable wherever the
        // two overlap.
        m_btnShrink.BringToFront();
        #endregion

        this.Resize += new EventHandler(this.ThumbnailPanel_Resize);

        #region Shrink image's toolTip

        // Must exist before InitialMenu, which sets the shrink button's tooltip on it.
        m_backToolTip = new ToolTip();

        #region Menus begin
        //Menu item.
        InitialMenu();

        //Enlarge thumbnails
        this.m_increaseThumbnailSize.Click += new EventHandler(this.IncreaseThumbnailSize_Click);
        this.m_increaseThumbnailSize.Name = "EnlargeThumbnailsItem";

        //Reduce thumbnails
        this.m_decreaseThumbnailSize.Click += new EventHandler(this.DecreaseThumbnailSize_Click);
        this.m_decreaseThumbnailSize.Name = "ReduceThumbnailsItem";

        //GoTo bookmark
        this.m_gotoBookmark.Click += new EventHandler(this.GoToBookmark_Click);
        this.m_gotoBookmark.Name = "GoToBookmarkMenu";

        #region Menu items of text size
        //Text size Small
        this.m_bookmarkTextSizeSmall.Click += new EventHandler(this.SmallText_Click);
        this.m_bookmarkTextSizeSmall.Name = "SmallTextSize";

        //Text size Medium
        this.m_bookmarkTextSizeMedium.Click += new EventHandler(this.MediumText_Click);
        // Medium is the text size checked at start.
        this.m_bookmarkTextSizeMedium.Checked = true;
        this.m_bookmarkTextSizeMedium.Name = "MediumTextSize";

        //Text size Large
        this.m_bookmarkTextSizeLarge.Click += new EventHandler(this.LargeText_Click);
        this.m_bookmarkTextSizeLarge.Name = "LargeTextSize";

        //Text size
        this.m_menuBookmarkTextSize.Name = "BookmarkTextSizeMenu";
        // The three sizes become a submenu, which is the last entry of the context menu below.
        this.m_menuBookmarkTextSize.MenuItems.Add(this.m_bookmarkTextSizeSmall);
        this.m_menuBookmarkTextSize.MenuItems.Add(this.m_bookmarkTextSizeMedium);
        this.m_menuBookmarkTextSize.MenuItems.Add(this.m_bookmarkTextSizeLarge);
        #endregion

        #region Contex menu.

        //Add each item to the context menu.
        m_contextMenu = new System.Windows.Forms.ContextMenu(new System.Windows.Forms.MenuItem[] {
            this.m_increaseThumbnailSize,
            this.m_decreaseThumbnailSize,
            this.m_gotoBookmark,
            this.m_menuBookmarkTextSize });

        m_contextMenu.Name = "NavigationPanelContextMenu";
        #endregion

        #endregion

        #endregion
        // Through this handler the viewer's event holds a reference to this panel until Dispose.
        this.m_PDFReader.NPScrollThumbnails += this.PDFReader_NPScrollThumbnails;
    }

    /// <summary>
    /// Create the menu items with their localized texts and set the tooltip of the shrink button.
    /// </summary>
    private void InitialMenu()
    {
        // Every text is looked up through the viewer's GetLanguageString, so m_PDFReader must be
        // set before this runs.
        m_increaseThumbnailSize = new System.Windows.Forms.MenuItem(m_PDFReader.GetLanguageString("Thumbnails_EnlargePageThumbnails"));
        m_decreaseThumbnailSize = new System.Windows.Forms.MenuItem(m_PDFReader.GetLanguageString("Thumbnails_ReducePageThumbnails"));
        m_gotoBookmark = new System.Windows.Forms.MenuItem(m_PDFReader.GetLanguageString("BookmarksMenu_GoToBookmark"));
        m_bookmarkTextSizeSmall = new System.Windows.Forms.MenuItem(m_PDFReader.GetLanguageString("BookmarksTextSizeMenu_Small"));
        // Needs both m_backToolTip and m_btnShrink to exist already, which DrawTitle ensures by
        // creating them first.
        m_backToolTip.SetToolTip(m_btnShrink, m_PDFReader.GetLanguageString("Thumbnails_Minimize"));
        m_bookmarkTextSizeMedium = new System.Windows.Forms.MenuItem(m_PDFReader.GetLanguageString("BookmarksTextSizeMenu_Medium"));
        m_bookmarkTextSizeLarge = new System.Windows.Forms.MenuItem(m_PDFReader.GetLanguageString("BookmarksTextSizeMenu_Large"));
        m_menuBookmarkTextSize = new System.Windows.Forms.MenuItem(m_PDFReader.GetLanguageString("BookmarksMenu_TextSize"));
    }
    #endregion

    #region Events Handlers.
    private void ThumbnailPanel_Load(object sender, EventArgs e)
    {
        this.BackColor = System.Drawing.Color.FromArgb(230, 230, 230);
    }

    private void IncreaseThumbnailSize_Click(object sender, EventArgs e)
    {
        try
        {
            Size itemLargerSize = new Size((int)(IconSize.Width * 1.2), (int)(IconSize.Height * 1.2));
            // Both sides must stay under 1000. If a step would reach that, the size is kept and
            // Enlarge is disabled. From 180 by 150, nine steps succeed, ending at 924 by 770, and
            // the tenth (1108 by 924) is refused.
            if (itemLargerSize.Width < 1000 && itemLargerSize.Height < 1000)
            {
                IconSize = itemLargerSize;
                m_decreaseThumbnailSize.Enabled = true;
            }
            else
            {
                m_increaseThumbnailSize.Enabled = false;
            }
            // The view is rebuilt even when the size was refused. It must already exist, or the
            // null dereference is caught below and passed to the viewer.
            m_thumbnailView.Dispose();
            this.m_thumbnailView = null;

            this.CreateThumbnail(this.Size);
        }
        catch (Exception ex)
        {
            if (m_PDFReader != null)
                m_PDFReader.SetOwnerExceptionMsg(ex);
        }
    }

    private void DecreaseThumbnailSize_Click(object sender, EventArgs e)
    {
        try
        {
            Size itemLargerSize = new Size((int)(IconSize.Width * 0.8), (int)(IconSize.Height * 0.8));
            // Both sides must stay above 100. 180 by 150 becomes 144 by 120, then 115 by 96 is
            // refused for its height, so Reduce is disabled and the size stays 144 by 120.
            if (itemLargerSize.Width > 100 && itemLargerSize.Height > 100)												//Item's Min width 100;Min height 100.
            {
                IconSize = itemLargerSize;
                m_increaseThumbnailSize.Enabled = true;
            }
            else
            {
                m_decreaseThumbnailSize.Enabled = false;
            }
            m_thumbnailView.Dispose();
            this.m_thumbnailView = null;

            this.CreateThumbnail(this.Size);
        }
        catch (Exception ex)
        {
            if (m_PDFReader != null)
                m_PDFReader.SetOwnerExceptionMsg(ex);
        }
    }

    /// <summary>
    /// Occurs when the mouse pointer was above the item space and button of mouse as well as pressed.
    /// </summary>
    /// <param name="sender">The object from which the event originates.</param>
    /// <param name="e">A MouseEventArgs that holds the event data.</param>
    private void DrawnBitmap_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
    {
        try
        {
            if (e.Button == MouseButtons.Right)
            {
                // Converts from thumbnail-view coordinates to this panel's coordinates, which
                // ContextMenu.Show expects. Example: a view at (0, 51) clicked at (10, 20) opens
                // the menu at (10, 71).
                Point pThumbeRelaPos = new Point(m_thumbnailView.Left + e.X, m_thumbnailView.Top + e.Y);
                this.m_contextMenu.Show(this, pThumbeRelaPos);
            }

        }
        catch (Exception ex)
        {
            if (m_PDFReader != null)
                m_PDFReader.SetOwnerExceptionMsg(ex);
        }
    }

    /// <summary>
    /// Occurs when the mouse pointer hovering over the panel.
    /// We can use using the mouse wheel to scroll from one item to another item.
    /// </summary>
    private void NpScrollFunction(System.Windows.Forms.MouseEventArgs e)
    {
        try
        {
            // The wheel is ignored while no thumbnail view exists, such as after ClearResources.
            if (m_thumbnailView != null)
                m_thumbnailView.ScrollByWheel(e);
        }
        catch (Exception ex)
        {
            if (m_PDFReader != null)
                m_PDFReader.SetOwnerExceptionMsg(ex);
        }
    }

    private void IconBack_Click(object sender, EventArgs e)
    {
        try
        {
            // PdfNavigationPanel handles this by collapsing to its icons; the button then leaves
            // the tab order.
            this.RaiseRestoreRequested(sender, e);
            this.m_btnShrink.TabStop = false;
        }
        catch (Exception ex)
        {
            if (m_PDFReader != null)
                m_PDFReader.SetOwnerExceptionMsg(ex);
        }
    }

    //panel scroll event
    private void ThumbnailPanel_MouseWheel(object sender, MouseEventArgs e)
    {
        try
        {
            // These are equality tests, so Ctrl alone or Shift alone stops scrolling, but Ctrl and
            // Shift together still scroll.
            if (ModifierKeys != Keys.Control && ModifierKeys != Keys.Shift)
            {
                // Only wheel events left of m_control's right edge and below its top reach the
                // view; m_control must be non-null here, or the exception goes to the viewer.
                if (e.Location.X < this.m_control.Right && e.Location.Y > this.m_control.Top)
                    NpScrollFunction(e);
            }
        }
        catch (Exception ex)
        {
            if (m_PDFReader != null)
                m_PDFReader.SetOwnerExceptionMsg(ex);
        }
    }

    /// <summary>
    /// Occurs when mouse pointer was moved on the NavigationPanel.
    /// </summary>
    /// <param name="e">A MouseEventArgs that holds the event data.</param>
    private void ThumbnailPanel_MouseMove(System.Object sender, System.Windows.Forms.MouseEventArgs e)
    {
        try
        {
            // Re-raised with this panel as sender, not the original sender.
            this.RaiseMouseMoved(this, e);
        }
        catch (Exception ex)
        {
            if (m_PDFReader != null)
                m_PDFReader.SetOwnerExceptionMsg(ex);
        }

    }

    /// <summary>
    /// Occurs when mouse point has left the navigation panel.
    /// </summary>
    private void ThumbnailPanel_MouseLeave(System.Object sender, EventArgs e)
    {
        try
        {
            this.RaiseMouseLeaved(this, e);
        }
        catch (Exception ex)
        {
            if (m_PDFReader != null)
                m_PDFReader.SetOwnerExceptionMsg(ex);
        }

    }

    #endregion

    /// <summary>
    /// Delegate for the restore request of the Navigation Panel.
    /// </summary>
    /// <param name="sender">The object from which the event originates.</param>
    /// <param name="e">An EventArgs that holds the event data.</param>
    internal delegate void RestoreRequestedHandler(object sender, EventArgs e);
}
#endregion

namespace Evviria.PDF.Viewer
{
    #region User defined internal classes.
    #region Exception class with message.
    /// <summary>
    /// Carries an exception to event handlers. The internal constructor lets only this assembly
    /// create it, and the exception is stored as given, without a null check.
    /// </summary>
    public class ExceptionOccurredEventArgs : EventArgs
    {
        private Exception m_Ex;

        public Exception Exception
        {
            get
            {
                return m_Ex;
            }
        }

        internal ExceptionOccurredEventArgs(Exception ex)
        {
            this.m_Ex = ex;
        }
    }
    #endregion


    #endregion
}
