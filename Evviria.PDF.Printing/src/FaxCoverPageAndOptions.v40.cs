// Second copies of FaxCoverPage and FaxOptions from another version, moved here unchanged and left
// out of the build (Evviria.PDF.Printing.csproj removes this file): FaxCoverPage.cs and
// FaxOptions.cs are the ones built.
using System;

namespace Evviria.PDF.Printing
{
    
    /// <summary>
    /// Recipient, sender and message fields for a fax cover page. None are checked, so any may be
    /// null or empty. Subclasses inside the library decide how the cover page is named in the
    /// native cover page info.
    /// </summary>
    public abstract class FaxCoverPage
    {
        /// <summary>
        /// Stored as given, with no trimming or checks. It is separate from
        /// FaxOptions.RecipientName, so setting one leaves the other unchanged, and the example
        /// program sets both from --recipient.
        /// </summary>
        public string RecipientName
        {
            get
            {
                return this.recipientName;
            }
            set
            {
                this.recipientName = value;
            }
        }
        /// <summary>
        /// Unlike FaxOptions.RecipientNumber, this accepts null and empty strings, and nothing here
        /// copies the number between the two. Keeping them equal is left to the caller.
        /// </summary>
        public string RecipientFaxNumber
        {
            get
            {
                return this.recipientFaxNumber;
            }
            set
            {
                this.recipientFaxNumber = value;
            }
        }
        public string RecipientCompany
        {
            get
            {
                return this.recipientCompany;
            }
            set
            {
                this.recipientCompany = value;
            }
        }
        /// <summary>
        /// Street, city, state, zip and country are separate free-text fields, while the sender has
        /// only the single SenderAddress.
        /// </summary>
        public string RecipientStreetAddress
        {
            get
            {
                return this.recipientStreetAddress;
            }
            set
            {
                this.recipientStreetAddress = value;
            }
        }
        public string RecipientCity
        {
            get
            {
                return this.recipientCity;
            }
            set
            {
                this.recipientCity = value;
            }
        }
        public string RecipientState
        {
            get
            {
                return this.recipientState;
            }
            set
            {
                this.recipientState = value;
            }
        }
        /// <summary>
        /// A string rather than a number, so leading zeros and letters are kept as written.
        /// </summary>
        public string RecipientZip
        {
            get
            {
                return this.recipientZip;
            }
            set
            {
                this.recipientZip = value;
            }
        }
        public string RecipientCountry
        {
            get
            {
                return this.recipientCountry;
            }
            set
            {
                this.recipientCountry = value;
            }
        }
        /// <summary>
        /// Title, department and office location are plain text with no length or content rules.
        /// </summary>
        public string RecipientTitle
        {
            get
            {
                return this.recipientTitle;
            }
            set
            {
                this.recipientTitle = value;
            }
        }
        public string RecipientDepartment
        {
            get
            {
                return this.recipientDepartment;
            }
            set
            {
                this.recipientDepartment = value;
            }
        }
        public string RecipientOfficeLocation
        {
            get
            {
                return this.recipientOfficeLocation;
            }
            set
            {
                this.recipientOfficeLocation = value;
            }
        }
        /// <summary>
        /// Phone numbers are text and are not checked for digits or format.
        /// </summary>
        public string RecipientHomePhone
        {
            get
            {
                return this.recipientHomePhone;
            }
            set
            {
                this.recipientHomePhone = value;
            }
        }
        public string RecipientOfficePhone
        {
            get
            {
                return this.recipientOfficePhone;
            }
            set
            {
                this.recipientOfficePhone = value;
            }
        }
        /// <summary>
        /// Independent of FaxOptions.SenderName, in the same way that RecipientName is independent
        /// of FaxOptions.RecipientName.
        /// </summary>
        public string SenderName
        {
            get
            {
                return this.senderName;
            }
            set
            {
                this.senderName = value;
            }
        }
        /// <summary>
        /// FaxOptions has no matching field, so only a cover page carries the sender's fax number.
        /// </summary>
        public string SenderFaxNumber
        {
            get
            {
                return this.senderFaxNumber;
            }
            set
            {
                this.senderFaxNumber = value;
            }
        }
        public string SenderCompany
        {
            get
            {
                return this.senderCompany;
            }
            set
            {
                this.senderCompany = value;
            }
        }
        public string SenderAddress
        {
            get
            {
                return this.senderAddress;
            }
            set
            {
                this.senderAddress = value;
            }
        }
        public string SenderTitle
        {
            get
            {
                return this.senderTitle;
            }
            set
            {
                this.senderTitle = value;
            }
        }
        /// <summary>
        /// Named SenderDepartment here but SenderDept in FaxOptions. The two are unrelated fields,
        /// and the example fills both from the same --dept value.
        /// </summary>
        public string SenderDepartment
        {
            get
            {
                return this.senderDepartment;
            }
            set
            {
                this.senderDepartment = value;
            }
        }
        public string SenderOfficeLocation
        {
            get
            {
                return this.senderOfficeLocation;
            }
            set
            {
                this.senderOfficeLocation = value;
            }
        }
        public string SenderHomePhone
        {
            get
            {
                return this.senderHomePhone;
            }
            set
            {
                this.senderHomePhone = value;
            }
        }
        public string SenderOfficePhone
        {
            get
            {
                return this.senderOfficePhone;
            }
            set
            {
                this.senderOfficePhone = value;
            }
        }
        /// <summary>
        /// Note and Subject hold the message text for the cover page, kept exactly as set.
        /// </summary>
        public string Note
        {
            get
            {
                return this.note;
            }
            set
            {
                this.note = value;
            }
        }
        public string Subject
        {
            get
            {
                return this.subject;
            }
            set
            {
                this.subject = value;
            }
        }
        
        
        /// <summary>
        /// The constructor assigns no field, so every property reads null until set. Because it is
        /// internal, along with the internal abstract SetCoverPageName, code outside the library
        /// cannot derive new cover page types.
        /// </summary>
        internal FaxCoverPage()
        {
        }

        
        /// <summary>
        /// Each concrete cover page writes its own name into the native cover page structure.
        /// </summary>
        internal abstract unsafe void SetCoverPageName(_FaxCoverPageInfo* faxCoverPageInfo);
        
        /// <summary>
        /// One backing field per property, each written only by its own setter.
        /// </summary>
        private string recipientName;
        private string recipientFaxNumber;
        private string recipientCompany;
        private string recipientStreetAddress;
        private string recipientCity;
        private string recipientState;
        private string recipientZip;
        private string recipientCountry;
        private string recipientTitle;
        private string recipientDepartment;
        private string recipientOfficeLocation;
        private string recipientHomePhone;
        private string recipientOfficePhone;
        private string senderName;
        private string senderFaxNumber;
        private string senderCompany;
        private string senderAddress;
        private string senderTitle;
        private string senderDepartment;
        private string senderOfficeLocation;
        private string senderHomePhone;
        private string senderOfficePhone;
        private string note;
        private string subject;
    }
    
    
    /// <summary>
    /// Fax settings for a job. Only the recipient number is required. All other fields may stay
    /// null.
    /// </summary>
    public class FaxOptions
    {
        /// <summary>
        /// Unchecked, unlike RecipientNumber below. Null is allowed and is the starting value.
        /// </summary>
        public string RecipientName
        {
            get
            {
                return this.recipientName;
            }
            set
            {
                this.recipientName = value;
            }
        }
        public string RecipientNumber
        {
            get
            {
                return this.recipientNumber;
            }
            // Rejects null and "" but accepts whitespace. On failure the previous number is kept.
            set
            {
                // The null test comes first, so Length is never read on a null value.
                if (value != null && value.Length >= 1)
                {
                    this.recipientNumber = value;
                    return;
                }
                // Raised as PrintingException, so a caller that catches only PrintingException
                // also catches this.
                throw new PrintingException("The RecipientNumber property cannot be set to null or an empty string.");
            }
        }
        /// <summary>
        /// The billing code, company, department and sender name below are all stored without any
        /// check.
        /// </summary>
        public string SenderBillingCode
        {
            get
            {
                return this.senderBillingCode;
            }
            set
            {
                this.senderBillingCode = value;
            }
        }
        public string SenderCompany
        {
            get
            {
                return this.senderCompany;
            }
            set
            {
                this.senderCompany = value;
            }
        }
        public string SenderDept
        {
            get
            {
                return this.senderDept;
            }
            set
            {
                this.senderDept = value;
            }
        }
        /// <summary>
        /// This is the sender name for the fax itself. The cover page keeps its own SenderName,
        /// which this property does not fill.
        /// </summary>
        public string SenderName
        {
            get
            {
                return this.senderName;
            }
            set
            {
                this.senderName = value;
            }
        }
        /// <summary>
        /// Holds a reference to the caller's cover page object, not a copy, so changes made to that
        /// object after assignment are seen through this property. Assigning null is allowed.
        /// </summary>
        public FaxCoverPage CoverPage
        {
            get
            {
                return this.coverPage;
            }
            set
            {
                this.coverPage = value;
            }
        }

        /// <summary>
        /// The recipient number is checked the same way as the RecipientNumber setter, so an
        /// instance never holds an empty number. The cover page starts as null.
        /// </summary>
        internal FaxOptions(string recipientNumber)
        {
            // These nulls match the default field values. coverPage is not assigned here, so it
            // also starts null.
            this.recipientName = null;
            this.senderName = null;
            this.senderCompany = null;
            this.senderDept = null;
            this.senderBillingCode = null;
            // Same rule as the RecipientNumber setter but written out separately, so the two
            // copies agree only if both are changed together.
            if (recipientNumber != null && recipientNumber.Length >= 1)
            {
                // Stored as given, so a number containing spaces or dashes is kept as written.
                this.recipientNumber = recipientNumber;
                return;
            }
            // This message names the parameter, while the setter's message names the property, so
            // the two failures can be told apart.
            throw new PrintingException("The recipientNumber parameter cannot be null or an empty string.");
        }

        /// <summary>
        /// recipientNumber is the only field the code checks; every other field accepts any value,
        /// including null.
        /// </summary>
        private string recipientName;
        private string recipientNumber;
        private string senderName;
        private string senderCompany;
        private string senderDept;
        private string senderBillingCode;
        private FaxCoverPage coverPage;
    }
}
