namespace Evviria.PDF.Printing
{
    /// <summary>
    /// A paper source (tray) of a printer.
    /// </summary>
    public class PaperSource
    {
        internal PaperSource(string name, int code)
        {
            this.name = name;
            this.code = code;
        }

        public string Name
        {
            get
            {
                return this.name;
            }
        }

        /// <summary>
        /// Writes this source into the DEVMODE.
        /// </summary>
        internal void a(DevMode devMode)
        {
            devMode.DefaultSource = this.code;
        }

        /// <summary>
        /// Tells whether the DEVMODE holds another source.
        /// </summary>
        internal bool b(DevMode devMode)
        {
            return devMode.DefaultSource != this.code;
        }

        private string name;
        private int code;
    }
}
