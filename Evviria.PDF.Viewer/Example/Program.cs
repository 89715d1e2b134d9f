using System;
using System.Windows.Forms;
using Evviria.PDF.Viewer;

namespace ViewerExample
{
    /// <summary>
    /// A form with a PdfToolStrip over a PdfViewer and a PdfNavigationPanel at its left. Opens the PDF given on the command line, else
    /// starts empty (the tool strip's open button opens one).
    /// </summary>
    internal static class Program
    {
        [STAThread]
        private static void Main(string[] args)
        {
            Application.EnableVisualStyles();
            Form form = new Form();
            form.Text = "Evviria PDF Viewer Example";
            form.Size = new System.Drawing.Size(1000, 800);
            PdfViewer viewer = new PdfViewer();
            viewer.Dock = DockStyle.Fill;
            PdfToolStrip toolStrip = new PdfToolStrip();
            toolStrip.Dock = DockStyle.Top;
            toolStrip.Height = toolStrip.ToolStrip.Height;
            PdfNavigationPanel navigationPanel = new PdfNavigationPanel();
            navigationPanel.Dock = DockStyle.Left;
            // Fill first, then Left, then Top: the control added last is docked first.
            form.Controls.Add(viewer);
            form.Controls.Add(navigationPanel);
            form.Controls.Add(toolStrip);
            toolStrip.AssociateToPdfViewer(viewer);
            navigationPanel.AssociateToPdfViewer(viewer);
            viewer.ExceptionOccurred += (sender, e) => MessageBox.Show(form, e.Exception.Message, form.Text);
            if (args.Length > 0)
            {
                viewer.Open(args[0]);
            }
            Application.Run(form);
        }
    }
}
