using System.Runtime.InteropServices;

namespace Evviria.PDF.Printing
{
    /// <summary>
    /// A fax cover page known to the fax service by its name.
    /// </summary>
    public class NamedFaxCoverPage : FaxCoverPage
    {
        private string _name;

        /// <summary>
        /// Initializes a new instance of the <see cref="NamedFaxCoverPage"/> class.
        /// </summary>
        /// <param name="name">The name of the cover page.</param>
        public NamedFaxCoverPage(string name)
        {
            _name = name;
        }

        internal override unsafe void SetCoverPageName(_FaxCoverPageInfo* faxCoverPageInfo)
        {
            faxCoverPageInfo->pageName = (long)Marshal.StringToHGlobalUni(_name);
        }
    }
}
