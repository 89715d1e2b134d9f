// Stand-in for the Windows DEVMODE structure of a printer driver: only the paper fields the
// library writes and compares.
namespace Evviria.PDF.Printing
{
    internal class DevMode
    {
        internal int PaperSize;

        internal int PaperWidth;

        internal int PaperLength;

        internal int DefaultSource;

        internal DevMode Copy()
        {
            return (DevMode)this.MemberwiseClone();
        }
    }
}
