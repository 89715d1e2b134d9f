/*
 * A modeless tool window that searches the owning PdfViewer. Find Next, or Enter through
 * AcceptButton, builds match options from the two check boxes and calls the viewer's Find, which
 * moves to the next match and highlights it. The status line is cleared on a match and shows the
 * localized no-match text otherwise. Any exception is reported through the viewer's
 * ExceptionOccurred event rather than thrown.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace Evviria.PDF.Viewer
{
    /// <summary>
    /// The viewer's find dialog: the text, match case and whole word, and Find Next. It says in
    /// its status line when there is no match.
    /// </summary>
    internal class FindDialog : Form
    {
        private PdfViewer viewer;
        private TextBox textBox = new TextBox();
        private CheckBox matchCaseCheckBox = new CheckBox();
        private CheckBox wholeWordCheckBox = new CheckBox();
        private Label statusLabel = new Label();

        internal FindDialog(PdfViewer viewer)
        {
            this.viewer = viewer;
            Button findNextButton = new Button();
            // Captions come from the viewer's resources, and a missing key leaves that caption
            // empty.
            Text = viewer.GetLanguageString("ToolStrip_FindText");
            FormBorderStyle = FormBorderStyle.FixedToolWindow;
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterParent;
            // The layout is fixed in pixels: the text box and Find Next on the first row, the
            // check boxes on the second and the status on the third.
            ClientSize = new Size(310, 100);
            textBox.Bounds = new Rectangle(10, 10, 200, 22);
            findNextButton.Bounds = new Rectangle(220, 9, 80, 24);
            findNextButton.Text = viewer.GetLanguageString("Find_FindNext");
            findNextButton.Click += FindNext_Click;
            matchCaseCheckBox.Bounds = new Rectangle(10, 40, 140, 22);
            matchCaseCheckBox.Text = viewer.GetLanguageString("Find_MatchCase");
            wholeWordCheckBox.Bounds = new Rectangle(155, 40, 145, 22);
            wholeWordCheckBox.Text = viewer.GetLanguageString("Find_WholeWord");
            statusLabel.Bounds = new Rectangle(10, 70, 290, 22);
            Controls.AddRange(new Control[] { textBox, findNextButton, matchCaseCheckBox, wholeWordCheckBox, statusLabel });
            AcceptButton = findNextButton;
        }

        private void FindNext_Click(object sender, EventArgs e)
        {
            try
            {
                MatchOptions options = (matchCaseCheckBox.Checked ? MatchOptions.CaseSensitive : MatchOptions.None) | (wholeWordCheckBox.Checked ? MatchOptions.WholeWordOnly : MatchOptions.None);
                statusLabel.Text = viewer.Find(textBox.Text, options) ? string.Empty : viewer.GetLanguageString("Find_NoMatch");
            }
            catch (Exception ex)
            {
                viewer.RaiseExceptionOccurred(ex);
            }
        }
    }
}
