using System;
using System.Runtime.InteropServices;

namespace Evviria.PDF.Printing
{
    /// <summary> Represents the options for submitting a fax document through the fax service. 
    /// </summary>
#pragma warning disable 1591

    public class FaxOptions
    {
        /// <summary>
        /// The optional strings below may stay null. Only RecipientNumber validates its value.
        /// </summary>
        private string _recipientName;

        private string _recipientNumber;

        private string _senderName;

        private string _senderCompany;

        private string _senderDept;

        private string _senderBillingCode;

        /// <summary>
        /// Null until assigned; the constructor does not set a cover page.
        /// </summary>
        private FaxCoverPage _coverPage;

        /// <summary>
        /// Gets or sets a string for recipient name.
        /// </summary>
        /// <remarks>
        /// This property will be used for fax cover page info.
        /// This string value is optional. If this property is not set, the string value for recipient name will be empty.
        /// </remarks>
        public string RecipientName
        {
            get { return _recipientName; }
            set { _recipientName = value; }
        }

        /// <summary>
        /// Gets or sets a string for recipient number.
        /// </summary>
        /// <remarks>
        /// This property is required to be set. It will be used for fax cover page info.
        /// This property cannot be null or an empty string. The length for this string value must be greater than or equal to 1.
        /// </remarks>
        public string RecipientNumber
        {
            get { return _recipientNumber; }
            // Applies the same rule as the constructor, so once an instance exists the number is
            // never null or empty. For example, "5" is accepted and "" throws PrintingException.
            set
            {
                if (value != null && value.Length >= 1)
                {
                    _recipientNumber = value;
                }
                else
                {
                    throw new PrintingException("The RecipientNumber property cannot be set to null or an empty string.");
                }

            }
        }

        /// <summary>
        /// Gets or sets a string for sender's billing code.
        /// </summary>
        /// <remarks>
        /// This property will be used for fax cover page info.
        /// This string value is optional. If this property is not set, the string value for sender's billing code will be empty.
        /// </remarks>
        public string SenderBillingCode
        {
            get { return _senderBillingCode; }
            set { _senderBillingCode = value; }
        }

        /// <summary>
        /// Gets or sets a string for sender's company.
        /// </summary>
        /// <remarks>
        /// This property will be used for fax cover page info.
        /// This string value is optional. If this property is not set, the string value for sender's company will be empty.
        /// </remarks>
        public string SenderCompany
        {
            get { return _senderCompany; }
            set { _senderCompany = value; }
        }

        /// <summary>
        /// Gets or sets a string for sender's department.
        /// </summary>
        /// <remarks>
        /// This property will be used for fax cover page info.
        /// This string value is optional. If this property is not set, the string value for sender's department will be empty.
        /// </remarks>
        public string SenderDept
        {
            get { return _senderDept; }
            set { _senderDept = value; }
        }

        /// <summary>
        /// Gets or sets a string for sender's name.
        /// </summary>
        /// <remarks>
        /// This property will be used for fax cover page info.
        /// This string value is optional. If this property is not set, the string value for sender's name will be empty.
        /// </remarks>
        public string SenderName
        {
            get { return _senderName; }
            set { _senderName = value; }
        }

        /// <summary>
        /// Gets or sets a string for fax cover page.
        /// </summary>
        /// <remarks>
        /// This property will be used for fax cover page info.
        /// This string value is optional. If this property is not set, the string value for fax cover page will be empty.
        /// </remarks>
        public FaxCoverPage CoverPage
        {
            get { return _coverPage; }
            set { _coverPage = value; }
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="FaxOptions"/> class.
        /// </summary>
        /// <param name="recipientNumber">The recipient number for target fax.</param>
        internal FaxOptions(string recipientNumber)
        {
            // Only the recipient number is required. The constructor throws before returning an
            // instance without one.
            _recipientName = null;
            _senderName = null;
            _senderCompany = null;
            _senderDept = null;
            _senderBillingCode = null;

            // A length of at least 1 is just a non-empty check, so whitespace-only input such as "
            // " passes.
            if (recipientNumber != null && recipientNumber.Length >= 1)
            {
                _recipientNumber = recipientNumber;
            }
            else
            {
                throw new PrintingException("The recipientNumber parameter cannot be null or an empty string.");
            }
        }

        /// <summary>
        /// Fills the structure with HGlobal copies of the options (zero for a null one);
        /// FreeFaxOptions frees them. Nothing gives a TSID, so it stays zero.
        /// </summary>
        internal unsafe void GetFaxOptions(_FaxOptions* faxOptions)
        {
            faxOptions->recipientName = (long)Marshal.StringToHGlobalUni(_recipientName);
            faxOptions->recipientNumber = (long)Marshal.StringToHGlobalUni(_recipientNumber);
            faxOptions->senderName = (long)Marshal.StringToHGlobalUni(_senderName);
            faxOptions->senderCompany = (long)Marshal.StringToHGlobalUni(_senderCompany);
            faxOptions->senderDept = (long)Marshal.StringToHGlobalUni(_senderDept);
            faxOptions->senderBillingCode = (long)Marshal.StringToHGlobalUni(_senderBillingCode);
        }

        /// <summary>
        /// Frees the native string buffers in the options structure and zeros each field, so a
        /// second call releases nothing twice. It reads none of this object's fields.
        /// </summary>
        internal unsafe void FreeFaxOptions(_FaxOptions* faxOptions)
        {

            // Optional fields are freed only when non-zero, and are cleared afterwards.
            long recipientName = faxOptions->recipientName;
            if (recipientName != 0)
            {
                Marshal.FreeHGlobal(new IntPtr(recipientName));
                faxOptions->recipientName = 0;
            }

            // The recipient number and tsid are freed without a zero check. Each must be zero or a
            // valid HGlobal buffer, since freeing zero does nothing.
            Marshal.FreeHGlobal(new IntPtr(faxOptions->recipientNumber));
            faxOptions->recipientNumber = 0;

            Marshal.FreeHGlobal(new IntPtr(faxOptions->tsid));
            faxOptions->tsid = 0;

            long senderName = faxOptions->senderName;
            if (senderName != 0)
            {
                Marshal.FreeHGlobal(new IntPtr(senderName));
                faxOptions->senderName = 0;
            }

            long senderCompany = faxOptions->senderCompany;
            if (senderCompany != 0)
            {
                Marshal.FreeHGlobal(new IntPtr(senderCompany));
                faxOptions->senderCompany = 0;
            }

            long senderDept = faxOptions->senderDept;
            if (senderDept != 0)
            {
                Marshal.FreeHGlobal(new IntPtr(senderDept));
                faxOptions->senderDept = 0;
            }

            long senderBillingCode = faxOptions->senderBillingCode;
            if (senderBillingCode != 0)
            {
                Marshal.FreeHGlobal(new IntPtr(senderBillingCode));
                faxOptions->senderBillingCode = 0;
            }

        }

    }
}
