/*
 * Hosts the viewer's navigation pane: an icon strip (ViewOptions) docked to one side and a
 * fill-docked ThumbnailPanel that shows bookmarks or page thumbnails. Init, run from the
 * constructor, creates the icons and a 240-pixel starting width. AssociateToPdfViewer then creates
 * the ThumbnailPanel for a viewer and subscribes to its document opened and closed events.
 * Association, icon clicks and document opens all go through Initliaze_InstantPane, which picks
 * the pane and calls ExpandPanel before building the content, while the shrink button collapses
 * the panel back to its icons. m_bExpanded and m_ExpandWindowWidth are shared state: resizing
 * while expanded records the width used for the next expansion.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Resources;
using System.Runtime.InteropServices;
using System.Runtime.ExceptionServices;

namespace Evviria.PDF.Viewer
{
    [System.ComponentModel.DisplayName("PdfNavigation Panel for Evviria PDF Viewer for .NET SDK"),
       System.ComponentModel.Description("PdfNavigation Panel for PDF Viewer for WinForms(Managed)."),
       System.ComponentModel.ToolboxItem(true), ToolboxBitmap(typeof(PdfNavigationPanel), "NavigationPanel.bmp")]
    public partial class PdfNavigationPanel : System.Windows.Forms.UserControl
    {
        #region Fields

        #region Events definition

        internal event MouseEventHandler NavigationPanelMouseMoved;

        internal event EventHandler NavigationPanelMouseLeaved;

        #endregion

        bool m_bSDIPDF;

        Evviria.PDF.Viewer.PdfViewer m_PDFReader;

        /// <summary>
        /// When false, the icon strip is hidden while the panel is expanded; see
        /// RedrawNavigationIcons.
        /// </summary>
        bool m_bShowNavigationIconsOnExpand = true;

        bool m_bShowShrinkIcon = true;

        /// <summary>
        /// Bookmark by default, so the first association shows bookmarks.
        /// </summary>
        NavigationPane m_ePane = NavigationPane.Bookmark;

        #region Expand panel fields

        /// <summary>
        /// The width of this control window.
        /// Note:the value of this field will be changed when expanding operation has finished.
        /// </summary>
        private int m_ExpandWindowWidth;

        private System.Resources.ResourceManager rm;

        internal ViewOptions m_navigationIcons;

        internal ThumbnailPanel m_pageThumbnailControl;

        /// <summary>
        /// Written together with Visible through PanelVisible.
        /// </summary>
        bool m_bPanelVisible;

        bool m_needRedrawWhenExpand = false;

        #endregion

        #endregion

        #region Constructor and Destructor

        public PdfNavigationPanel()
            : base()
        {
            // If Init throws, the finally disposes the base control before the exception
            // propagates.
            bool bLoadedAtRunTime = false;
            //Initialize all configurations to initial state.
            try
            {
                Init();

                bLoadedAtRunTime = true;
            }
            finally
            {
                if (!bLoadedAtRunTime)
                    base.Dispose(true);
            }
        }
        #endregion

        #region Public properties.

        [System.ComponentModel.Browsable(true),
            System.ComponentModel.Description("Gets or sets the Navigation Icons on expand."),
            System.ComponentModel.DefaultValue(true)]
        public bool ShowNavigationIconsOnExpand
        {
            get { return m_bShowNavigationIconsOnExpand; }
            set
            {
                // The icon visibility is updated at once, whether or not the panel is expanded.
                m_bShowNavigationIconsOnExpand = value;

                RedrawNavigationIcons();
            }
        }

        [System.ComponentModel.Browsable(true),
            System.ComponentModel.Description("Gets or sets the ShrinkIcon."),
            System.ComponentModel.DefaultValue(true)]
        public bool ShowShrinkIcon
        {
            get { return m_bShowShrinkIcon; }
        }

        [System.ComponentModel.Browsable(false),
            System.ComponentModel.Description("Gets or sets the VisibleNavigationPane.")]
        public NavigationPane VisibleNavigationPane
        {
            get { return m_ePane; }
        }
        #endregion

        #region Internal properties.

        internal bool PanelVisible
        {
            get { return m_bPanelVisible; }
            set
            {
                m_bPanelVisible = value;
                this.Visible = value;
            }
        }

        internal int ExpandWindowWidth
        {
            get { return m_ExpandWindowWidth; }
            set { m_ExpandWindowWidth = value; }
        }

        internal ViewOptions NavigationIcons
        {
            get { return m_navigationIcons; }
        }

        internal ThumbnailPanel ThumbnailControl
        {
            get { return m_pageThumbnailControl; }
        }
        #endregion

        #region Internal functions
        internal void OnNavigationResized(object sender, EventArgs e)
        {
            this.RefreshNavigationPanel();
        }

        internal void ForwardPaneEvent(object sender, EventArgs e)
        {
            this.CloseNavigationPanel(sender, e);
        }
        #endregion

        #region Private functions
        //Mehods
        private void Initliaze_InstantPane(bool bNeedLargerWidth, NavigationPane ePane, bool bNeedShowPanel, bool bExpand)
        {
            // The chosen pane is recorded before it is built. Any value other than Bookmark or
            // PageThumbnail, such as None, is stored as None and hides the content.
            switch (ePane)
            {
                case NavigationPane.Bookmark:
                    {
                        m_ePane = NavigationPane.Bookmark;
                        InitliazeBookmarkPanel(bNeedLargerWidth, bNeedShowPanel, bExpand);
                        break;
                    }
                case NavigationPane.PageThumbnail:
                    {
                        m_ePane = NavigationPane.PageThumbnail;
                        CreateThumbnailPanel(bNeedLargerWidth, bNeedShowPanel, bExpand);
                        break;
                    }
                default:
                    {
                        m_ePane = NavigationPane.None;
                        HideNavigationPanel(bNeedLargerWidth, bNeedShowPanel, bExpand);
                        break;
                    }
            }
        }

        private void PdfNavigationPanel_Load(object sender, EventArgs e)
        {
            this.BackColor = System.Drawing.Color.Gray;
        }

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        [HandleProcessCorruptedStateExceptions()]
        protected override void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            try
            {
                if (disposing)
                {
                    // Detaches from the viewer and disposes the ThumbnailPanel; the finally
                    // disposes the base even if this throws.
                    CleanCode();
                }
            }
            finally
            {
                base.Dispose(disposing);
            }
        }

        #region Control Events.

        private void pictureBox_MouseLeave(object sender, EventArgs e)
        {
            try
            {
                // Raised with the navigation panel as sender; does nothing without subscribers.
                if (NavigationPanelMouseLeaved != null)
                    NavigationPanelMouseLeaved(this, e);
            }
            catch (Exception ex)
            {
                if (m_PDFReader != null)
                    m_PDFReader.SetOwnerExceptionMsg(ex);
            }
        }

        private void pictureBox_MouseMove(object sender, MouseEventArgs e)
        {
            try
            {
                if (NavigationPanelMouseMoved != null)
                    NavigationPanelMouseMoved(this, e);
            }
            catch (Exception ex)
            {
                if (m_PDFReader != null)
                    m_PDFReader.SetOwnerExceptionMsg(ex);
            }
        }
        #endregion
        #endregion

        #region Design Panel Begin
        //Overrides CreateParams in order to prevent the Background from flashing when expanding the navigation.
        protected override CreateParams CreateParams
        {
            get
            {
                // WS_EX_COMPOSITED (http://msdn.microsoft.com/en-US/library/ms632680(VS.85).aspx) 
                CreateParams cp = base.CreateParams;
                // ORed in so the base styles are kept; with this extended style Windows paints the
                // window and its children double-buffered, bottom to top.
                cp.ExStyle |= 0x02000000;
                return cp;
            }
        }
        #endregion

        #region Panel functions begin

        #region Events handlers.

        private void PdfNavigationPanel_RightToLeftChanged(object sender, EventArgs e)
        {
            ReDrawPanels();
        }
        #endregion
        #endregion

        #region Panes

        /// <summary>
        /// True while pane content is shown, false when collapsed to the icons; only ExpandPanel
        /// sets it.
        /// </summary>
        bool m_bExpanded;

        /// <summary>
        /// Joins the panel to a viewer (null detaches it): the panel then shows the pane chosen
        /// for the viewer's open document and follows it as documents open and close.
        /// </summary>
        public void AssociateToPdfViewer(PdfViewer pdfViewer)
        {
            // Passing the viewer already associated, or null twice, returns with no changes.
            if (m_PDFReader == pdfViewer)
                return;
            // Unhooks the previous viewer and disposes its ThumbnailPanel first, so at most one
            // panel and one set of subscriptions exist; a null argument leaves the panel detached.
            CleanCode();
            if (pdfViewer == null)
                return;
            m_PDFReader = pdfViewer;
            m_pageThumbnailControl = new ThumbnailPanel(pdfViewer, m_navigationIcons, this);
            m_pageThumbnailControl.Dock = DockStyle.Fill;
            m_pageThumbnailControl.RestoreRequested += new ThumbnailPanel.RestoreRequestedHandler(this.PageThumbnailControl_RestoreRequested);
            this.Controls.Add(m_pageThumbnailControl);
            // Brought to the front because WinForms docks front-most controls last, so the
            // fill-docked panel takes only the space left beside the side-docked icon strip.
            m_pageThumbnailControl.BringToFront();
            pdfViewer.ToolStripPdfDocumentOpened += this.PDFReader_DocumentOpened;
            // A closed document clears the panel's views through ForwardPaneEvent.
            pdfViewer.ToolStripPdfDocumentClosed += this.ForwardPaneEvent;
            // Shows and expands the stored pane at the stored width.
            Initliaze_InstantPane(false, m_ePane, true, true);
        }

        private void Init()
        {
            rm = PdfViewer.RetrieveResourceManager();
            // The starting expanded width; the control starts this wide, although m_bExpanded is
            // still false.
            m_ExpandWindowWidth = 240;
            m_navigationIcons = new ViewOptions(rm);
            // Both icons share one handler, which reads the pane from the clicked button's Tag.
            m_navigationIcons.BookmarkButton.Click += new EventHandler(this.NavigationIcon_Click);
            m_navigationIcons.ThumbnailButton.Click += new EventHandler(this.NavigationIcon_Click);
            this.Controls.Add(m_navigationIcons);
            this.Width = m_ExpandWindowWidth;
            this.Load += new EventHandler(this.PdfNavigationPanel_Load);
            this.RightToLeftChanged += new EventHandler(this.PdfNavigationPanel_RightToLeftChanged);
            this.Resize += new EventHandler(this.OnNavigationResized);
            // Sets the icons' dock side and, because m_bExpanded is still false, makes them
            // visible.
            ReDrawPanels();
        }

        /// <summary>
        /// The icons show on a minimized panel, and on an expanded one if
        /// ShowNavigationIconsOnExpand.
        /// </summary>
        private void RedrawNavigationIcons()
        {
            // Collapsed: the icons always show. Expanded: they show only if
            // ShowNavigationIconsOnExpand is true.
            m_navigationIcons.Visible = m_bShowNavigationIconsOnExpand || !m_bExpanded;
        }

        /// <summary>
        /// Keeps the width of the expanded panel for the next expansion.
        /// </summary>
        private void RefreshNavigationPanel()
        {
            // Example: dragging the expanded panel to 300 makes the next expansion use 300; widths
            // set while collapsed are not recorded.
            if (m_bExpanded)
                m_ExpandWindowWidth = this.Width;
        }

        private void CloseNavigationPanel(object sender, EventArgs e)
        {
            if (m_pageThumbnailControl != null)
                m_pageThumbnailControl.ClearResources();
        }

        private void InitliazeBookmarkPanel(bool bNeedLargerWidth, bool bNeedShowPanel, bool bExpand)
        {
            if (m_pageThumbnailControl == null)
                return;
            // Expanding first lets the bookmark content be created from the resized panel's Size;
            // nothing happens before a viewer is associated.
            ExpandPanel(bNeedLargerWidth, bNeedShowPanel, bExpand);
            m_pageThumbnailControl.CreateBookmark(m_pageThumbnailControl.Size);
        }

        private void CreateThumbnailPanel(bool bNeedLargerWidth, bool bNeedShowPanel, bool bExpand)
        {
            if (m_pageThumbnailControl == null)
                return;
            ExpandPanel(bNeedLargerWidth, bNeedShowPanel, bExpand);
            m_pageThumbnailControl.CreateThumbnail(m_pageThumbnailControl.Size);
        }

        private void HideNavigationPanel(bool bNeedLargerWidth, bool bNeedShowPanel, bool bExpand)
        {
            CloseNavigationPanel(this, EventArgs.Empty);
            // bNeedLargerWidth and bExpand are not passed on: after the views are cleared, the
            // panel always collapses to its icons.
            if (m_pageThumbnailControl != null)
                ExpandPanel(false, bNeedShowPanel, false);
        }

        /// <summary>
        /// Expands the panel to its last width (wide enough for a thumbnail if bNeedLargerWidth),
        /// or minimizes it to its icons.
        /// </summary>
        private void ExpandPanel(bool bNeedLargerWidth, bool bNeedShowPanel, bool bExpand)
        {
            if (bNeedShowPanel)
                PanelVisible = true;
            // Set before Width changes, so the Resize handler records the new width only when
            // expanding and never the collapsed icon width.
            m_bExpanded = bExpand;
            // Callers must ensure m_pageThumbnailControl exists.
            m_pageThumbnailControl.Visible = bExpand;
            RedrawNavigationIcons();
            if (bExpand)
            {
                m_pageThumbnailControl.SetNavButtonVisible(m_bShowShrinkIcon);
                // Example: with a stored width of 240 and, say, a thumbnail width of 216 and
                // 30-pixel icons, the thumbnail pane opens at 286 (216 + 30 + 40). Resize then
                // records 286, and later expansions, bookmarks included, keep it.
                this.Width = bNeedLargerWidth ? Math.Max(m_ExpandWindowWidth, ThumbnailPanel.ThumbnailSize.Width + m_navigationIcons.Width + 40) : m_ExpandWindowWidth;
            }
            else
                this.Width = m_navigationIcons.Width;
        }

        private void CleanCode()
        {
            if (m_PDFReader != null)
            {
                // Unsubscribing before the reference is dropped stops the old viewer from calling
                // into this panel.
                m_PDFReader.ToolStripPdfDocumentOpened -= this.PDFReader_DocumentOpened;
                m_PDFReader.ToolStripPdfDocumentClosed -= this.ForwardPaneEvent;
                m_PDFReader = null;
            }
            if (m_pageThumbnailControl != null)
            {
                // Its Dispose removes its NPScrollThumbnails subscription and releases its views.
                m_pageThumbnailControl.Dispose();
                m_pageThumbnailControl = null;
            }
        }

        /// <summary>
        /// The icons go to the right side when right to left.
        /// </summary>
        private void ReDrawPanels()
        {
            m_navigationIcons.Dock = this.RightToLeft == RightToLeft.Yes ? DockStyle.Right : DockStyle.Left;
            RedrawNavigationIcons();
        }

        private void PDFReader_DocumentOpened(object sender, EventArgs e)
        {
            try
            {
                // Only an expanded panel rebuilds its current pane for the new document; the
                // thumbnail pane asks for the wider width.
                if (m_bExpanded)
                    Initliaze_InstantPane(m_ePane == NavigationPane.PageThumbnail, m_ePane, true, true);
            }
            catch (Exception ex)
            {
                m_PDFReader.SetOwnerExceptionMsg(ex);
            }
        }

        private void NavigationIcon_Click(object sender, EventArgs e)
        {
            try
            {
                // The button's Tag must hold a NavigationPane; otherwise the cast throws and the
                // exception goes to the viewer.
                NavigationPane ePane = (NavigationPane)((Control)sender).Tag;
                Initliaze_InstantPane(ePane == NavigationPane.PageThumbnail, ePane, true, true);
            }
            catch (Exception ex)
            {
                if (m_PDFReader != null)
                    m_PDFReader.SetOwnerExceptionMsg(ex);
            }
        }

        private void PageThumbnailControl_RestoreRequested(object sender, EventArgs e)
        {
            // Collapses to the icons while keeping the panel visible. Unlike HideNavigationPanel,
            // this leaves the views uncleared and keeps m_ePane.
            ExpandPanel(false, true, false);
        }

        #endregion
    }
}
