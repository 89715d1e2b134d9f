// Stand-in for a Windows GDI printer device context and the spooler behind it (CreateDC,
// GetDeviceCaps, ResetDC, StartDoc, StartPage, EndPage, EndDoc, DeleteDC). Each page is drawn on
// a white bitmap of the paper's size; EndPage writes it as a PNG into the folder named by the
// EVVIRIA_PRINT_OUTPUT environment variable (default: EvviriaPrintOutput in the temp folder).
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Runtime.InteropServices;

namespace Evviria.PDF.Printing
{
    internal class StandInDeviceContext
    {
        private StandInPrinter _printer;

        private DevMode _devMode;

        private string _documentName;

        private Bitmap _page;

        /// <summary>
        /// The PNG files written for the current document.
        /// </summary>
        internal List<string> PageFiles = new List<string>();

        /// <summary>
        /// Called by EndDoc; the fax service stand-in writes its record there.
        /// </summary>
        internal Action<StandInDeviceContext> DocumentEnded;

        internal static string OutputFolder
        {
            get
            {
                string folder = Environment.GetEnvironmentVariable("EVVIRIA_PRINT_OUTPUT");
                return string.IsNullOrEmpty(folder) ? Path.Combine(Path.GetTempPath(), "EvviriaPrintOutput") : folder;
            }
        }

        internal string DocumentFilePrefix
        {
            get
            {
                string name = _printer.Name + " - " + _documentName;
                foreach (char c in Path.GetInvalidFileNameChars())
                {
                    name = name.Replace(c, '_');
                }
                return Path.Combine(OutputFolder, name);
            }
        }

        internal static IntPtr CreateDC(string printerName, DevMode devMode)
        {
            StandInDeviceContext dc = new StandInDeviceContext();
            dc._printer = StandInPrinter.All.Find(p => p.Name == printerName);
            dc._devMode = devMode.Copy();
            return GCHandle.ToIntPtr(GCHandle.Alloc(dc));
        }

        internal static StandInDeviceContext FromHandle(IntPtr hdc)
        {
            return (StandInDeviceContext)GCHandle.FromIntPtr(hdc).Target;
        }

        internal static void DeleteDC(IntPtr hdc)
        {
            GCHandle.FromIntPtr(hdc).Free();
        }

        internal int GetDeviceCaps(int index)
        {
            switch (index)
            {
                case 8: return _printer.PrintableWidth;
                case 10: return _printer.PrintableHeight;
                case 88:
                case 90: return _printer.Dpi;
                case 110: return (int)Math.Round(_devMode.PaperWidth * _printer.Dpi / 254.0);
                case 111: return (int)Math.Round(_devMode.PaperLength * _printer.Dpi / 254.0);
                case 112: return _printer.OffsetX;
                case 113: return _printer.OffsetY;
            }
            return 0;
        }

        internal void ResetDC(DevMode devMode)
        {
            _devMode = devMode.Copy();
        }

        internal void StartDoc(string documentName)
        {
            _documentName = documentName;
            PageFiles.Clear();
            Directory.CreateDirectory(OutputFolder);
        }

        internal void StartPage()
        {
            _page = new Bitmap(GetDeviceCaps(110), GetDeviceCaps(111), PixelFormat.Format32bppArgb);
            using (Graphics graphics = Graphics.FromImage(_page))
            {
                graphics.Clear(Color.White);
            }
        }

        /// <summary>
        /// Puts a rendered page at (x, y) of the printable area, clipped to the paper.
        /// </summary>
        internal static void DrawBitmap(IntPtr hdc, Bitmap bitmap, int x, int y)
        {
            StandInDeviceContext dc = FromHandle(hdc);
            using (Graphics graphics = Graphics.FromImage(dc._page))
            {
                graphics.DrawImage(bitmap, new Rectangle(x + dc._printer.OffsetX, y + dc._printer.OffsetY, bitmap.Width, bitmap.Height), 0, 0, bitmap.Width, bitmap.Height, GraphicsUnit.Pixel);
            }
        }

        internal void EndPage()
        {
            string file = DocumentFilePrefix + " - page " + (PageFiles.Count + 1) + ".png";
            using (FileStream stream = new FileStream(file, FileMode.Create))
            {
                _page.Save(stream, ImageFormat.Png);
            }
            _page.Dispose();
            _page = null;
            PageFiles.Add(file);
        }

        internal void EndDoc()
        {
            if (DocumentEnded != null)
            {
                DocumentEnded(this);
            }
        }
    }
}
