// Stand-in for the printers installed on Windows and their driver data (EnumPrinters,
// DocumentProperties): the printers are read from printers.txt beside this assembly.
using System;
using System.Collections.Generic;
using System.IO;

namespace Evviria.PDF.Printing
{
    internal class StandInPrinter
    {
        private static List<StandInPrinter> _all;

        internal string Name;

        internal string PaperName;

        internal int PaperCode;

        /// <summary>
        /// Paper width and height in tenths of a millimetre.
        /// </summary>
        internal int PaperWidth;

        internal int PaperHeight;

        internal int Dpi;

        internal int OffsetX;

        internal int OffsetY;

        internal int PrintableWidth;

        internal int PrintableHeight;

        internal bool CanFax;

        internal bool IsDefault;

        internal static List<StandInPrinter> All
        {
            get
            {
                // Read once and cached, unlike EnumPrinters, which reports the installed printers
                // at each call.
                if (_all == null)
                {
                    List<StandInPrinter> printers = new List<StandInPrinter>();
                    string file = Path.Combine(Path.GetDirectoryName(typeof(StandInPrinter).Assembly.Location), "printers.txt");
                    foreach (string line in File.ReadAllLines(file))
                    {
                        if (line.Trim().Length == 0 || line.StartsWith("#"))
                        {
                            continue;
                        }
                        string[] f = line.Split('|');
                        int[] size = Numbers(f[3]), offset = Numbers(f[5]), area = Numbers(f[6]);
                        printers.Add(new StandInPrinter
                        {
                            Name = f[0].Trim(), PaperName = f[1].Trim(), PaperCode = int.Parse(f[2]),
                            PaperWidth = size[0], PaperHeight = size[1], Dpi = int.Parse(f[4]),
                            OffsetX = offset[0], OffsetY = offset[1], PrintableWidth = area[0], PrintableHeight = area[1],
                            CanFax = f[7].Trim() == "yes", IsDefault = f[8].Trim() == "yes"
                        });
                    }
                    _all = printers;
                }
                return _all;
            }
        }

        private static int[] Numbers(string text)
        {
            return Array.ConvertAll(text.Split(new[] { 'x', ',' }), int.Parse);
        }

        /// <summary>
        /// The driver's default DEVMODE for this printer.
        /// </summary>
        internal DevMode CreateDevMode()
        {
            // Unlike DocumentProperties, which fills the DEVMODE from the driver, this stub sets
            // only paper fields and a fixed default source of 7.
            return new DevMode { PaperSize = this.PaperCode, PaperWidth = this.PaperWidth, PaperLength = this.PaperHeight, DefaultSource = 7 };
        }
    }
}
