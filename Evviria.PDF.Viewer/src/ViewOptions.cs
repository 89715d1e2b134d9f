using System.Drawing;
using System.Windows.Forms;

/// <summary>
/// The strip of navigation icons, one per pane, at the side of the navigation panel.
/// </summary>
internal class ViewOptions : Panel
{
    private ToolTip toolTip = new ToolTip();

    private Button bookmarkButton;

    private Button thumbnailButton;

    internal ViewOptions(System.Resources.ResourceManager rm)
    {
        this.Width = 30;
        this.BackColor = Color.FromArgb(230, 230, 230);
        bookmarkButton = CreateIcon(rm, "NavigationBookmarks", "Thumbnails_Bookmarks", Evviria.PDF.Viewer.NavigationPane.Bookmark, 4);
        thumbnailButton = CreateIcon(rm, "NavigationThumbnails", "Thumbnails_PageThumbnails", Evviria.PDF.Viewer.NavigationPane.PageThumbnail, 34);
    }

    internal Button BookmarkButton
    {
        get { return bookmarkButton; }
    }

    internal Button ThumbnailButton
    {
        get { return thumbnailButton; }
    }

    /// <summary>
    /// A flat 26x26 button showing the pane's icon, its pane in Tag.
    /// </summary>
    private Button CreateIcon(System.Resources.ResourceManager rm, string imageName, string textKey, Evviria.PDF.Viewer.NavigationPane pane, int top)
    {
        Button button = new Button();
        button.FlatStyle = FlatStyle.Flat;
        button.SetBounds(2, top, 26, 26);
        button.Image = (Image)rm.GetObject(imageName);
        button.Name = imageName;
        button.AccessibleName = rm.GetString(textKey);
        button.Tag = pane;
        toolTip.SetToolTip(button, button.AccessibleName);
        this.Controls.Add(button);
        return button;
    }
}
