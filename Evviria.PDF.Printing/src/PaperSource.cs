namespace Evviria.PDF.Printing
{
    /// <summary>
    /// A paper source (tray) of a printer.
    /// </summary>
    public class PaperSource
    {
        internal PaperSource(int code)
        {
            this.code = code;
        }

        /// <summary>
        /// Writes this source into the DEVMODE.
        /// </summary>
        internal void ApplyTo(DevMode devMode)
        {
            devMode.DefaultSource = this.code;
        }

        /// <summary>
        /// Tells whether the DEVMODE holds another source.
        /// </summary>
        internal bool DiffersFrom(DevMode devMode)
        {
            return devMode.DefaultSource != this.code;
        }

        private int code;
    }
}
