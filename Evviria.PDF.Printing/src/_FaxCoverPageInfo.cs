using System.Runtime.InteropServices;

namespace Evviria.PDF.Printing
{
    /// <summary>
    /// The cover page info handed to the fax service: pointers to HGlobal Unicode strings, zero
    /// where not given. FaxCoverPage.FreeFaxCoverPageInfo frees them. Long, since a pointer of this
    /// 64-bit build need not fit in an int.
    /// </summary>
    [StructLayout(LayoutKind.Sequential)]
    internal struct _FaxCoverPageInfo
    {
        internal long pageName;
        internal long recipientName;
        internal long recipientFaxNumber;
        internal long recipientCompany;
        internal long recipientStreetAddress;
        internal long recipientCity;
        internal long recipientState;
        internal long recipientZip;
        internal long recipientCountry;
        internal long recipientTitle;
        internal long recipientDepartment;
        internal long recipientOfficeLocation;
        internal long recipientHomePhone;
        internal long recipientOfficePhone;
        internal long senderName;
        internal long senderFaxNumber;
        internal long senderCompany;
        internal long senderAddress;
        internal long senderTitle;
        internal long senderDepartment;
        internal long senderOfficeLocation;
        internal long senderHomePhone;
        internal long senderOfficePhone;
        internal long note;
        internal long subject;
    }
}
