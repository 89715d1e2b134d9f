using System.Runtime.InteropServices;

namespace Evviria.PDF.Printing
{
    /// <summary>
    /// The fax print info handed to the fax service: pointers to HGlobal Unicode strings, zero
    /// where not given. FaxOptions.FreeFaxOptions frees them. Long, since a pointer of this
    /// 64-bit build need not fit in an int.
    /// </summary>
    [StructLayout(LayoutKind.Sequential)]
    internal struct _FaxOptions
    {
        internal long recipientName;
        internal long recipientNumber;
        internal long tsid;
        internal long senderName;
        internal long senderCompany;
        internal long senderDept;
        internal long senderBillingCode;
    }
}
