using System;
using System.Runtime.InteropServices;

namespace Evviria.PDF.Printing
{
    /// <summary>
    /// An abstract class, which is used to set fax cover page for fax service.
    /// </summary>
#pragma warning disable 1591

    public abstract class FaxCoverPage
    {

        /// <summary>
        /// Initializes a new instance of the <see cref="FaxCoverPage"/> class.
        /// </summary>
        internal FaxCoverPage()
        {
        }

        /// <summary>
        /// Releases every native string buffer in the cover page structure and sets each pointer
        /// field back to zero. It reads none of this object's properties; it only clears the
        /// structure. Each field is zeroed right after it is freed, so a second call on the same
        /// structure frees nothing twice. The caller must pass a valid pointer, and every non-zero
        /// field must hold a buffer that Marshal.FreeHGlobal can release.
        /// </summary>
        internal unsafe void FreeFaxCoverPageInfo(_FaxCoverPageInfo* faxCoverPageInfo)
        {
            // The page name is freed without the zero check the other fields use.
            // Marshal.FreeHGlobal does nothing for a zero pointer, so this field must be either
            // zero or a valid HGlobal buffer.
            IntPtr pageName = new IntPtr(faxCoverPageInfo->pageName);
            Marshal.FreeHGlobal(pageName);
            // Cleared so a repeated call skips the buffer that was just released.
            faxCoverPageInfo->pageName = 0;

            // Every optional field follows the same pattern. Zero means the field was never
            // allocated and is left alone. Otherwise the buffer is freed and the field cleared.
            // Each field is cleared right after its own free, so if a later free throws, no
            // earlier field keeps a dangling pointer.
            long recipientName = faxCoverPageInfo->recipientName;
            if (recipientName != 0)
            {
                Marshal.FreeHGlobal(new IntPtr(recipientName));
                faxCoverPageInfo->recipientName = 0;
            }

            // The recipient fax number is optional in this structure. Only the options structure
            // frees its recipient number without a check.
            long recipientFaxNumber = faxCoverPageInfo->recipientFaxNumber;
            if (recipientFaxNumber != 0)
            {
                Marshal.FreeHGlobal(new IntPtr(recipientFaxNumber));
                faxCoverPageInfo->recipientFaxNumber = 0;
            }

            long recipientCompany = faxCoverPageInfo->recipientCompany;
            if (recipientCompany != 0)
            {
                Marshal.FreeHGlobal(new IntPtr(recipientCompany));
                faxCoverPageInfo->recipientCompany = 0;
            }

            long recipientStreetAddress = faxCoverPageInfo->recipientStreetAddress;
            if (recipientStreetAddress != 0)
            {
                Marshal.FreeHGlobal(new IntPtr(recipientStreetAddress));
                faxCoverPageInfo->recipientStreetAddress = 0;
            }

            long recipientCity = faxCoverPageInfo->recipientCity;
            if (recipientCity != 0)
            {
                Marshal.FreeHGlobal(new IntPtr(recipientCity));
                faxCoverPageInfo->recipientCity = 0;
            }

            long recipientState = faxCoverPageInfo->recipientState;
            if (recipientState != 0)
            {
                Marshal.FreeHGlobal(new IntPtr(recipientState));
                faxCoverPageInfo->recipientState = 0;
            }

            long recipientZip = faxCoverPageInfo->recipientZip;
            if (recipientZip != 0)
            {
                Marshal.FreeHGlobal(new IntPtr(recipientZip));
                faxCoverPageInfo->recipientZip = 0;
            }

            long recipientCountry = faxCoverPageInfo->recipientCountry;
            if (recipientCountry != 0)
            {
                Marshal.FreeHGlobal(new IntPtr(recipientCountry));
                faxCoverPageInfo->recipientCountry = 0;
            }

            long recipientTitle = faxCoverPageInfo->recipientTitle;
            if (recipientTitle != 0)
            {
                Marshal.FreeHGlobal(new IntPtr(recipientTitle));
                faxCoverPageInfo->recipientTitle = 0;
            }

            long recipientDepartment = faxCoverPageInfo->recipientDepartment;
            if (recipientDepartment != 0)
            {
                Marshal.FreeHGlobal(new IntPtr(recipientDepartment));
                faxCoverPageInfo->recipientDepartment = 0;
            }

            long recipientOfficeLocation = faxCoverPageInfo->recipientOfficeLocation;
            if (recipientOfficeLocation != 0)
            {
                Marshal.FreeHGlobal(new IntPtr(recipientOfficeLocation));
                faxCoverPageInfo->recipientOfficeLocation = 0;
            }

            long recipientHomePhone = faxCoverPageInfo->recipientHomePhone;
            if (recipientHomePhone != 0)
            {
                Marshal.FreeHGlobal(new IntPtr(recipientHomePhone));
                faxCoverPageInfo->recipientHomePhone = 0;
            }

            long recipientOfficePhone = faxCoverPageInfo->recipientOfficePhone;
            if (recipientOfficePhone != 0)
            {
                Marshal.FreeHGlobal(new IntPtr(recipientOfficePhone));
                faxCoverPageInfo->recipientOfficePhone = 0;
            }

            // The sender fields use the same check, free and clear sequence as the recipient
            // fields above. A field added to the structure needs its own block in this method, or
            // its buffer is never released here.
            long senderName = faxCoverPageInfo->senderName;
            if (senderName != 0)
            {
                Marshal.FreeHGlobal(new IntPtr(senderName));
                faxCoverPageInfo->senderName = 0;
            }

            long senderFaxNumber = faxCoverPageInfo->senderFaxNumber;
            if (senderFaxNumber != 0)
            {
                Marshal.FreeHGlobal(new IntPtr(senderFaxNumber));
                faxCoverPageInfo->senderFaxNumber = 0;
            }

            long senderCompany = faxCoverPageInfo->senderCompany;
            if (senderCompany != 0)
            {
                Marshal.FreeHGlobal(new IntPtr(senderCompany));
                faxCoverPageInfo->senderCompany = 0;
            }

            long senderAddress = faxCoverPageInfo->senderAddress;
            if (senderAddress != 0)
            {
                Marshal.FreeHGlobal(new IntPtr(senderAddress));
                faxCoverPageInfo->senderAddress = 0;
            }

            long senderTitle = faxCoverPageInfo->senderTitle;
            if (senderTitle != 0)
            {
                Marshal.FreeHGlobal(new IntPtr(senderTitle));
                faxCoverPageInfo->senderTitle = 0;
            }

            long senderDepartment = faxCoverPageInfo->senderDepartment;
            if (senderDepartment != 0)
            {
                Marshal.FreeHGlobal(new IntPtr(senderDepartment));
                faxCoverPageInfo->senderDepartment = 0;
            }

            long senderOfficeLocation = faxCoverPageInfo->senderOfficeLocation;
            if (senderOfficeLocation != 0)
            {
                Marshal.FreeHGlobal(new IntPtr(senderOfficeLocation));
                faxCoverPageInfo->senderOfficeLocation = 0;
            }

            long senderHomePhone = faxCoverPageInfo->senderHomePhone;
            if (senderHomePhone != 0)
            {
                Marshal.FreeHGlobal(new IntPtr(senderHomePhone));
                faxCoverPageInfo->senderHomePhone = 0;
            }

            long senderOfficePhone = faxCoverPageInfo->senderOfficePhone;
            if (senderOfficePhone != 0)
            {
                Marshal.FreeHGlobal(new IntPtr(senderOfficePhone));
                faxCoverPageInfo->senderOfficePhone = 0;
            }

            // Note and subject are the last fields. After this block, every pointer field this
            // method handles is zero.
            long note = faxCoverPageInfo->note;
            if (note != 0)
            {
                Marshal.FreeHGlobal(new IntPtr(note));
                faxCoverPageInfo->note = 0;
            }

            long subject = faxCoverPageInfo->subject;
            if (subject != 0)
            {
                Marshal.FreeHGlobal(new IntPtr(subject));
                faxCoverPageInfo->subject = 0;
            }

        }

        /// <summary>
        /// Gets or sets a string for recipient's name.
        /// </summary>
        /// <remarks>
        /// This property will be added to fax cover page info fields.
        /// This string value is optional. If this property is not set, the string value for recipient's name is empty.
        /// </remarks>
        public string RecipientName { get; set; }

        /// <summary>
        /// Gets or sets a string for recipient's fax number.
        /// </summary>
        /// <remarks>
        /// This property will be added to fax cover page info fields.
        /// This string value is optional. If this property is not set, the string value for recipient's fax number is empty.
        /// </remarks>
        public string RecipientFaxNumber { get; set; }

        /// <summary>
        /// Gets or sets a string for recipient's company.
        /// </summary>
        /// <remarks>
        /// This property will be added to fax cover page info fields.
        /// This string value is optional. If this property is not set, the string value for recipient's company is empty.
        /// </remarks>
        public string RecipientCompany { get; set; }

        /// <summary>
        /// Gets or sets a string for recipient's street address.
        /// </summary>
        /// <remarks>
        /// This property will be added to fax cover page info fields.
        /// This string value is optional. If this property is not set, the string value for recipient's street address is empty.
        /// </remarks>
        public string RecipientStreetAddress { get; set; }

        /// <summary>
        /// Gets or sets a string for recipient's city.
        /// </summary>
        /// <remarks>
        /// This property will be added to fax cover page info fields.
        /// This string value is optional. If this property is not set, the string value for recipient's city is empty.
        /// </remarks>
        public string RecipientCity { get; set; }

        /// <summary>
        /// Gets or sets a string for recipient's state.
        /// </summary>
        /// <remarks>
        /// This property will be added to fax cover page info fields.
        /// This string value is optional. If this property is not set, the string value for recipient's state is empty.
        /// </remarks>
        public string RecipientState { get; set; }

        /// <summary>
        /// Gets or sets a string for recipient's zip.
        /// </summary>
        /// <remarks>
        /// This property will be added to fax cover page info fields.
        /// This string value is optional. If this property is not set, the string value for recipient's zip is empty.
        /// </remarks>
        public string RecipientZip { get; set; }

        /// <summary>
        /// Gets or sets a string for recipient's country.
        /// </summary>
        /// <remarks>
        /// This property will be added to fax cover page info fields.
        /// This string value is optional. If this property is not set, the string value for recipient's country is empty.
        /// </remarks>
        public string RecipientCountry { get; set; }

        /// <summary>
        /// Gets or sets a string for recipient's title.
        /// </summary>
        /// <remarks>
        /// This property will be added to fax cover page info fields.
        /// This string value is optional. If this property is not set, the string value for recipient's title is empty.
        /// </remarks>
        public string RecipientTitle { get; set; }

        /// <summary>
        /// Gets or sets a string for recipient's department.
        /// </summary>
        /// <remarks>
        /// This property will be added to fax cover page info fields.
        /// This string value is optional. If this property is not set, the string value for recipient's department is empty.
        /// </remarks>
        public string RecipientDepartment { get; set; }

        /// <summary>
        /// Gets or sets a string for recipient's office location.
        /// </summary>
        /// <remarks> 
        /// This property will be added to fax cover page info fields.
        /// This string value is optional. If this property is not set, the string value for recipient's office location is empty.
        /// </remarks>
        public string RecipientOfficeLocation { get; set; }

        /// <summary>
        /// Gets or sets a string for recipient's home phone.
        /// </summary>
        /// <remarks>
        /// This property will be added to fax cover page info fields.
        /// This string value is optional. If this property is not set, the string value for recipient's home phone is empty.
        /// </remarks>
        public string RecipientHomePhone { get; set; }

        /// <summary>
        /// Gets or sets a string for recipient's office phone.
        /// </summary>
        /// <remarks>
        /// This property will be added to fax cover page info fields.
        /// This string value is optional. If this property is not set, the string value for recipient's office phone is empty.
        /// </remarks>
        public string RecipientOfficePhone { get; set; }

        /// <summary>
        /// Gets or sets a string for sender's name.
        /// </summary>
        /// <remarks>
        /// This property will be added to fax cover page info fields.
        /// This string value is optional. If this property is not set, the string value for sender's name is empty.
        /// </remarks>
        public string SenderName { get; set; }

        /// <summary>
        /// Gets or sets a string for sender's fax number.
        /// </summary>
        /// <remarks> 
        /// This property will be added to fax cover page info fields.
        /// This string value is optional. If this property is not set, the string value for sender's fax number is empty.
        /// </remarks>
        public string SenderFaxNumber { get; set; }

        /// <summary>
        /// Gets or sets a string for sender's company.
        /// </summary>
        /// <remarks> 
        /// This property will be added to fax cover page info fields.
        /// This string value is optional. If this property is not set, the string value for sender's company is empty.
        /// </remarks>
        public string SenderCompany { get; set; }

        /// <summary>
        /// Gets or sets a string for sender's address.
        /// </summary>
        /// <remarks> 
        /// This property will be added to fax cover page info fields.
        /// This string value is optional. If this property is not set, the string value for sender's address is empty.
        /// </remarks>
        public string SenderAddress { get; set; }

        /// <summary>
        /// Gets or sets a string for sender's title.
        /// </summary>
        /// <remarks> 
        /// This property will be added to fax cover page info fields.
        /// This string value is optional. If this property is not set, the string value for sender's title is empty.
        /// </remarks>
        public string SenderTitle { get; set; }

        /// <summary>
        /// Gets or sets a string for sender's department.
        /// </summary>
        /// <remarks> 
        /// This property will be added to fax cover page info fields.
        /// This string value is optional. If this property is not set, the string value for sender's department is empty.
        /// </remarks>
        public string SenderDepartment { get; set; }

        /// <summary>
        /// Gets or sets a string for sender's office location.
        /// </summary>
        /// <remarks> 
        /// This property will be added to fax cover page info fields.
        /// This string value is optional. If this property is not set, the string value for sender's office location is empty.
        /// </remarks>
        public string SenderOfficeLocation { get; set; }

        /// <summary>
        /// Gets or sets a string for sender's home phone.
        /// </summary>
        /// <remarks>
        /// This property will be added to fax cover page info fields.
        /// This string value is optional. If this property is not set, the string value for sender's home phone is empty.
        /// </remarks>
        public string SenderHomePhone { get; set; }

        /// <summary>
        /// Gets or sets a string for sender's office phone.
        /// </summary>
        /// <remarks> 
        /// This property will be added to fax cover page info fields.
        /// This string value is optional. If this property is not set, the string value for sender's office phone is empty.
        /// </remarks>
        public string SenderOfficePhone { get; set; }

        /// <summary>
        /// Gets or sets a string for note.
        /// </summary>
        /// <remarks>
        /// This property will be added to fax cover page info fields.
        /// This string value is optional. If this property is not set, the string value for note is empty.
        /// </remarks>
        public string Note { get; set; }

        /// <summary>
        /// Gets or sets a string for subject.
        /// </summary>
        /// <remarks>
        /// This property will be added to fax cover page info fields.
        /// This string value is optional. If this property is not set, the string value for subject is empty.
        /// </remarks>
        public string Subject { get; set; }

#pragma warning restore 1591

        /// <summary>
        /// Each concrete cover page type writes its own page name into the structure. The value
        /// stored in pageName must be zero or an HGlobal buffer, because FreeFaxCoverPageInfo frees
        /// it without checking.
        /// </summary>
        internal abstract unsafe void SetCoverPageName(_FaxCoverPageInfo* faxCoverPageInfo);

        /// <summary>
        /// Fills the structure's fields, all but the page name, with HGlobal copies of the
        /// properties (zero for a null one); FreeFaxCoverPageInfo frees them.
        /// </summary>
        internal unsafe void GetFaxCoverPageInfo(_FaxCoverPageInfo* faxCoverPageInfo)
        {
            faxCoverPageInfo->recipientName = (long)Marshal.StringToHGlobalUni(RecipientName);
            faxCoverPageInfo->recipientFaxNumber = (long)Marshal.StringToHGlobalUni(RecipientFaxNumber);
            faxCoverPageInfo->recipientCompany = (long)Marshal.StringToHGlobalUni(RecipientCompany);
            faxCoverPageInfo->recipientStreetAddress = (long)Marshal.StringToHGlobalUni(RecipientStreetAddress);
            faxCoverPageInfo->recipientCity = (long)Marshal.StringToHGlobalUni(RecipientCity);
            faxCoverPageInfo->recipientState = (long)Marshal.StringToHGlobalUni(RecipientState);
            faxCoverPageInfo->recipientZip = (long)Marshal.StringToHGlobalUni(RecipientZip);
            faxCoverPageInfo->recipientCountry = (long)Marshal.StringToHGlobalUni(RecipientCountry);
            faxCoverPageInfo->recipientTitle = (long)Marshal.StringToHGlobalUni(RecipientTitle);
            faxCoverPageInfo->recipientDepartment = (long)Marshal.StringToHGlobalUni(RecipientDepartment);
            faxCoverPageInfo->recipientOfficeLocation = (long)Marshal.StringToHGlobalUni(RecipientOfficeLocation);
            faxCoverPageInfo->recipientHomePhone = (long)Marshal.StringToHGlobalUni(RecipientHomePhone);
            faxCoverPageInfo->recipientOfficePhone = (long)Marshal.StringToHGlobalUni(RecipientOfficePhone);
            faxCoverPageInfo->senderName = (long)Marshal.StringToHGlobalUni(SenderName);
            faxCoverPageInfo->senderFaxNumber = (long)Marshal.StringToHGlobalUni(SenderFaxNumber);
            faxCoverPageInfo->senderCompany = (long)Marshal.StringToHGlobalUni(SenderCompany);
            faxCoverPageInfo->senderAddress = (long)Marshal.StringToHGlobalUni(SenderAddress);
            faxCoverPageInfo->senderTitle = (long)Marshal.StringToHGlobalUni(SenderTitle);
            faxCoverPageInfo->senderDepartment = (long)Marshal.StringToHGlobalUni(SenderDepartment);
            faxCoverPageInfo->senderOfficeLocation = (long)Marshal.StringToHGlobalUni(SenderOfficeLocation);
            faxCoverPageInfo->senderHomePhone = (long)Marshal.StringToHGlobalUni(SenderHomePhone);
            faxCoverPageInfo->senderOfficePhone = (long)Marshal.StringToHGlobalUni(SenderOfficePhone);
            faxCoverPageInfo->note = (long)Marshal.StringToHGlobalUni(Note);
            faxCoverPageInfo->subject = (long)Marshal.StringToHGlobalUni(Subject);
        }

    }
}
