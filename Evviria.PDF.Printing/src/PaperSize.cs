/*
 * Describes one paper of a printer: its name, a code, the owning printer, and a size stored as
 * integers in tenths of a millimetre. Width and Height convert the stored size on each read.
 * ApplyTo and DiffersFrom write or compare the code and the raw size against a DEVMODE, which
 * PrintJobPage uses to decide whether to reset the device.
 */
namespace Evviria.PDF.Printing
{
    public class PaperSize
    {
        public double Height
        {
            get
            {
                // Divides the stored integer by 3.5277777777777777 on every read; a stored 2970
                // reads as about 841.9.
                return this.height / 3.5277777777777777;
            }
        }
        public string Name
        {
            get
            {
                return this.name;
            }
        }
        public double Width
        {
            get
            {
                return this.width / 3.5277777777777777;
            }
        }
        internal Win32Printer Printer
        {
            get
            {
                return this.printer;
            }
        }
        /// <summary>
        /// Raw values as given to the constructor; only the public getters convert them.
        /// </summary>
        private int height;
        private string name;
        private int code;
        private Win32Printer printer;
        private int width;

        /// <summary>
        /// A paper of the printer; width and height in tenths of a millimetre.
        /// </summary>
        internal PaperSize(Win32Printer printer, string name, int code, int width, int height)
        {
            this.printer = printer;
            this.name = name;
            this.code = code;
            this.width = width;
            this.height = height;
        }

        /// <summary>
        /// Writes this paper into the DEVMODE.
        /// </summary>
        internal void ApplyTo(DevMode devMode)
        {
            // Writes the raw stored values, not the converted Width and Height.
            devMode.PaperSize = this.code;
            devMode.PaperWidth = this.width;
            devMode.PaperLength = this.height;
        }

        /// <summary>
        /// Tells whether the DEVMODE holds another paper.
        /// </summary>
        internal bool DiffersFrom(DevMode devMode)
        {
            // Compares all three fields exactly, so a DEVMODE with the same code but another size
            // still counts as different.
            return devMode.PaperSize != this.code || devMode.PaperWidth != this.width || devMode.PaperLength != this.height;
        }
    }
}
