/*
 * Hosts a WinForms ToolStrip inside a Control so that it can drive a PdfViewer and mirror that
 * viewer's state. InitializeComponent fills correspondedMethods with click handlers first.
 * InitializeItems then builds the items and, for each functional button, records it in
 * toolStripButtonsMap and attaches the matching handler. AssociateToPdfViewer stores the viewer in
 * associatedPdfViewer and subscribes to its ToolStrip events, whose handlers enable, check and
 * fill items as documents open, pages turn and zoom or modes change. Clicks and Enter presses flow
 * the other way through CallViewer, which forwards them to the viewer; RemoveEvent undoes the
 * subscriptions and resets every item.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Drawing;
using System.Resources;
using System.ComponentModel;
using System.Reflection;

namespace Evviria.PDF.Viewer
{
    /// <summary>
    /// PDF toolbar control.
    /// </summary>
    [DisplayName("PdfToolStrip for Evviria PDF Viewer for .NET SDK")]
    [ToolboxBitmap(typeof(PdfToolStrip), "Toolbar.bmp")]
    [ToolboxItem(true)]
    [Description("PdfToolStrip for PDF Viewer for WinForms(Managed).")]
    public partial class PdfToolStrip : Control
    {
        #region Fields

        /// <summary>
        /// Wrapper built by the most recent SetToolStripButtonInToolStripButtons call. Each call
        /// replaces it, so once InitializeItems finishes it holds the wrapper of the find button,
        /// the last one registered. The wrappers that are read later are the ones stored in
        /// toolStripButtonsMap.
        /// </summary>
        private ToolStripButtons toolStripButtons;
        /// <summary>
        /// Maps each registered functionality to its wrapper, whose Button is the toolbar button.
        /// SetToolStripButtonChecked finds buttons here. The open file button is never registered,
        /// so code reaches it only through its own field.
        /// </summary>
        private Dictionary<PdfToolStripFunctionality, ToolStripButtons> toolStripButtonsMap;
        /// <summary>
        /// Click handler for each functionality. It has to be filled before any button is
        /// registered, because registration looks handlers up here by key.
        /// </summary>
        private Dictionary<PdfToolStripFunctionality, EventHandler> correspondedMethods;
        private string language;
        /// <summary>
        /// True from the moment the zoom box gets focus while the left mouse button is down until
        /// the next MouseDown in that box. pageNumberMouseEntered plays the same role for the page
        /// box.
        /// </summary>
        private bool zoomValueMouseEntered;
        private bool pageNumberMouseEntered;
        /// <summary>
        /// The viewer this toolbar drives, or null while detached. RemoveEvent treats a non-null
        /// value as meaning the viewer's events are subscribed.
        /// </summary>
        private PdfViewer associatedPdfViewer;
        /// <summary>
        /// Backing value for ToolStripVisible, whose setter keeps it in step with Control.Visible.
        /// </summary>
        private bool toolStripVisible;
        /// <summary>
        /// Supplies the toolbar bitmaps by name from the ViewerForNET resources. The localized
        /// texts come from languageResourceManager instead.
        /// </summary>
        private ResourceManager resourceManager;
        private ResourceManager languageResourceManager;
        private ToolStripTextBox zoomValueTextBox;
        private ToolStripTextBox pageNumberTextBox;
        private ToolStripLabel totalPagesLabel;
        private ToolStripSeparator separator5;
        private ToolStripDropDownButton zoomLevelsDropDown;
        private ToolStripMenuItem actualSizeMenuItem;
        private ToolStripMenuItem fitPageMenuItem;
        private ToolStripMenuItem fitWidthMenuItem;
        private ToolStripMenuItem fitHeightMenuItem;
        private ToolStripSeparator separator4;
        private ToolStripMenuItem tenPercentMenuItem;
        private ToolStripMenuItem twentyFivePercentMenuItem;
        private ToolStripMenuItem fiftyPercentMenuItem;
        private ToolStripMenuItem seventyFivePercentMenuItem;
        private ToolStripMenuItem hundredPercentMenuItem;
        private ToolStripMenuItem hundredTwentyFivePercentMenuItem;
        private ToolStripMenuItem twoHundredPercentMenuItem;
        private ToolStripMenuItem threeHundredPercentMenuItem;
        private ToolStripMenuItem fourHundredPercentMenuItem;
        private ToolStripMenuItem sixHundredPercentMenuItem;
        private ToolStripMenuItem eightHundredPercentMenuItem;
        private ToolStripMenuItem twelveHundredPercentMenuItem;
        private ToolStripMenuItem sixteenHundredPercentMenuItem;
        private ToolStripMenuItem thirtyTwoHundredPercentMenuItem;
        private ToolStripMenuItem sixtyFourHundredPercentMenuItem;
        private ToolStripSeparator zoomLevelsSeparator;
        private ToolStripSeparator separator3;
        private ToolStripButton previousPageButton;
        private ToolStripButton nextPageButton;
        private ToolStripButton zoomInButton;
        private ToolStripButton zoomOutButton;
        private ToolStripButton marqueeZoomButton;
        private ToolStripButton firstPageButton;
        private ToolStripButton lastPageButton;
        private ToolStripButton rotateClockwiseButton;
        private ToolStripButton rotateCounterClockwiseButton;
        private ToolStripButton singlePageButton;
        private ToolStripButton singleContinuousButton;
        private ToolStripButton twoPageButton;
        private ToolStripButton twoPageContinuousButton;
        private ToolStripButton panButton;
        private ToolStripSeparator separator6;
        private ToolStrip toolStrip;
        private ToolStripButton openFileButton;
        private ToolStripButton previousViewButton;
        private ToolStripButton nextViewButton;
        private ToolStripButton textSelectButton;
        private ToolStripButton imageSelectButton;
        private ToolStripButton printButton;
        private ToolStripButton findButton;
        private ToolStripSeparator separator1;
        private ToolStripSeparator separator2;
        private ToolStripSeparator separator7;

        #endregion

        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="PdfToolStrip"/> class.
        /// </summary>
        public PdfToolStrip()
        {
            // Records whether InitializeComponent finished. The finally block reads it, so a
            // failure disposes the half-built control while the exception still propagates to
            // whoever called the constructor.
            bool initialized = false;
            try
            {
                InitializeComponent();
                initialized = true;
            }
            finally
            {
                if (!initialized)
                {
                    // Calls the base Dispose directly, skipping this class's override. No viewer
                    // can be attached yet, so ReleaseViewer would have nothing to undo.
                    base.Dispose(true);
                }
            }
        }
        #endregion

        /// <summary>
        /// Associates the specified PDF viewer.
        /// </summary>
        /// <param name="pdfViewer">PDF viewer.</param>
        public void AssociateToPdfViewer(PdfViewer pdfViewer)
        {
            // Passing the viewer that is already attached does nothing, so its events are never
            // subscribed twice. Passing null detaches the current viewer, because RemoveEvent
            // clears associatedPdfViewer and no new viewer is stored.
            PdfViewer currentPdfViewer = associatedPdfViewer;
            if (currentPdfViewer != pdfViewer)
            {
                if (null != currentPdfViewer)
                {
                    RemoveEvent();
                }
                if (null != pdfViewer)
                {
                    // The field is set before SetZoomLevelValue, which reads the zoom through
                    // associatedPdfViewer. Only the open button is enabled here. The other items
                    // keep the disabled state left by SetItemsEnabled until the viewer raises
                    // ToolStripPdfDocumentOpened. The zoom box already shows the viewer's zoom,
                    // for example 100% for a factor of 1.
                    associatedPdfViewer = pdfViewer;
                    SetZoomLevelValue();
                    openFileButton.Enabled = true;
                    AddEvent();
                }
            }
        }

        /// <summary>
        /// Disposes the PDF tool strip.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">An <see cref="EventArgs"/> that contains the event data.</param>
        public void DisposePdfToolStrip(System.Object sender, System.EventArgs e)
        {
            // AddEvent subscribes this to the viewer's ToolStripDispose event, so disposing the
            // viewer detaches the toolbar. It only detaches; the control itself stays alive and
            // can be associated again.
            RemoveEvent();
        }

        /// <summary>
        /// The PdfToolStrip object associate with the Form
        /// </summary>
        [Browsable(false)]
        public ToolStrip ToolStrip
        {
            get
            {
                return toolStrip;
            }
            internal set
            {
                // Swaps which ToolStrip is hosted in Controls. The old strip is removed first and
                // the new one is added after the field changes.
                Controls.Remove(toolStrip);
                toolStrip = value;
                Controls.Add(value);
            }
        }

        /// <summary>
        /// Detaches the tool strip from its PDF viewer.
        /// </summary>
        private void ReleaseViewer()
        {
            // Dispose calls this. A second call finds associatedPdfViewer null and does nothing.
            RemoveEvent();
        }

        /// <summary>
        /// Gets or sets a value indicating whether this <see cref="PdfToolStrip"/> is visible.
        /// </summary>
        /// <value><c>true</c> if visible; otherwise, <c>false</c>.</value>
        internal bool ToolStripVisible
        {
            get { return toolStripVisible; }
            // Also sets Control.Visible, so hiding through this property hides the whole control,
            // the hosted ToolStrip included.
            set { toolStripVisible = value; Visible = value; }
        }

        /// <summary>
        /// Gets the fit width menu item.
        /// </summary>
        internal ToolStripMenuItem FitWidthMenuItem
        {
            get { return fitWidthMenuItem; }
        }

        /// <summary>
        /// Gets the fit height menu item.
        /// </summary>
        internal ToolStripMenuItem FitHeightMenuItem
        {
            get { return fitHeightMenuItem; }
        }

        /// <summary>
        /// Removes the event.
        /// </summary>
        internal void RemoveEvent()
        {
            // Everything here runs only while a viewer is attached, so calls after the first do
            // nothing. The toggles are unchecked and every item is disabled, and SetItemsEnabled
            // also empties the page, total and zoom texts. A detached toolbar therefore shows none
            // of the old viewer's state.
            if (associatedPdfViewer != null)
            {
                previousViewButton.Enabled = false;
                nextViewButton.Enabled = false;
                SetToolStripButtonChecked(PdfToolStripFunctionality.SinglePage, false);
                SetToolStripButtonChecked(PdfToolStripFunctionality.SinglePageContinuous, false);
                SetToolStripButtonChecked(PdfToolStripFunctionality.TwoPage, false);
                SetToolStripButtonChecked(PdfToolStripFunctionality.TwoPageContinuous, false);
                SetToolStripButtonChecked(PdfToolStripFunctionality.Pan, false);
                SetToolStripButtonChecked(PdfToolStripFunctionality.TextSelection, false);
                SetToolStripButtonChecked(PdfToolStripFunctionality.MarqueeZoom, false);
                SetItemsEnabled(false);
                // Each unsubscription here must match a subscription in AddEvent. A missing one
                // would leave the old viewer calling this toolbar's handlers after detach.
                associatedPdfViewer.ToolStripPdfDocumentOpened -= OnPdfDocumentOpened;
                associatedPdfViewer.ToolStripPdfDocumentClosed -= OnPdfDocumentClosed;
                associatedPdfViewer.ToolStripPageChanged -= OnPageChanged;
                associatedPdfViewer.ToolStripCursorModeChanged -= OnCursorModeChanged;
                associatedPdfViewer.ToolStripPageModeChanged -= OnPageModeChanged;
                associatedPdfViewer.ToolStripZoomValueChanged -= OnZoomValueChanged;
                associatedPdfViewer.ToolStripViewChanged -= OnViewChanged;
                associatedPdfViewer.ToolStripDispose -= DisposePdfToolStrip;
                // Cleared last, because every unsubscription above goes through this field.
                associatedPdfViewer = null;
            }
        }

        #region Event Handling

        /// <summary>
        /// Handles the Click event of the OpenFile control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">An <see cref="EventArgs"/> that contains the event data.</param>
        private void OpenFile_Click(object sender, EventArgs e)
        {
            // This handler and the ones below route exceptions to the attached viewer's
            // RaiseExceptionOccurred. With no viewer attached, the exception is dropped silently.
            PdfViewer pdfViewer = null;
            try
            {
                pdfViewer = associatedPdfViewer;
                if (null != pdfViewer)
                {
                    pdfViewer.OpenFile(sender, e);
                }
            }
            catch (Exception ex)
            {
                // The field is read again inside the catch. If OpenFile ended with the viewer
                // detached, the exception is dropped instead of being sent to it.
                pdfViewer = associatedPdfViewer;
                if (null != pdfViewer)
                {
                    pdfViewer.RaiseExceptionOccurred(ex);
                }
            }
        }

        /// <summary>
        /// Handles the MouseDown event of the PageNumberTextBox control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="System.Windows.Forms.MouseEventArgs"/> instance containing the event data.</param>
        private void PageNumberTextBox_MouseDown(object sender, MouseEventArgs e)
        {
            PdfViewer pdfViewer = null;
            try
            {
                // Acts only on the first MouseDown after a left-click gave focus. Selecting
                // everything again keeps the whole number selected despite the click. Clearing the
                // flag lets later clicks in the box place the caret normally.
                if (pageNumberMouseEntered)
                {
                    pageNumberTextBox.SelectAll();
                    pageNumberMouseEntered = false;
                }
            }
            catch (Exception ex)
            {
                pdfViewer = associatedPdfViewer;
                if (null != pdfViewer)
                {
                    pdfViewer.RaiseExceptionOccurred(ex);
                }
            }
        }

        /// <summary>
        /// Handles the Enter event of the PageNumberTextBox control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">An <see cref="EventArgs"/> that contains the event data.</param>
        private void PageNumberTextBox_Enter(object sender, EventArgs e)
        {
            PdfViewer pdfViewer = null;
            try
            {
                // Selecting all on focus means a typed number replaces the old one.
                // Control.MouseButtons reports the buttons held at this moment, so the flag is set
                // only when a left-click brought focus, not when Tab did.
                pageNumberTextBox.SelectAll();
                if (MouseButtons == MouseButtons.Left)
                {
                    pageNumberMouseEntered = true;
                }
            }
            catch (Exception ex)
            {
                pdfViewer = associatedPdfViewer;
                if (null != pdfViewer)
                {
                    pdfViewer.RaiseExceptionOccurred(ex);
                }
            }
        }

        /// <summary>
        /// Handles the MouseDown event of the ZoomValueTextBox control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="System.Windows.Forms.MouseEventArgs"/> instance containing the event data.</param>
        private void ZoomValueTextBox_MouseDown(object sender, MouseEventArgs e)
        {
            PdfViewer pdfViewer = null;
            try
            {
                // Same one-time reselection as the page box, driven by zoomValueMouseEntered,
                // which ZoomValueTextBox_Enter sets.
                if (zoomValueMouseEntered)
                {
                    zoomValueTextBox.SelectAll();
                    zoomValueMouseEntered = false;
                }
            }
            catch (Exception ex)
            {
                pdfViewer = associatedPdfViewer;
                if (null != pdfViewer)
                {
                    pdfViewer.RaiseExceptionOccurred(ex);
                }
            }
        }

        /// <summary>
        /// Runs an action on the associated viewer; an exception goes to its RaiseExceptionOccurred.
        /// </summary>
        /// <param name="action">The action.</param>
        private void CallViewer(Action<PdfViewer> action)
        {
            // The field is copied before the try, so the catch reports to the same viewer the
            // action ran on. Inside the try only the action can throw, and it runs only when
            // pdfViewer is non-null, so the catch is reached only with a viewer in hand. With no
            // viewer attached the action is skipped and nothing happens.
            PdfViewer pdfViewer = associatedPdfViewer;
            try
            {
                if (null != pdfViewer)
                {
                    action(pdfViewer);
                }
            }
            catch (Exception ex)
            {
                pdfViewer.RaiseExceptionOccurred(ex);
            }
        }

        private void FirstPage_Click(object sender, EventArgs e)
        {
            // Page indexes passed to GoToPage are zero-based. This sends 0, and LastPage_Click
            // sends PageCount - 1, for example 9 for a ten-page document.
            CallViewer(v => v.GoToPage(0));
        }

        private void PreviousPage_Click(object sender, EventArgs e)
        {
            // Sends CurrentPageIndex - 1, for example 2 when the index is 3. At index 0 this would
            // be -1, and OnPageChanged disables this button there.
            CallViewer(v => v.GoToPage(v.CurrentPageIndex - 1));
        }

        private void NextPage_Click(object sender, EventArgs e)
        {
            // Sends CurrentPageIndex + 1. On the last page that would equal PageCount, and
            // OnPageChanged disables this button there.
            CallViewer(v => v.GoToPage(v.CurrentPageIndex + 1));
        }

        private void LastPage_Click(object sender, EventArgs e)
        {
            CallViewer(v => v.GoToPage(v.PageCount - 1));
        }

        private void ZoomIn_Click(object sender, EventArgs e)
        {
            // ZoomStep takes a direction: 1 zooms in here, and ZoomOut_Click passes -1.
            CallViewer(v => v.ZoomStep(1));
        }

        private void ZoomOut_Click(object sender, EventArgs e)
        {
            CallViewer(v => v.ZoomStep(-1));
        }

        private void MarqueeZoom_Click(object sender, EventArgs e)
        {
            // Only sets the viewer's cursor mode. The buttons' check marks are set by
            // OnCursorModeChanged from the viewer's CursorMode, not here.
            CallViewer(v => v.CursorMode = ToolStripCursorType.MarqueeZoom);
        }

        private void Pan_Click(object sender, EventArgs e)
        {
            CallViewer(v => v.CursorMode = ToolStripCursorType.Pan);
        }

        private void TextSelection_Click(object sender, EventArgs e)
        {
            CallViewer(v => v.CursorMode = ToolStripCursorType.TextSelection);
        }

        private void RotateClockwise_Click(object sender, EventArgs e)
        {
            // Rotate(true) turns clockwise and Rotate(false) counterclockwise, as these two
            // handlers pair them.
            CallViewer(v => v.Rotate(true));
        }

        private void RotateCounterClockwise_Click(object sender, EventArgs e)
        {
            CallViewer(v => v.Rotate(false));
        }

        private void SinglePage_Click(object sender, EventArgs e)
        {
            // Like the cursor buttons, the layout buttons only set the viewer's mode.
            // OnPageModeChanged checks the button that matches the viewer's PageDisplayMode.
            CallViewer(v => v.PageDisplayMode = PageDisplayMode.SinglePage);
        }

        private void SinglePageContinuous_Click(object sender, EventArgs e)
        {
            CallViewer(v => v.PageDisplayMode = PageDisplayMode.SinglePageContinuous);
        }

        private void TwoPage_Click(object sender, EventArgs e)
        {
            // The two-page buttons map to the viewer's TwoUp and TwoUpContinuous modes.
            CallViewer(v => v.PageDisplayMode = PageDisplayMode.TwoUp);
        }

        private void TwoPageContinuous_Click(object sender, EventArgs e)
        {
            CallViewer(v => v.PageDisplayMode = PageDisplayMode.TwoUpContinuous);
        }

        private void PreviousView_Click(object sender, EventArgs e)
        {
            // GoToView takes a step, -1 to go back and 1 to go forward. OnViewChanged enables each
            // button only when the viewer reports a view in that direction.
            CallViewer(v => v.GoToView(-1));
        }

        private void NextView_Click(object sender, EventArgs e)
        {
            CallViewer(v => v.GoToView(1));
        }

        private void Print_Click(object sender, EventArgs e)
        {
            CallViewer(v => v.Print());
        }

        private void Find_Click(object sender, EventArgs e)
        {
            CallViewer(v => v.ShowFindDialog());
        }

        /// <summary>
        /// Handles the Click event of the zoom levels' menu items: the fit and actual size items,
        /// and the percent items found by their Text.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">An <see cref="EventArgs"/> that contains the event data.</param>
        private void ZoomLevelMenuItem_Click(object sender, EventArgs e)
        {
            // The cast relies on this handler being attached only to items of the zoom drop down,
            // which SetDropDown does.
            ToolStripItem item = (ToolStripItem)sender;
            CallViewer(v =>
            {
                // Items are matched by reference before any Text is parsed. The fit and actual
                // size items therefore work whatever localized text SetLanguage gave them.
                if (item == actualSizeMenuItem)
                {
                    v.SetZoom(Zoom.ActualSize, 1f);
                }
                else if (item == fitPageMenuItem || item == fitWidthMenuItem || item == fitHeightMenuItem)
                {
                    // The fit modes pass the current ZoomFactor as the second argument. Actual
                    // size passes 1, which is 100%.
                    v.SetZoom(item == fitPageMenuItem ? Zoom.FitPage : item == fitWidthMenuItem ? Zoom.FitWidth : Zoom.FitHeight, v.ZoomFactor);
                }
                else
                {
                    // SetDropDown gives percent items digits followed by %. For example 125% trims
                    // to 125 and gives a factor of 1.25. Text in another format would make
                    // float.Parse throw, and CallViewer would pass that exception to the viewer.
                    v.SetZoom(Zoom.ZoomPercent, float.Parse(item.Text.TrimEnd('%')) / 100f);
                }
            });
        }

        /// <summary>
        /// Goes to the page typed in the page box on Enter; a number out of range puts the
        /// current page back.
        /// </summary>
        private void PageNumberTextBox_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Enter)
            {
                // SuppressKeyPress stops the Enter key from reaching the text box as a key press.
                e.SuppressKeyPress = true;
                int page;
                // Parsing happens inside the lambda, so the range check uses the live PageCount.
                // Because of the short-circuit, page is read only after TryParse succeeds. With 10
                // pages, typing 4 goes to index 3, while 0, 11 or abc all send CurrentPageIndex.
                CallViewer(v => v.GoToPage(int.TryParse(pageNumberTextBox.Text, out page) && page >= 1 && page <= v.PageCount ? page - 1 : v.CurrentPageIndex));
            }
        }

        /// <summary>
        /// Zooms to the percent typed in the zoom box on Enter; text that is no number puts the
        /// zoom back.
        /// </summary>
        private void ZoomValueTextBox_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Enter)
            {
                e.SuppressKeyPress = true;
                float percent;
                // Parsing runs before any viewer check. Trim and then TrimEnd turn " 150% " into
                // 150, a factor of 1.5. A space before the % still parses, because float.TryParse
                // accepts trailing white space by default. Zero, negative numbers and text that is
                // no number count as invalid. Parsing uses the current culture, the same culture
                // SetZoomLevelValue formats with.
                bool valid = float.TryParse(zoomValueTextBox.Text.Trim().TrimEnd('%'), out percent) && percent > 0;
                CallViewer(v =>
                {
                    if (valid)
                    {
                        v.SetZoom(Zoom.ZoomPercent, percent / 100f);
                    }
                    else
                    {
                        // Invalid text is replaced with the viewer's current zoom. With no viewer
                        // attached the lambda never runs, so the typed text stays in the box.
                        SetZoomLevelValue();
                    }
                });
            }
        }

        private void OnPdfDocumentOpened(object sender, EventArgs e)
        {
            // All items are enabled first, and the replayed handlers below then disable or check
            // the ones that depend on state. In the reverse order, enabling would undo
            // OnPageChanged's disabling of the page buttons. The label shows the count as, for
            // example, "/ 12".
            SetItemsEnabled(true);
            totalPagesLabel.Text = "/ " + associatedPdfViewer.PageCount;
            // Replaying each change handler with the open event's arguments brings the page box,
            // check marks, zoom box and view buttons in line with the new document in one pass.
            OnPageChanged(sender, e);
            OnCursorModeChanged(sender, e);
            OnPageModeChanged(sender, e);
            OnZoomValueChanged(sender, e);
            OnViewChanged(sender, e);
        }

        private void OnPdfDocumentClosed(object sender, EventArgs e)
        {
            // Blanks the toolbar the same way detaching does, but turns the open button back on so
            // another file can be opened through the viewer that is still attached.
            SetItemsEnabled(false);
            openFileButton.Enabled = true;
        }

        /// <summary>
        /// Shows the current page and enables the page buttons that can move.
        /// </summary>
        private void OnPageChanged(object sender, EventArgs e)
        {
            PdfViewer pdfViewer = associatedPdfViewer;
            // The PageCount guard leaves the box untouched when the document has no pages. With 5
            // pages, index 0 shows 1 with first and previous disabled, and index 4 shows 5 with
            // next and last disabled. With 1 page all four are disabled.
            if (null != pdfViewer && pdfViewer.PageCount > 0)
            {
                int page = pdfViewer.CurrentPageIndex;
                pageNumberTextBox.Text = (page + 1).ToString();
                firstPageButton.Enabled = previousPageButton.Enabled = page > 0;
                nextPageButton.Enabled = lastPageButton.Enabled = page < pdfViewer.PageCount - 1;
            }
        }

        private void OnCursorModeChanged(object sender, EventArgs e)
        {
            // At most one of the three tools ends up checked. A mode other than these three, such
            // as NoCursor, unchecks all of them.
            ToolStripCursorType cursorMode = associatedPdfViewer.CursorMode;
            SetToolStripButtonChecked(PdfToolStripFunctionality.Pan, cursorMode == ToolStripCursorType.Pan);
            SetToolStripButtonChecked(PdfToolStripFunctionality.TextSelection, cursorMode == ToolStripCursorType.TextSelection);
            SetToolStripButtonChecked(PdfToolStripFunctionality.MarqueeZoom, cursorMode == ToolStripCursorType.MarqueeZoom);
        }

        private void OnPageModeChanged(object sender, EventArgs e)
        {
            // Checks the layout button that matches the viewer's mode and unchecks the other
            // three.
            PageDisplayMode mode = associatedPdfViewer.PageDisplayMode;
            SetToolStripButtonChecked(PdfToolStripFunctionality.SinglePage, mode == PageDisplayMode.SinglePage);
            SetToolStripButtonChecked(PdfToolStripFunctionality.SinglePageContinuous, mode == PageDisplayMode.SinglePageContinuous);
            SetToolStripButtonChecked(PdfToolStripFunctionality.TwoPage, mode == PageDisplayMode.TwoUp);
            SetToolStripButtonChecked(PdfToolStripFunctionality.TwoPageContinuous, mode == PageDisplayMode.TwoUpContinuous);
        }

        private void OnZoomValueChanged(object sender, EventArgs e)
        {
            SetZoomLevelValue();
        }

        private void OnViewChanged(object sender, EventArgs e)
        {
            // The viewer's CanGoToPreviousView and CanGoToNextView set the two history buttons
            // directly.
            previousViewButton.Enabled = associatedPdfViewer.CanGoToPreviousView;
            nextViewButton.Enabled = associatedPdfViewer.CanGoToNextView;
        }

        /// <summary>
        /// Shows the viewer's zoom in the zoom box, rounded by FormatZoomValue.
        /// </summary>
        private void SetZoomLevelValue()
        {
            // For example, a ZoomFactor of 0.0815 shows 8.15%. The float is formatted with the
            // current culture, so a comma-decimal culture shows 8,15%, which
            // ZoomValueTextBox_KeyDown parses back with that same culture. This dereferences
            // associatedPdfViewer.
            zoomValueTextBox.Text = FormatZoomValue(associatedPdfViewer.ZoomFactor) + "%";
        }

        /// <summary>
        /// Enables or disables the items that need an open document; disabled, the boxes are
        /// emptied.
        /// </summary>
        /// <param name="value"><c>true</c> to enable.</param>
        private void SetItemsEnabled(bool value)
        {
            // Items holds every item on the strip, including those shown in the overflow menu.
            // Separators, the label, both boxes, the drop down and the open button are switched
            // along with the buttons.
            foreach (ToolStripItem item in toolStrip.Items)
            {
                item.Enabled = value;
            }
            if (!value)
            {
                // On disable the page box, total label and zoom box are emptied, and that blank
                // state is how the toolbar shows that no document is open.
                pageNumberTextBox.Text = string.Empty;
                totalPagesLabel.Text = string.Empty;
                zoomValueTextBox.Text = string.Empty;
            }
        }

        private void SetToolStripButtonChecked(PdfToolStripFunctionality functionality, bool value)
        {
            // The map indexer throws KeyNotFoundException for a functionality that has no
            // registered button. Every toggle this class passes is registered in InitializeItems.
            toolStripButtonsMap[functionality].Button.Checked = value;
        }

        #endregion

        /// <summary>
        /// Handles the FormatZoomValue.
        /// </summary>
        /// <param name="zoomValue">ZoomValue.</param>
        /// <returns>returns a valid zoom value</returns>
        private float FormatZoomValue(float zoomValue)
        {
            // This converts a zoom factor to a percent and rounds it by size. Below 10% it keeps 2
            // decimals, between 10 and 100 it keeps 1, otherwise none. For example, 0.07234 gives
            // 7.23, 0.4567 gives 45.7, and 1.2549 gives 125.
            // The multiplication is done in double, so float error in zoomValue is not made worse
            // before rounding.
            double tempValue = zoomValue * 100d;
            // A value of exactly 10 fails both tests and takes the last branch, which still gives
            // 10. Values of 100 and more round to whole numbers. Zero stays 0. Math.Round rounds
            // exact midpoints to the even digit by default.
            if (tempValue < 10)
            {
                zoomValue = (float)Math.Round(tempValue, 2);
            }
            else if ((tempValue < 100) && (tempValue > 10))
            {
                zoomValue = (float)Math.Round(tempValue, 1);
            }
            else
            {
                zoomValue = (float)Math.Round(tempValue, 0);
            }

            // The result is a percent, not a factor; SetZoomLevelValue appends the % sign.
            return zoomValue;
        }

        /// <summary>
        /// Method to add events after associated with PdfViewer.
        /// </summary>
        private void AddEvent()
        {
            // Only AssociateToPdfViewer calls this, after associatedPdfViewer has changed to a new
            // viewer, so each viewer is subscribed once. The events listed here must stay the same
            // as the ones RemoveEvent unsubscribes.
            associatedPdfViewer.ToolStripPdfDocumentOpened += OnPdfDocumentOpened;
            associatedPdfViewer.ToolStripPdfDocumentClosed += OnPdfDocumentClosed;
            associatedPdfViewer.ToolStripPageChanged += OnPageChanged;
            associatedPdfViewer.ToolStripCursorModeChanged += OnCursorModeChanged;
            associatedPdfViewer.ToolStripPageModeChanged += OnPageModeChanged;
            associatedPdfViewer.ToolStripZoomValueChanged += OnZoomValueChanged;
            associatedPdfViewer.ToolStripViewChanged += OnViewChanged;
            associatedPdfViewer.ToolStripDispose += DisposePdfToolStrip;
        }

        /// <summary>
        /// Initializes the control.
        /// </summary>
        private void InitializeComponent()
        {
            language = "en-US";
            zoomValueMouseEntered = false;
            pageNumberMouseEntered = false;

            Size = new System.Drawing.Size(100, 35);
            MinimumSize = new System.Drawing.Size(40, 35);
            Anchor = AnchorStyles.Top | AnchorStyles.Left;

            resourceManager = new ResourceManager("Evviria.PDF.Viewer.ViewerForNET", Assembly.GetExecutingAssembly());

            toolStripButtonsMap = new Dictionary<PdfToolStripFunctionality, ToolStripButtons>();
            correspondedMethods = new Dictionary<PdfToolStripFunctionality, System.EventHandler>();
            CreateCorrespondedMethodsSortedList();
            InitializeItems();
        }

        /// <summary>
        /// Creates and lays out the tool strip items.
        /// </summary>
        private void InitializeItems()
        {
            #region GUI

            // Every item object is created before any is configured, so the AddRange call and the
            // handler wiring below can refer to any of them.
            this.toolStrip = new ToolStrip();
            this.pageNumberTextBox = new ToolStripTextBox();
            this.zoomValueTextBox = new ToolStripTextBox();
            this.totalPagesLabel = new ToolStripLabel();
            this.separator5 = new ToolStripSeparator();
            this.zoomLevelsDropDown = new ToolStripDropDownButton();
            this.actualSizeMenuItem = new ToolStripMenuItem();
            this.fitPageMenuItem = new ToolStripMenuItem();
            this.fitWidthMenuItem = new ToolStripMenuItem();
            this.fitHeightMenuItem = new ToolStripMenuItem();
            this.separator4 = new ToolStripSeparator();
            this.zoomLevelsSeparator = new ToolStripSeparator();
            this.separator3 = new ToolStripSeparator();
            this.separator6 = new ToolStripSeparator();
            this.tenPercentMenuItem = new ToolStripMenuItem();
            this.twentyFivePercentMenuItem = new ToolStripMenuItem();
            this.fiftyPercentMenuItem = new ToolStripMenuItem();
            this.seventyFivePercentMenuItem = new ToolStripMenuItem();
            this.hundredPercentMenuItem = new ToolStripMenuItem();
            this.hundredTwentyFivePercentMenuItem = new ToolStripMenuItem();
            this.twoHundredPercentMenuItem = new ToolStripMenuItem();
            this.threeHundredPercentMenuItem = new ToolStripMenuItem();
            this.fourHundredPercentMenuItem = new ToolStripMenuItem();
            this.sixHundredPercentMenuItem = new ToolStripMenuItem();
            this.eightHundredPercentMenuItem = new ToolStripMenuItem();
            this.twelveHundredPercentMenuItem = new ToolStripMenuItem();
            this.sixteenHundredPercentMenuItem = new ToolStripMenuItem();
            this.thirtyTwoHundredPercentMenuItem = new ToolStripMenuItem();
            this.sixtyFourHundredPercentMenuItem = new ToolStripMenuItem();
            this.openFileButton = new ToolStripButton();
            this.previousPageButton = new ToolStripButton();
            this.nextPageButton = new ToolStripButton();
            this.zoomInButton = new ToolStripButton();
            this.zoomOutButton = new ToolStripButton();
            this.marqueeZoomButton = new ToolStripButton();
            this.firstPageButton = new ToolStripButton();
            this.lastPageButton = new ToolStripButton();
            this.rotateClockwiseButton = new ToolStripButton();
            this.rotateCounterClockwiseButton = new ToolStripButton();
            this.panButton = new ToolStripButton();
            this.singlePageButton = new ToolStripButton();
            this.singleContinuousButton = new ToolStripButton();
            this.twoPageButton = new ToolStripButton();
            this.twoPageContinuousButton = new ToolStripButton();
            this.previousViewButton = new ToolStripButton();
            this.nextViewButton = new ToolStripButton();
            this.textSelectButton = new ToolStripButton();
            this.imageSelectButton = new ToolStripButton();
            this.printButton = new ToolStripButton();
            this.findButton = new ToolStripButton();
            this.separator1 = new ToolStripSeparator();
            this.separator2 = new ToolStripSeparator();
            this.separator7 = new ToolStripSeparator();
            // Layout stays suspended until ResumeLayout at the end, so the many size and item
            // changes don't each trigger a layout pass.
            this.SuspendLayout();
            // 
            // ToolStrip
            // 
            this.toolStrip.BackColor = SystemColors.MenuBar;
            // AutoSize lets the strip size itself to fit its items.
            this.toolStrip.AutoSize = true;
            // The order of this array is the left-to-right order of the items on the toolbar.
            this.toolStrip.Items.AddRange(new ToolStripItem[] { this.openFileButton, 
            this.separator1, this.printButton, this.separator2, this.firstPageButton, this.previousPageButton, this.nextPageButton, this.lastPageButton, 
            this.pageNumberTextBox, this.totalPagesLabel, this.previousViewButton, this.nextViewButton, 
            this.separator3, this.panButton, this.textSelectButton, this.separator4, this.zoomValueTextBox, this.zoomLevelsDropDown, 
            this.zoomInButton, this.zoomOutButton, this.marqueeZoomButton, this.separator5, this.rotateClockwiseButton, this.rotateCounterClockwiseButton, 
            this.separator6, this.singlePageButton, this.singleContinuousButton, this.twoPageButton, this.twoPageContinuousButton, this.separator7, this.findButton});
            this.toolStrip.RenderMode = ToolStripRenderMode.Professional;
            this.toolStrip.Dock = DockStyle.Top;
            this.toolStrip.Location = new System.Drawing.Point(0, 0);
            // The strip is drawn by ToolstripRendererForPdfToolStrip, which is given the strip it
            // renders.
            this.toolStrip.Renderer = new ToolstripRendererForPdfToolStrip(this.toolStrip);
            // With CanOverflow on, items marked Overflow AsNeeded move into the overflow menu when
            // the strip is too narrow. Items marked Never stay on the strip: open, print, both
            // boxes, the total label and the zoom drop down.
            this.toolStrip.CanOverflow = true;
            // AllowItemReorder lets the user drag items to new places while holding Alt, so the
            // order on screen can drift from the AddRange order.
            this.toolStrip.AllowItemReorder = true;
            this.toolStrip.GripStyle = ToolStripGripStyle.Hidden;
            this.toolStrip.Name = "ViewerToolbar";

            // Add the toolstrip to the control.
            this.Controls.Add(this.toolStrip);

            // 
            // ZoomValueTextBox
            // 

            this.zoomValueTextBox.Size = new System.Drawing.Size(50, 35);
            // Mono lays a ToolStripTextBox out at its text box's preferred width, no width at all.
            this.zoomValueTextBox.TextBox.MinimumSize = new System.Drawing.Size(50, 0);
            // The zoom and page boxes never overflow, so a page or zoom can be typed at any
            // toolbar width.
            this.zoomValueTextBox.Overflow = ToolStripItemOverflow.Never;
            this.zoomValueTextBox.TextBoxTextAlign = HorizontalAlignment.Center;
            this.zoomValueTextBox.Name = PdfToolStripItems.ZoomValueTextBox;
            // KeyDown applies the typed zoom on Enter. MouseDown and Enter work together so that a
            // click that focuses the box selects all of its text.
            this.zoomValueTextBox.KeyDown += ZoomValueTextBox_KeyDown;
            this.zoomValueTextBox.MouseDown += ZoomValueTextBox_MouseDown;
            this.zoomValueTextBox.Enter += ZoomValueTextBox_Enter;

            // 
            // PageNumberTextBox
            // 
            this.pageNumberTextBox.Size = new System.Drawing.Size(35, 15);
            // The page box gets the same treatment as the zoom box, with a minimum width of 35
            // pixels.
            this.pageNumberTextBox.TextBox.MinimumSize = new System.Drawing.Size(35, 0);
            this.pageNumberTextBox.Overflow = ToolStripItemOverflow.Never;
            this.pageNumberTextBox.TextBoxTextAlign = HorizontalAlignment.Center;
            this.pageNumberTextBox.Name = PdfToolStripItems.PageNumberTextBox;
            this.pageNumberTextBox.KeyDown += PageNumberTextBox_KeyDown;
            this.pageNumberTextBox.MouseDown += PageNumberTextBox_MouseDown;
            this.pageNumberTextBox.Enter += PageNumberTextBox_Enter;

            this.totalPagesLabel.Size = new System.Drawing.Size(35, 40);
            this.totalPagesLabel.Overflow = ToolStripItemOverflow.Never;
            // The label stays empty until a document opens, when OnPdfDocumentOpened writes the
            // total page count into it.
            this.totalPagesLabel.Name = PdfToolStripItems.TotalPages;

            // SetDropDown attaches ZoomLevelMenuItem_Click to every item of the drop down and sets
            // the percent texts that handler parses.
            this.SetDropDown();

            #region  Tool_Items

            // 
            // PreviousPage
            // 
            this.previousPageButton.DisplayStyle = ToolStripItemDisplayStyle.Image;
            // AutoSize is off so the fixed 40 by 35 size holds, and ImageScaling None draws the
            // bitmap at its own size within it. The buttons below repeat this pattern.
            this.previousPageButton.AutoSize = false;
            this.previousPageButton.ImageScaling = ToolStripItemImageScaling.None;
            this.previousPageButton.Image = (System.Drawing.Image)resourceManager.GetObject("prevPage");
            this.previousPageButton.ImageAlign = ContentAlignment.MiddleCenter;
            this.previousPageButton.Size = new Size(40, 35);
            // Starts disabled, and SetItemsEnabled(false) at the end of InitializeItems disables
            // every item as well.
            this.previousPageButton.Enabled = false;
            this.previousPageButton.Overflow = ToolStripItemOverflow.AsNeeded;
            this.previousPageButton.Margin = new Padding(0, 1, 0, 2);
            // Pixels of pure green (0, 255, 0) in the bitmap are drawn transparent. The view
            // buttons use white and the print button uses black for this instead.
            this.previousPageButton.ImageTransparentColor = System.Drawing.Color.FromArgb(0, 255, 0);
            this.previousPageButton.Name = PdfToolStripItems.PreviousPage;
            // Stores the button in toolStripButtonsMap under its functionality and attaches its
            // click handler from correspondedMethods.
            SetToolStripButtonInToolStripButtons(PdfToolStripFunctionality.PreviousPage, this.previousPageButton);

            // 
            // firstPage
            // 
            this.firstPageButton.AutoSize = false;
            this.firstPageButton.Image = (System.Drawing.Image)resourceManager.GetObject("firstPage");
            this.firstPageButton.ImageScaling = ToolStripItemImageScaling.None;
            this.firstPageButton.DisplayStyle = ToolStripItemDisplayStyle.Image;
            this.firstPageButton.ImageAlign = ContentAlignment.MiddleCenter;
            this.firstPageButton.Size = new Size(40, 35);
            this.firstPageButton.Enabled = false;
            this.firstPageButton.Overflow = ToolStripItemOverflow.AsNeeded;
            this.firstPageButton.Margin = new System.Windows.Forms.Padding(0, 1, 0, 2);
            this.firstPageButton.ImageTransparentColor = System.Drawing.Color.FromArgb(0, 255, 0);
            this.firstPageButton.Name = PdfToolStripItems.FirstPage;
            SetToolStripButtonInToolStripButtons(PdfToolStripFunctionality.FirstPage, this.firstPageButton);

            // 
            // lastPage
            // 
            this.lastPageButton.AutoSize = false;
            this.lastPageButton.Image = (System.Drawing.Image)resourceManager.GetObject("lastPage");
            this.lastPageButton.ImageScaling = ToolStripItemImageScaling.None;
            this.lastPageButton.DisplayStyle = ToolStripItemDisplayStyle.Image;
            this.lastPageButton.ImageAlign = ContentAlignment.MiddleCenter;
            this.lastPageButton.Size = new Size(40, 35);
            this.lastPageButton.Overflow = ToolStripItemOverflow.AsNeeded;
            this.lastPageButton.Margin = new System.Windows.Forms.Padding(0, 1, 0, 2);
            this.lastPageButton.ImageTransparentColor = System.Drawing.Color.FromArgb(0, 255, 0);
            this.lastPageButton.Name = PdfToolStripItems.LastPage;
            SetToolStripButtonInToolStripButtons(PdfToolStripFunctionality.LastPage, this.lastPageButton);

            // 
            // nextPage
            // 
            this.nextPageButton.AutoSize = false;
            this.nextPageButton.Image = (System.Drawing.Image)resourceManager.GetObject("nextPage");
            this.nextPageButton.ImageScaling = ToolStripItemImageScaling.None;
            this.nextPageButton.DisplayStyle = ToolStripItemDisplayStyle.Image;
            this.nextPageButton.ImageAlign = ContentAlignment.MiddleCenter;
            this.nextPageButton.Size = new Size(40, 35);
            this.nextPageButton.Overflow = ToolStripItemOverflow.AsNeeded;
            this.nextPageButton.Margin = new System.Windows.Forms.Padding(0, 1, 0, 2);
            this.nextPageButton.ImageTransparentColor = System.Drawing.Color.FromArgb(0, 255, 0);
            this.nextPageButton.Name = PdfToolStripItems.NextPage;
            SetToolStripButtonInToolStripButtons(PdfToolStripFunctionality.NextPage, this.nextPageButton);

            //
            // separator
            //
            this.separator4.Size = new Size(6, 25);

            // 
            // zoomIn
            // 
            this.zoomInButton.AutoSize = false;
            this.zoomInButton.Image = (System.Drawing.Image)resourceManager.GetObject("zoomIn");
            this.zoomInButton.ImageScaling = ToolStripItemImageScaling.None;
            this.zoomInButton.DisplayStyle = ToolStripItemDisplayStyle.Image;
            this.zoomInButton.ImageAlign = ContentAlignment.MiddleCenter;
            this.zoomInButton.Size = new Size(40, 35);
            this.zoomInButton.Overflow = ToolStripItemOverflow.AsNeeded;
            this.zoomInButton.Margin = new System.Windows.Forms.Padding(0, 1, 0, 2);
            this.zoomInButton.ImageTransparentColor = System.Drawing.Color.FromArgb(0, 255, 0);
            this.zoomInButton.Name = PdfToolStripItems.ZoomIn;
            SetToolStripButtonInToolStripButtons(PdfToolStripFunctionality.ZoomIn, this.zoomInButton);

            // 
            // zoomOut
            // 
            this.zoomOutButton.AutoSize = false;
            this.zoomOutButton.Image = (System.Drawing.Image)resourceManager.GetObject("zoomOut");
            this.zoomOutButton.ImageScaling = ToolStripItemImageScaling.None;
            this.zoomOutButton.DisplayStyle = ToolStripItemDisplayStyle.Image;
            this.zoomOutButton.ImageAlign = ContentAlignment.MiddleCenter;
            this.zoomOutButton.Size = new Size(40, 35);
            this.zoomOutButton.Overflow = ToolStripItemOverflow.AsNeeded;
            this.zoomOutButton.Margin = new System.Windows.Forms.Padding(0, 1, 0, 2);
            this.zoomOutButton.ImageTransparentColor = System.Drawing.Color.FromArgb(0, 255, 0);
            this.zoomOutButton.Name = PdfToolStripItems.ZoomOut;
            SetToolStripButtonInToolStripButtons(PdfToolStripFunctionality.ZoomOut, this.zoomOutButton);

            // 
            // MarqueeZoom
            // 
            this.marqueeZoomButton.AutoSize = false;
            // Resource names need not match field names, as MarqueeZoom24 shows.
            // ResourceManager.GetObject returns null for a name it doesn't have, which leaves the
            // button without an image.
            this.marqueeZoomButton.Image = (System.Drawing.Image)resourceManager.GetObject("MarqueeZoom24");
            this.marqueeZoomButton.ImageScaling = ToolStripItemImageScaling.None;
            this.marqueeZoomButton.DisplayStyle = ToolStripItemDisplayStyle.Image;
            this.marqueeZoomButton.ImageAlign = ContentAlignment.MiddleCenter;
            this.marqueeZoomButton.Size = new Size(40, 35);
            this.marqueeZoomButton.Overflow = ToolStripItemOverflow.AsNeeded;
            this.marqueeZoomButton.Margin = new System.Windows.Forms.Padding(0, 1, 0, 2);
            this.marqueeZoomButton.ImageTransparentColor = System.Drawing.Color.FromArgb(0, 255, 0);
            this.marqueeZoomButton.Name = PdfToolStripItems.MarqueeZoom;
            SetToolStripButtonInToolStripButtons(PdfToolStripFunctionality.MarqueeZoom, this.marqueeZoomButton);

            // 
            // rotateClockwise
            // 
            this.rotateClockwiseButton.AutoSize = false;
            this.rotateClockwiseButton.Image = (System.Drawing.Image)resourceManager.GetObject("rotateClockwise");
            this.rotateClockwiseButton.ImageScaling = ToolStripItemImageScaling.None;
            this.rotateClockwiseButton.DisplayStyle = ToolStripItemDisplayStyle.Image;
            this.rotateClockwiseButton.ImageAlign = ContentAlignment.MiddleCenter;
            this.rotateClockwiseButton.Size = new Size(40, 35);
            this.rotateClockwiseButton.Overflow = ToolStripItemOverflow.AsNeeded;
            this.rotateClockwiseButton.Margin = new System.Windows.Forms.Padding(0, 1, 0, 2);
            this.rotateClockwiseButton.ImageTransparentColor = System.Drawing.Color.FromArgb(0, 255, 0);
            this.rotateClockwiseButton.Name = PdfToolStripItems.RotateClockwise;
            SetToolStripButtonInToolStripButtons(PdfToolStripFunctionality.RotateClockwise, this.rotateClockwiseButton);

            // 
            // rotateCounterClockwise
            // 
            this.rotateCounterClockwiseButton.AutoSize = false;
            this.rotateCounterClockwiseButton.Image = (System.Drawing.Image)resourceManager.GetObject("rotateCounterClockwise");
            this.rotateCounterClockwiseButton.ImageScaling = ToolStripItemImageScaling.None;
            this.rotateCounterClockwiseButton.DisplayStyle = ToolStripItemDisplayStyle.Image;
            this.rotateCounterClockwiseButton.ImageAlign = ContentAlignment.MiddleCenter;
            this.rotateCounterClockwiseButton.Size = new Size(40, 35);
            this.rotateCounterClockwiseButton.Overflow = ToolStripItemOverflow.AsNeeded;
            this.rotateCounterClockwiseButton.Margin = new System.Windows.Forms.Padding(0, 1, 0, 2);
            this.rotateCounterClockwiseButton.ImageTransparentColor = System.Drawing.Color.FromArgb(0, 255, 0);
            this.rotateCounterClockwiseButton.Name = PdfToolStripItems.RotateCounterClockwise;
            SetToolStripButtonInToolStripButtons(PdfToolStripFunctionality.RotateCounterClockwise, this.rotateCounterClockwiseButton);

            // 
            // handTool
            // 
            this.panButton.AutoSize = false;
            this.panButton.Image = (System.Drawing.Image)resourceManager.GetObject("handTool");
            this.panButton.ImageScaling = ToolStripItemImageScaling.None;
            this.panButton.ImageTransparentColor = System.Drawing.Color.FromArgb(0, 255, 0);
            this.panButton.DisplayStyle = ToolStripItemDisplayStyle.Image;
            this.panButton.ImageAlign = ContentAlignment.MiddleCenter;
            this.panButton.Size = new Size(40, 35);
            this.panButton.Overflow = ToolStripItemOverflow.AsNeeded;
            this.panButton.Margin = new System.Windows.Forms.Padding(0, 1, 0, 2);
            this.panButton.Name = PdfToolStripItems.Pan;
            // The pan and text select buttons act as toggles. OnCursorModeChanged sets their
            // Checked state, and RemoveEvent clears it.
            SetToolStripButtonInToolStripButtons(PdfToolStripFunctionality.Pan, this.panButton);

            // 
            // textSelectTool
            // 
            this.textSelectButton.AutoSize = false;
            this.textSelectButton.Image = (System.Drawing.Image)resourceManager.GetObject("selectText");
            this.textSelectButton.ImageScaling = ToolStripItemImageScaling.None;
            this.textSelectButton.ImageTransparentColor = System.Drawing.Color.FromArgb(0, 255, 0);
            this.textSelectButton.DisplayStyle = ToolStripItemDisplayStyle.Image;
            this.textSelectButton.ImageAlign = ContentAlignment.MiddleCenter;
            this.textSelectButton.Size = new Size(40, 35);
            this.textSelectButton.Overflow = ToolStripItemOverflow.AsNeeded;
            this.textSelectButton.Margin = new System.Windows.Forms.Padding(0, 1, 0, 2);
            this.textSelectButton.Name = PdfToolStripItems.TextSelect;
            // TextSelection is the key OnCursorModeChanged and RemoveEvent use to reach this
            // button.
            SetToolStripButtonInToolStripButtons(PdfToolStripFunctionality.TextSelection, this.textSelectButton);


            // 
            // imageSelectTool
            // 
            this.imageSelectButton.AutoSize = false;
            this.imageSelectButton.Image = (System.Drawing.Image)resourceManager.GetObject("selectImage");
            this.imageSelectButton.ImageScaling = ToolStripItemImageScaling.None;
            this.imageSelectButton.ImageTransparentColor = System.Drawing.Color.FromArgb(0, 255, 0);
            this.imageSelectButton.DisplayStyle = ToolStripItemDisplayStyle.Image;
            this.imageSelectButton.ImageAlign = ContentAlignment.MiddleCenter;
            this.imageSelectButton.Size = new Size(40, 35);
            this.imageSelectButton.Overflow = ToolStripItemOverflow.AsNeeded;
            this.imageSelectButton.Margin = new System.Windows.Forms.Padding(0, 1, 0, 2);
            this.imageSelectButton.Name = "ceTeImageSelectButton";

            // 
            // singlePage
            // 
            this.singlePageButton.AutoSize = false;
            this.singlePageButton.Image = (System.Drawing.Image)resourceManager.GetObject("singlePage");
            this.singlePageButton.ImageScaling = ToolStripItemImageScaling.None;
            this.singlePageButton.DisplayStyle = ToolStripItemDisplayStyle.Image;
            this.singlePageButton.ImageAlign = ContentAlignment.MiddleCenter;
            this.singlePageButton.Size = new Size(40, 35);
            this.singlePageButton.Overflow = ToolStripItemOverflow.AsNeeded;
            this.singlePageButton.Margin = new Padding(0, 1, 3, 2);
            this.singlePageButton.Name = PdfToolStripItems.SinglePage;
            // The four layout buttons are registered under the keys OnPageModeChanged uses for its
            // check marks.
            SetToolStripButtonInToolStripButtons(PdfToolStripFunctionality.SinglePage, this.singlePageButton);

            // 
            // singleContinuous
            // 
            this.singleContinuousButton.AutoSize = false;
            this.singleContinuousButton.Image = (System.Drawing.Image)resourceManager.GetObject("singleContinuous");
            this.singleContinuousButton.DisplayStyle = ToolStripItemDisplayStyle.Image;
            this.singleContinuousButton.ImageScaling = ToolStripItemImageScaling.None;
            this.singleContinuousButton.ImageAlign = ContentAlignment.MiddleCenter;
            this.singleContinuousButton.Size = new Size(40, 35);
            this.singleContinuousButton.Overflow = ToolStripItemOverflow.AsNeeded;
            this.singleContinuousButton.Margin = new System.Windows.Forms.Padding(0, 1, 3, 2);
            this.singleContinuousButton.Name = PdfToolStripItems.SingleContinuous;
            SetToolStripButtonInToolStripButtons(PdfToolStripFunctionality.SinglePageContinuous, this.singleContinuousButton);

            // 
            // twoUp
            // 
            this.twoPageButton.AutoSize = false;
            this.twoPageButton.Image = (System.Drawing.Image)resourceManager.GetObject("twoUp");
            this.twoPageButton.DisplayStyle = ToolStripItemDisplayStyle.Image;
            this.twoPageButton.ImageScaling = ToolStripItemImageScaling.None;
            this.twoPageButton.ImageAlign = ContentAlignment.MiddleCenter;
            this.twoPageButton.Size = new Size(40, 35);
            this.twoPageButton.Overflow = ToolStripItemOverflow.AsNeeded;
            this.twoPageButton.Margin = new System.Windows.Forms.Padding(0, 1, 0, 2);
            this.twoPageButton.Name = PdfToolStripItems.TwoPage;
            SetToolStripButtonInToolStripButtons(PdfToolStripFunctionality.TwoPage, this.twoPageButton);

            // 
            // twoUpContinuous
            // 
            this.twoPageContinuousButton.AutoSize = false;
            this.twoPageContinuousButton.DisplayStyle = ToolStripItemDisplayStyle.Image;
            this.twoPageContinuousButton.Image = (System.Drawing.Image)resourceManager.GetObject("twoUpContinuous");
            this.twoPageContinuousButton.ImageScaling = ToolStripItemImageScaling.None;
            this.twoPageContinuousButton.ImageAlign = ContentAlignment.MiddleCenter;
            this.twoPageContinuousButton.Size = new Size(40, 35);
            this.twoPageContinuousButton.Overflow = ToolStripItemOverflow.AsNeeded;
            this.twoPageContinuousButton.Margin = new System.Windows.Forms.Padding(0, 1, 0, 2);
            this.twoPageContinuousButton.Name = PdfToolStripItems.TwoPageContinuous;
            SetToolStripButtonInToolStripButtons(PdfToolStripFunctionality.TwoPageContinuous, this.twoPageContinuousButton);

            // 
            // openFile
            // 
            this.openFileButton.AutoSize = false;
            this.openFileButton.DisplayStyle = ToolStripItemDisplayStyle.Image;
            this.openFileButton.Image = (System.Drawing.Image)resourceManager.GetObject("openTool");
            this.openFileButton.ImageScaling = ToolStripItemImageScaling.None;
            this.openFileButton.Size = new Size(40, 35);
            // Open never overflows and is not stored in the map. Its Click is wired straight to
            // OpenFile_Click, which bypasses CallViewer.
            this.openFileButton.Overflow = ToolStripItemOverflow.Never;
            this.openFileButton.Margin = new System.Windows.Forms.Padding(0, 1, 0, 2);
            this.openFileButton.ImageTransparentColor = System.Drawing.Color.FromArgb(0, 255, 0);
            this.openFileButton.Name = PdfToolStripItems.OpenFile;
            this.openFileButton.Click += OpenFile_Click;

            // 
            // previousView
            // 
            this.previousViewButton.AutoSize = false;
            this.previousViewButton.Image = (System.Drawing.Image)resourceManager.GetObject("prevView");
            this.previousViewButton.ImageScaling = ToolStripItemImageScaling.None;
            this.previousViewButton.DisplayStyle = ToolStripItemDisplayStyle.Image;
            this.previousViewButton.ImageAlign = ContentAlignment.MiddleCenter;
            this.previousViewButton.Size = new Size(40, 35);
            this.previousViewButton.Overflow = ToolStripItemOverflow.AsNeeded;
            // Starts disabled. Once a document opens, OnViewChanged sets it from the viewer's view
            // history.
            this.previousViewButton.Enabled = false;
            this.previousViewButton.Margin = new System.Windows.Forms.Padding(0, 1, 0, 2);
            this.previousViewButton.ImageTransparentColor = System.Drawing.Color.FromArgb(255, 255, 255);
            this.previousViewButton.Name = PdfToolStripItems.PreviousView;
            SetToolStripButtonInToolStripButtons(PdfToolStripFunctionality.PreviousView, this.previousViewButton);

            // 
            // nextView
            // 
            this.nextViewButton.AutoSize = false;
            this.nextViewButton.Image = (System.Drawing.Image)resourceManager.GetObject("nextView");
            this.nextViewButton.ImageScaling = ToolStripItemImageScaling.None;
            this.nextViewButton.DisplayStyle = ToolStripItemDisplayStyle.Image;
            this.nextViewButton.ImageAlign = ContentAlignment.MiddleCenter;
            this.nextViewButton.Size = new Size(40, 35);
            this.nextViewButton.Enabled = false;
            this.nextViewButton.Overflow = ToolStripItemOverflow.AsNeeded;
            this.nextViewButton.Margin = new System.Windows.Forms.Padding(0, 1, 0, 2);
            this.nextViewButton.ImageTransparentColor = System.Drawing.Color.FromArgb(255, 255, 255);
            this.nextViewButton.Name = PdfToolStripItems.NextView;
            SetToolStripButtonInToolStripButtons(PdfToolStripFunctionality.NextView, this.nextViewButton);

            // 
            // printButton
            // 
            this.printButton.AutoSize = false;
            this.printButton.DisplayStyle = ToolStripItemDisplayStyle.Image;
            this.printButton.Image = (System.Drawing.Image)resourceManager.GetObject("print_icon");
            this.printButton.ImageScaling = ToolStripItemImageScaling.None;
            this.printButton.Size = new Size(40, 35);
            // Print, like open, never overflows.
            this.printButton.Overflow = ToolStripItemOverflow.Never;
            this.printButton.Margin = new System.Windows.Forms.Padding(0, 1, 0, 2);
            this.printButton.ImageTransparentColor = System.Drawing.Color.FromArgb(0, 0, 0);
            this.printButton.Name = PdfToolStripItems.PrintButton;
            SetToolStripButtonInToolStripButtons(PdfToolStripFunctionality.Print, this.printButton);

            // 
            // findButton
            // 
            this.findButton.AutoSize = false;
            this.findButton.DisplayStyle = ToolStripItemDisplayStyle.Image;
            this.findButton.Image = (System.Drawing.Image)resourceManager.GetObject("find");
            this.findButton.ImageScaling = ToolStripItemImageScaling.None;
            this.findButton.ImageAlign = ContentAlignment.MiddleCenter;
            this.findButton.Size = new Size(40, 35);
            this.findButton.Overflow = ToolStripItemOverflow.AsNeeded;
            this.findButton.Margin = new System.Windows.Forms.Padding(0, 1, 0, 2);
            this.findButton.Name = PdfToolStripItems.Find;
            SetToolStripButtonInToolStripButtons(PdfToolStripFunctionality.Find, this.findButton);
            #endregion

            //setup this new instance language.
            this.SetLanguage();
            #endregion

            // SetItemsEnabled(false) runs both at startup and on detach, so a new toolbar starts in
            // the same state as one whose viewer has been removed.
            SetItemsEnabled(false);
            // Layout resumes only after every item has been configured, given its localized text
            // and disabled.
            this.ResumeLayout();
        }

        /// <summary>
        /// Sets up the zoom levels drop down.
        /// </summary>
        private void SetDropDown()
        {
            // DisplayStyle None leaves only the drop down arrow, so the button sits beside the
            // zoom box as a narrow picker.
            this.zoomLevelsDropDown.DisplayStyle = ToolStripItemDisplayStyle.None;

            // The fit and actual size items come first, then a separator, then fixed percents in
            // ascending order from 10% to 6400%.
            this.zoomLevelsDropDown.DropDownItems.AddRange(new ToolStripItem[] {
            this.actualSizeMenuItem,
            this.fitPageMenuItem,
            this.fitWidthMenuItem,
            this.fitHeightMenuItem,
            this.zoomLevelsSeparator,
            this.tenPercentMenuItem,
            this.twentyFivePercentMenuItem,
            this.fiftyPercentMenuItem,
            this.seventyFivePercentMenuItem,
            this.hundredPercentMenuItem,
            this.hundredTwentyFivePercentMenuItem,
            this.twoHundredPercentMenuItem,
            this.threeHundredPercentMenuItem,
            this.fourHundredPercentMenuItem,
            this.sixHundredPercentMenuItem,
            this.eightHundredPercentMenuItem,
            this.twelveHundredPercentMenuItem,
            this.sixteenHundredPercentMenuItem,
            this.thirtyTwoHundredPercentMenuItem,
            this.sixtyFourHundredPercentMenuItem});
            // Attaches ZoomLevelMenuItem_Click to every item in the drop down, the separator
            // included, so an item added to the array above is wired automatically.
            foreach (ToolStripItem item in this.zoomLevelsDropDown.DropDownItems)
            {
                item.Click += ZoomLevelMenuItem_Click;
            }
            // 
            // zoom
            // 
            this.zoomLevelsDropDown.AutoSize = false;
            // AutoSize is off so the 15 by 25 size holds.
            this.zoomLevelsDropDown.Size = new System.Drawing.Size(15, 25);
            this.zoomLevelsDropDown.Overflow = ToolStripItemOverflow.Never;
            this.zoomLevelsDropDown.Name = PdfToolStripItems.ZoomLevels;

            // 
            // actualSize
            // 
            this.actualSizeMenuItem.Size = new System.Drawing.Size(152, 22);
            // The fit and actual size items get names here, and SetLanguage gives them their
            // visible texts.
            this.actualSizeMenuItem.Name = "ActualSize";

            // 
            // fitPage
            // 
            this.fitPageMenuItem.Size = new System.Drawing.Size(152, 22);
            this.fitPageMenuItem.Name = "FitPage";

            // 
            // fitWidth
            // 
            this.fitWidthMenuItem.Size = new System.Drawing.Size(152, 22);
            this.fitWidthMenuItem.Name = "FitWidth";

            // 
            // fitHeight
            // 
            this.fitHeightMenuItem.Size = new System.Drawing.Size(152, 22);
            this.fitHeightMenuItem.Name = "FitHeight";

            // 
            // zoomLevelsSeparator
            // 
            this.zoomLevelsSeparator.Size = new System.Drawing.Size(149, 6);

            // 
            // tenPercent
            // 
            this.tenPercentMenuItem.Size = new System.Drawing.Size(152, 22);
            // Percent texts are literal digits followed by % because ZoomLevelMenuItem_Click
            // parses them with TrimEnd('%') and float.Parse.
            this.tenPercentMenuItem.Text = "10%";

            // 
            // twentyFivePercent
            // 
            this.twentyFivePercentMenuItem.Size = new System.Drawing.Size(152, 22);
            this.twentyFivePercentMenuItem.Text = "25%";

            // 
            // fiftyPercent
            // 
            this.fiftyPercentMenuItem.Size = new System.Drawing.Size(152, 22);
            this.fiftyPercentMenuItem.Text = "50%";

            // 
            // seventyFivePercent
            // 
            this.seventyFivePercentMenuItem.Size = new System.Drawing.Size(152, 22);
            this.seventyFivePercentMenuItem.Text = "75%";

            // 
            // hundredPercent
            // 
            this.hundredPercentMenuItem.Size = new System.Drawing.Size(152, 22);
            this.hundredPercentMenuItem.Text = "100%";

            // 
            // hundredTwentyFivePercent
            // 
            this.hundredTwentyFivePercentMenuItem.Size = new System.Drawing.Size(152, 22);
            this.hundredTwentyFivePercentMenuItem.Text = "125%";

            // 
            // twoHundredPercent
            // 
            this.twoHundredPercentMenuItem.Size = new System.Drawing.Size(152, 22);
            this.twoHundredPercentMenuItem.Text = "200%";

            // 
            // threeHundredPercent
            // 
            this.threeHundredPercentMenuItem.Size = new System.Drawing.Size(152, 22);
            this.threeHundredPercentMenuItem.Text = "300%";

            // 
            // fourHundredPercent
            // 
            this.fourHundredPercentMenuItem.Size = new System.Drawing.Size(152, 22);
            this.fourHundredPercentMenuItem.Text = "400%";

            // 
            // sixHundredPercent
            // 
            this.sixHundredPercentMenuItem.Size = new System.Drawing.Size(152, 22);
            this.sixHundredPercentMenuItem.Text = "600%";

            // 
            // eightHundredPercent
            // 
            this.eightHundredPercentMenuItem.Size = new System.Drawing.Size(152, 22);
            this.eightHundredPercentMenuItem.Text = "800%";

            // 
            // twelveHundredPercent
            // 
            this.twelveHundredPercentMenuItem.Size = new System.Drawing.Size(152, 22);
            this.twelveHundredPercentMenuItem.Text = "1200%";

            // 
            // sixteenHundredPercent
            // 
            this.sixteenHundredPercentMenuItem.Size = new System.Drawing.Size(152, 22);
            this.sixteenHundredPercentMenuItem.Text = "1600%";

            // 
            // thirtyTwoHundredPercent
            // 
            this.thirtyTwoHundredPercentMenuItem.Size = new System.Drawing.Size(152, 22);
            this.thirtyTwoHundredPercentMenuItem.Text = "3200%";

            // 
            // sixtyFourHundredPercent
            // 
            this.sixtyFourHundredPercentMenuItem.Size = new System.Drawing.Size(152, 22);
            // 6400% parses to a factor of 64, the largest preset.
            this.sixtyFourHundredPercentMenuItem.Text = "6400%";
        }

        /// <summary>
        /// Sets the localized texts of the tool strip items.
        /// </summary>
        private void SetLanguage()
        {
            if (languageResourceManager == null)
            {
                // The string resource manager comes from PdfViewer once and is reused on later
                // calls.
                languageResourceManager = PdfViewer.RetrieveResourceManager();
            }

            try
            {
                // ResourceManager.GetString returns null for a missing key, which leaves that item
                // without text. Exceptions arise when the resource set itself can't be found.
                this.previousPageButton.Text = languageResourceManager.GetString("ToolStrip_PreviousPage");
                this.firstPageButton.Text = languageResourceManager.GetString("ToolStrip_FirstPage");
                this.lastPageButton.Text = languageResourceManager.GetString("ToolStrip_LastPage");
                this.nextPageButton.Text = languageResourceManager.GetString("ToolStrip_NextPage");

                this.zoomInButton.Text = languageResourceManager.GetString("ToolStrip_ZoomIn");
                this.zoomOutButton.Text = languageResourceManager.GetString("ToolStrip_ZoomOut");
                this.marqueeZoomButton.Text = languageResourceManager.GetString("ToolStrip_MarqueeZoom");
                this.rotateClockwiseButton.Text = languageResourceManager.GetString("ToolStrip_RotateClockwise");
                this.rotateCounterClockwiseButton.Text = languageResourceManager.GetString("ToolStrip_RotateCounterClockwise");
                this.textSelectButton.Text = languageResourceManager.GetString("ToolStrip_TextSelectTool");
                this.panButton.Text = languageResourceManager.GetString("ToolStrip_PanTool");

                this.singlePageButton.Text = languageResourceManager.GetString("ToolStrip_SinglePage");
                this.singleContinuousButton.Text = languageResourceManager.GetString("ToolStrip_SinglePageContinuous");
                this.twoPageButton.Text = languageResourceManager.GetString("ToolStrip_TwoPage");
                this.twoPageContinuousButton.Text = languageResourceManager.GetString("ToolStrip_TwoPageContinuous");

                this.openFileButton.Text = languageResourceManager.GetString("ToolStrip_OpenFile");
                this.previousViewButton.Text = languageResourceManager.GetString("ToolStrip_PreviousView");
                this.nextViewButton.Text = languageResourceManager.GetString("ToolStrip_NextView");
                this.printButton.Text = languageResourceManager.GetString("ToolStrip_Print");
                this.findButton.Text = languageResourceManager.GetString("ToolStrip_FindText");

                // The overflow button's tooltip is localized here too, because the strip can
                // overflow.
                this.toolStrip.OverflowButton.ToolTipText = languageResourceManager.GetString("ToolStrip_MoreOptions");
                // The drop down draws no text, so this string shows only where ToolStrip uses an
                // item's Text without drawing it, such as a tooltip.
                this.zoomLevelsDropDown.Text = languageResourceManager.GetString("ToolStrip_SelectZoomValue");
                this.actualSizeMenuItem.Text = languageResourceManager.GetString("ToolStrip_ActualSize");
                this.fitPageMenuItem.Text = languageResourceManager.GetString("ToolStrip_FitPage");
                this.fitWidthMenuItem.Text = languageResourceManager.GetString("ToolStrip_FitWidth");
                this.fitHeightMenuItem.Text = languageResourceManager.GetString("ToolStrip_FitHeight");
            }
            catch (Exception ex)
            {
                // Any failure is rethrown as PdfViewerException with the original as its inner
                // exception. SetLanguage runs during construction, so the exception reaches the
                // constructor, which then disposes the control.
                throw new PdfViewerException("Specified ResourceFile/Item is not found", ex);
            }
        }

        /// <summary>
        /// Handles whether or not to select text for the zoom value text box.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">An <see cref="EventArgs"/> that contains the event data.</param>
        private void ZoomValueTextBox_Enter(object sender, EventArgs e)
        {
            PdfViewer pdfViewer = null;
            try
            {
                // Works like PageNumberTextBox_Enter, but for the zoom box: it selects all and
                // marks a left-click focus so the next MouseDown selects all once more.
                zoomValueTextBox.SelectAll();
                if (MouseButtons == MouseButtons.Left)
                {
                    zoomValueMouseEntered = true;
                }
            }
            catch (Exception ex)
            {
                pdfViewer = associatedPdfViewer;
                if (null != pdfViewer)
                {
                    pdfViewer.RaiseExceptionOccurred(ex);
                }
            }
        }

        /// <summary>
        /// Creates the corresponded methods sorted list.
        /// </summary>
        private void CreateCorrespondedMethodsSortedList()
        {
            // SetToolStripButtonInToolStripButtons reads this table. Dictionary.Add throws on a
            // repeated key, so each functionality appears once. A button registered under a
            // functionality missing here would make registration throw KeyNotFoundException.
            correspondedMethods.Add(PdfToolStripFunctionality.PreviousPage, new EventHandler(PreviousPage_Click));
            correspondedMethods.Add(PdfToolStripFunctionality.NextPage, new EventHandler(NextPage_Click));
            correspondedMethods.Add(PdfToolStripFunctionality.ZoomIn, new EventHandler(ZoomIn_Click));
            correspondedMethods.Add(PdfToolStripFunctionality.ZoomOut, new EventHandler(ZoomOut_Click));
            correspondedMethods.Add(PdfToolStripFunctionality.MarqueeZoom, new EventHandler(MarqueeZoom_Click));
            correspondedMethods.Add(PdfToolStripFunctionality.FirstPage, new EventHandler(FirstPage_Click));
            correspondedMethods.Add(PdfToolStripFunctionality.LastPage, new EventHandler(LastPage_Click));
            correspondedMethods.Add(PdfToolStripFunctionality.RotateClockwise, new EventHandler(RotateClockwise_Click));
            correspondedMethods.Add(PdfToolStripFunctionality.RotateCounterClockwise, new EventHandler(RotateCounterClockwise_Click));
            correspondedMethods.Add(PdfToolStripFunctionality.Pan, new EventHandler(Pan_Click));
            correspondedMethods.Add(PdfToolStripFunctionality.TwoPage, new EventHandler(TwoPage_Click));
            correspondedMethods.Add(PdfToolStripFunctionality.TwoPageContinuous, new EventHandler(TwoPageContinuous_Click));
            correspondedMethods.Add(PdfToolStripFunctionality.SinglePage, new EventHandler(SinglePage_Click));
            correspondedMethods.Add(PdfToolStripFunctionality.SinglePageContinuous, new EventHandler(SinglePageContinuous_Click));
            correspondedMethods.Add(PdfToolStripFunctionality.PreviousView, new EventHandler(PreviousView_Click));
            correspondedMethods.Add(PdfToolStripFunctionality.NextView, new EventHandler(NextView_Click));
            correspondedMethods.Add(PdfToolStripFunctionality.TextSelection, new EventHandler(TextSelection_Click));
            correspondedMethods.Add(PdfToolStripFunctionality.Print, new EventHandler(Print_Click));
            correspondedMethods.Add(PdfToolStripFunctionality.Find, new EventHandler(Find_Click));
        }

        /// <summary>
        /// Sets the ToolStripButton to toolStripButtonsMap
        /// </summary>
        /// <param name="pdfToolStripFunctionality">PdfToolStripFunctionality</param>
        /// <param name="toolStripButton">ToolStripButton to be added</param>
        private void SetToolStripButtonInToolStripButtons(PdfToolStripFunctionality pdfToolStripFunctionality, ToolStripButton toolStripButton)
        {
            // Each call builds a fresh wrapper holding a single node that describes the button.
            // The node's CursorType is set to NoCursor for every button.
            toolStripButtons = new ToolStripButtons();
            ToolStripButtonNode buttonNode;
            List<ToolStripButtonNode> buttonNodes = new List<ToolStripButtonNode>();
            buttonNode = new ToolStripButtonNode();
            buttonNode.Item = toolStripButton;
            buttonNode.CursorType = ToolStripCursorType.NoCursor;
            buttonNode.Functionality = pdfToolStripFunctionality;
            buttonNodes.Add(buttonNode);
            // The click handler is attached before the map Add. Registering the same functionality
            // twice would attach the handler again and then throw ArgumentException.
            toolStripButton.Click += correspondedMethods[pdfToolStripFunctionality];
            toolStripButtons.Nodes = buttonNodes;

            toolStripButtonsMap.Add(pdfToolStripFunctionality, toolStripButtons);

            // Button is set after the wrapper is already in the map. The map holds the same
            // object, so SetToolStripButtonChecked sees the button.
            toolStripButtons.Button = toolStripButton;
        }

        /// <summary>
        /// Releases the resources used by the control.
        /// </summary>
        /// <param name="disposing"><c>true</c> to release managed resources.</param>
        protected override void Dispose(bool disposing)
        {
            // When disposing, the viewer is detached first so it stops calling into a disposed
            // control. The finally block makes the base cleanup run even if detaching throws.
            if (disposing)
            {
                try
                {
                    ReleaseViewer();
                }
                finally
                {
                    base.Dispose(true);
                }
            }
            else
            {
                // On the finalizer path other managed objects, the viewer among them, may already
                // be finalized, so only the base cleanup runs.
                base.Dispose(false);
            }
        }
    }
}
