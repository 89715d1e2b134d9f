/*
 * Drives a PdfNavigationPanel joined to a PdfViewer through its bookmark tree, thumbnail pane,
 * thumbnail size menu items and minimise button, checking the viewer's current page and the
 * panel's layout after each step. Protected handlers are called through reflection and followed by
 * Application.DoEvents, so queued work runs before the assertions. Private fields are read through
 * reflection as well.
 */
using System;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Evviria.PDF.Viewer;
using Xunit;

// A real PdfNavigationPanel joined to a real PdfViewer on a form under Xvfb, showing PDFs/DocumentA.pdf.
public class NavigationPanelTests : IDisposable
{
    Form form = new Form();
    PdfViewer viewer = new PdfViewer();
    PdfNavigationPanel panel = new PdfNavigationPanel();

    public NavigationPanelTests()
    {
        string dir = AppDomain.CurrentDomain.BaseDirectory;
        // Walks up from the output folder until a parent holds PDFs/DocumentA.pdf; the trailing
        // '/' is trimmed so that GetDirectoryName returns the parent and not the same folder.
        while (!File.Exists(Path.Combine(dir, "PDFs", "DocumentA.pdf")))
            dir = Path.GetDirectoryName(dir.TrimEnd('/'));
        form.Size = new Size(900, 700);
        viewer.Dock = DockStyle.Fill;
        panel.Dock = DockStyle.Left;
        // Adding the Fill viewer before the Left panel lets the panel take its strip first while
        // the viewer fills what remains.
        form.Controls.Add(viewer);
        form.Controls.Add(panel);
        // The panel is joined before the document opens, and DoEvents then lets the panel fill
        // before any test reads it.
        panel.AssociateToPdfViewer(viewer);
        form.Show();
        viewer.Open(Path.Combine(dir, "PDFs", "DocumentA.pdf"));
        Application.DoEvents();
    }

    public void Dispose()
    {
        form.Dispose();
    }

    /// <summary>
    /// Looks up the protected On... handler on Control by name and calls it with the given
    /// arguments, as if the event had come from the user.
    /// </summary>
    static void Raise(Control control, string method, EventArgs e)
    {
        typeof(Control).GetMethod(method, BindingFlags.NonPublic | BindingFlags.Instance).Invoke(control, new object[] { e });
        Application.DoEvents();
    }

    /// <summary>
    /// Finds the field only among those declared on the object's runtime type.
    /// </summary>
    static T Field<T>(object o, string name)
    {
        return (T)o.GetType().GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(o);
    }

    ThumbnailPanel Frame
    {
        get { return panel.ThumbnailControl; }
    }

    [Fact]
    public void BookmarksAreTheOutlineAndGoToTheirPages()
    {
        Assert.Equal(NavigationPane.Bookmark, panel.VisibleNavigationPane);
        BookmarkPanel tree = Frame.BookmarkView.BookmarkPanel;
        Assert.Equal(new[] { "Page 1: Colours", "Page 2: Landscape" }, tree.Nodes.Select(n => n.Title));
        // The click goes to the node's title Label.
        Raise(tree.Nodes[1].Controls.OfType<Label>().Single(), "OnClick", EventArgs.Empty);
        Assert.Equal(1, viewer.CurrentPageIndex);
        // Up moves the selection to the first node, Enter goes to its page.
        Raise(tree.Nodes[1], "OnMouseDown", new MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0));
        tree.OnKeyDown(new KeyEventArgs(Keys.Up));
        tree.OnKeyDown(new KeyEventArgs(Keys.Enter));
        Assert.Same(tree.Nodes[0], tree.SelectedNode);
        Assert.Equal(0, viewer.CurrentPageIndex);
        // Closing the document must remove the bookmark view from the frame.
        viewer.CloseDocument();
        Application.DoEvents();
        Assert.Null(Frame.BookmarkView);
    }

    [Fact]
    public void ThumbnailPerPageGoesToItsPageAndMarksIt()
    {
        panel.NavigationIcons.ThumbnailButton.PerformClick();
        Application.DoEvents();
        Assert.Equal(NavigationPane.PageThumbnail, panel.VisibleNavigationPane);
        // The thumbnail view must hold one child control per page of the two-page document.
        Control[] thumbnails = Frame.ThumbnailView.Controls.Cast<Control>().ToArray();
        Assert.Equal(2, thumbnails.Length);
        Raise(thumbnails[1], "OnClick", EventArgs.Empty);
        Assert.Equal(1, viewer.CurrentPageIndex);
        Assert.NotEqual(thumbnails[0].BackColor, thumbnails[1].BackColor);
    }

    [Fact]
    public void EnlargeAndReduceStepUntilTheirLimits()
    {
        panel.NavigationIcons.ThumbnailButton.PerformClick();
        MenuItem enlarge = Field<MenuItem>(Frame, "m_increaseThumbnailSize");
        MenuItem reduce = Field<MenuItem>(Frame, "m_decreaseThumbnailSize");
        // Each pair is a menu item and the factor by which one click scales a thumbnail; the item
        // is clicked until it turns itself off.
        foreach (var step in new[] { Tuple.Create(enlarge, 1.2), Tuple.Create(reduce, 0.8) })
        {
            while (step.Item1.Enabled)
            {
                Size size = Frame.ThumbnailView.Controls[0].Size;
                // The expected size is truncated to whole pixels, e.g. 200 by 260 times 1.2 gives
                // 240 by 312.
                Size next = new Size((int)(size.Width * step.Item2), (int)(size.Height * step.Item2));
                // Enlarging must stay below 1000 pixels and reducing above 100 in both directions;
                // a step that would leave these limits must not be taken.
                bool inLimits = step.Item2 > 1 ? next.Width < 1000 && next.Height < 1000 : next.Width > 100 && next.Height > 100;
                step.Item1.PerformClick();
                // A click within the limits resizes and keeps the item enabled; the first click
                // outside them leaves the size as it was and disables the item, which ends the
                // loop.
                Assert.Equal(inLimits ? next : size, Frame.ThumbnailView.Controls[0].Size);
                Assert.Equal(inLimits, step.Item1.Enabled);
            }
            // Once one direction reaches its limit, the opposite item must still be enabled.
            Assert.True((step.Item1 == enlarge ? reduce : enlarge).Enabled);
        }
    }

    [Fact]
    public void ShrinkMinimizesAndAnIconRestores()
    {
        int width = panel.Width;
        ((Button)Frame.Controls.Find("RestoreButton", false)[0]).PerformClick();
        Application.DoEvents();
        Assert.False(Frame.Visible);
        // Minimised, the panel shrinks to just the width of its icon strip.
        Assert.Equal(panel.NavigationIcons.Width, panel.Width);
        panel.NavigationIcons.BookmarkButton.PerformClick();
        Application.DoEvents();
        Assert.True(Frame.Visible);
        // Clicking an icon must bring back the earlier width and the bookmark tree.
        Assert.Equal(width, panel.Width);
        Assert.Equal(2, Frame.BookmarkView.BookmarkPanel.Nodes.Count);
    }
}
