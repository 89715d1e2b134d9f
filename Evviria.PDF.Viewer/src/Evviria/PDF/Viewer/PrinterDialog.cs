/*
 * Builds a small fixed-size modal dialog that lists the given printer names in a drop-down, with
 * OK and Cancel buttons whose captions come from the viewer's language strings. The caller shows
 * it and, on OK, reads PrinterName. When no names are given the list stays empty and OK is
 * disabled.
 */
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace Evviria.PDF.Viewer
{
    /// <summary>
    /// The viewer's print dialog: picks one of the printers Evviria.PDF.Printing knows.
    /// </summary>
    internal class PrinterDialog : Form
    {
        private ComboBox printersComboBox = new ComboBox();

        internal PrinterDialog(PdfViewer viewer, IEnumerable<string> printerNames)
        {
            Button okButton = new Button();
            Button cancelButton = new Button();
            Text = viewer.GetLanguageString("ToolStrip_Print");
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MinimizeBox = false;
            MaximizeBox = false;
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterParent;
            ClientSize = new Size(300, 80);
            printersComboBox.DropDownStyle = ComboBoxStyle.DropDownList;
            printersComboBox.Bounds = new Rectangle(10, 10, 280, 22);
            // The names go into the list in the order the sequence yields them, with no sorting
            // and no removal of duplicates.
            foreach (string name in printerNames)
            {
                printersComboBox.Items.Add(name);
            }
            // Selecting the first entry keeps PrinterName non-null whenever at least one printer
            // exists. DropDownList lets the user pick only names that are in the list.
            if (printersComboBox.Items.Count > 0)
            {
                printersComboBox.SelectedIndex = 0;
            }
            okButton.Bounds = new Rectangle(130, 45, 75, 24);
            okButton.Text = viewer.GetLanguageString("Dialog_OK");
            okButton.DialogResult = DialogResult.OK;
            // OK is disabled on an empty list, so clicking it cannot return OK with no printer
            // chosen.
            okButton.Enabled = printersComboBox.Items.Count > 0;
            cancelButton.Bounds = new Rectangle(215, 45, 75, 24);
            cancelButton.Text = viewer.GetLanguageString("Dialog_Cancel");
            cancelButton.DialogResult = DialogResult.Cancel;
            Controls.AddRange(new Control[] { printersComboBox, okButton, cancelButton });
            AcceptButton = okButton;
            CancelButton = cancelButton;
        }

        /// <summary>
        /// The printer picked.
        /// </summary>
        internal string PrinterName
        {
            // This is null when the list is empty, because nothing can be selected then.
            get { return (string)printersComboBox.SelectedItem; }
        }
    }
}
