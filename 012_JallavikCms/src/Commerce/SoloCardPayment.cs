/*
 * Parses and validates posted card details for this card type, storing them on the instance
 * GetPayment is called on and returning that instance. Start and expiry dates are built from month
 * and year pairs when both parse. Validation requires a number, a security code and an unexpired
 * expiry date, plus either an issue number or a start date already reached. The start-date test is
 * in IsActive.
 */
namespace Jallavik.Cms.Commerce
{
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Commerce.Exceptions.Payment.CreditCard;
    using System;
    using System.Collections.Specialized;
    using System.Web;

    [Serializable]
    public class SoloCardPayment : PaymentMethod
    {
        #region Fields

        private string _nameOnCard;
        private string _cardNumber;
        /// <summary>
        /// Stays null unless a positive start month and year were posted; a null start never counts
        /// as active.
        /// </summary>
        private CCExpirationDate _startDate;
        private CCExpirationDate _expirationDate;
        private string _issueNumber;
        private string _cardSecurityNumber;
        private string _bankName;

        #endregion Fields

        #region Constructor

        public SoloCardPayment()
        {
        }

        #endregion Constructor

        #region Properties

        public string NameOnCard
        {
            get
            {
                return _nameOnCard;
            }
            set
            {
                _nameOnCard = value;
            }
        }

        public string CardNumber
        {
            get
            {
                return _cardNumber;
            }
            set
            {
                _cardNumber = value;
            }
        }

        public CCExpirationDate StartDate
        {
            get
            {
                return _startDate;
            }
            set
            {
                _startDate = value;
            }
        }

        public CCExpirationDate ExpirationDate
        {
            get
            {
                return _expirationDate;
            }
            set
            {
                _expirationDate = value;
            }
        }

        public string IssueNumber
        {
            get
            {
                return _issueNumber;
            }
            set
            {
                _issueNumber = value;
            }
        }

        public string CardSecurityNumber
        {
            get
            {
                return _cardSecurityNumber;
            }
            set
            {
                _cardSecurityNumber = value;
            }
        }

        public string BankName
        {
            get
            {
                return _bankName;
            }
            set
            {
                _bankName = value;
            }
        }

        #endregion Properties

        #region Methods

        public bool Validate()
        {
            return false;
        }

        public override PaymentMethod GetPayment(NameValueCollection postBackData)
        {
            int tempCardMonth = 0;
            int tempCardYear = 0;

            // Every text field is written before validation, so a thrown exception still leaves
            // this instance holding the posted values. Absent keys become empty strings.
            CardNumber = postBackData["param__ccnumber"] ?? string.Empty;
            CardSecurityNumber = postBackData["param__ccid"] ?? string.Empty;
            BankName = postBackData["param__cardbankname"] ?? string.Empty;
            IssueNumber = postBackData["param__creditcardissuenumber"] ?? string.Empty;
            NameOnCard = postBackData["param__cardholdername"] ?? string.Empty;

            // Both parts must parse as positive ints for a date to be created. If either fails,
            // the property keeps its earlier value, which is null on a fresh instance.
            if (int.TryParse(postBackData["param__startmonthselect"] ?? string.Empty, out tempCardMonth) && tempCardMonth > 0)
            {
                if (int.TryParse(postBackData["param__startyearselect"] ?? string.Empty, out tempCardYear) && tempCardYear > 0)
                {
                    StartDate = new CCExpirationDate();
                    // Setting Month first uses the current year until Year is assigned. A month
                    // above 12 throws from DateTime here.
                    StartDate.Month = (EkEnumeration.CCExpirationMonth)tempCardMonth;
                    StartDate.Year = tempCardYear;
                }
            }

            // The month and year temporaries from the start-date parse are reused and overwritten
            // here.
            if (int.TryParse(postBackData["param__expirationmonthselect"] ?? string.Empty, out tempCardMonth) && tempCardMonth > 0)
            {
                if (int.TryParse(postBackData["param__expirationyearselect"] ?? string.Empty, out tempCardYear) && tempCardYear > 0)
                {
                    ExpirationDate = new CCExpirationDate();
                    ExpirationDate.Month = (EkEnumeration.CCExpirationMonth)tempCardMonth;
                    ExpirationDate.Year = tempCardYear;
                }
            }

            if (CardNumber.Length == 0)
                throw new InvalidNumberException("Missing Card Number");

            int intccid = 0;
            // The security code must parse as an int and be 3 or 4 characters long; "12" and
            // "12345" fail.
            if (CardSecurityNumber.Length == 0 || !int.TryParse(CardSecurityNumber, out intccid) || CardSecurityNumber.Length <= 2 || CardSecurityNumber.Length >= 5)
                throw new InvalidCCIDException("Invalid CCID");

            if (ExpirationDate == null)
                throw new Exception("Missing Credit Card Expiration");

            // Any non-empty issue number satisfies this check on its own. Otherwise the start must
            // be in a past month or the current month.
            if (IssueNumber.Length == 0 && !IsActive())
                throw new CardExpiredException("Invalid Start Date");

            // This runs after the start check, so a card failing both reports the start problem
            // first.
            if (ExpirationDate.IsExpired())
                throw new CardExpiredException("Expired Card");

            return this;
        }

        /// <summary>
        /// If the current month is 9, a start in month 9 or earlier of this year, or in any earlier
        /// year, returns true. Month 10 of this year, any later year, or no start date returns
        /// false.
        /// </summary>
        private bool IsActive()
        {
            if (StartDate != null)
            {
                if (StartDate.Year < DateTime.UtcNow.Year)
                {
                    return true;
                }

                if (StartDate.Year == DateTime.UtcNow.Year)
                {
                    return StartDate.Month.GetHashCode() <= DateTime.UtcNow.Month;
                }

                return false;
            }

            return false;
        }

        #endregion Methods
    }
}
