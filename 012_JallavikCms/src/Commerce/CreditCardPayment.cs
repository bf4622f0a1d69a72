/*
 * Builds a validated CreditCardPayment from posted form fields. GetPayment reads the number,
 * security code, card type and expiry month and year, and rejects missing or malformed values with
 * exceptions. It then turns month and year into a CCExpirationDate that must pass IsExpired. It
 * returns a new instance holding the number, security code and expiry.
 */
namespace Jallavik.Cms.Commerce
{
    using System;
    using System.Collections.Specialized;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Commerce.Exceptions.Payment.CreditCard;

    [Serializable]
    public class CreditCardPayment : PaymentMethod
    {
        private string _ccid = null;
        private string _ccnumber = null;
        /// <summary>
        /// Defaults to an expiry instance set to the current moment, so ExpirationDate on a new
        /// object is not null unless null is assigned.
        /// </summary>
        private CCExpirationDate _ccexpdate = new CCExpirationDate();

        public CreditCardPayment()
        {
        }

        public CreditCardPayment(string number, CCExpirationDate expirationDate, string ccid)
        {
            this._ccexpdate = expirationDate;
            this._ccnumber = number;
            this._ccid = ccid;
        }

        /// <summary>
        /// GetPayment does not set this, so a parsed payment leaves it null.
        /// </summary>
        public string TypeName { get; set; }

        public CCExpirationDate ExpirationDate
        {
            get
            {
                return this._ccexpdate;
            }
            set
            {
                this._ccexpdate = value;
            }
        }

        public string Number
        {
            get
            {
                return this._ccnumber;
            }
            set
            {
                this._ccnumber = value;
            }
        }

        public string CCID
        {
            get
            {
                return this._ccid;
            }
            set
            {
                this._ccid = value;
            }
        }

        public override PaymentMethod GetPayment(NameValueCollection postBackData)
        {
            string msg = string.Empty;
            string number = string.Empty;
            string ccid = string.Empty;

            int tempMonth = 0;
            int tempYear = 0;
            long tempCardType = 0;
            long cardtype = 0;
            int month = 0;
            int Year = 0;

            msg = postBackData["param__ccnumber"];
            if (msg != null)
                number = msg;

            msg = postBackData["param__ccid"];
            if (msg != null)
                ccid = msg;

            // The card type only has to parse as a positive long. It is checked for presence below
            // but not copied onto the result.
            msg = postBackData["param__creditcardtypeselect"];
            if (msg != null)
                if (long.TryParse(msg, out tempCardType) && tempCardType > 0)
                    cardtype = tempCardType;

            msg = postBackData["param__expirationmonthselect"];
            if (msg != null)
                if (int.TryParse(msg, out tempMonth) && tempMonth > 0)
                    month = tempMonth;

            msg = postBackData["param__expirationyearselect"];
            if (msg != null)
                if (int.TryParse(msg, out tempYear) && tempYear > 0)
                    Year = tempYear;

            if (number.Length == 0)
                throw new InvalidNumberException("Missing Credit Card Number");

            int intccid = 0;
            // The security code must parse as an int and be 3 or 4 characters long: "123" and
            // "1234" pass, while "12", "12345" and "12a" fail.
            if (ccid.Length == 0 || !int.TryParse(ccid, out intccid) || ccid.Length <= 2 || ccid.Length >= 5)
                throw new InvalidCCIDException("Invalid CCID");

            if (cardtype == 0)
                throw new Exception("Missing Credit Card Type");

            if (month == 0)
                throw new Exception("Missing Credit Card Expiration-Month");

            if (Year == 0)
                throw new Exception("Missing Credit Card Expiration-Year");

            CCExpirationDate ccexpdate = new CCExpirationDate();
            // Month is set before Year, so the rebuilt date first takes the current year and then
            // the posted one. A month above 12 throws from DateTime here rather than raising a
            // payment exception.
            ccexpdate.Month = (EkEnumeration.CCExpirationMonth)month;
            ccexpdate.Year = Year;

            // A card whose expiry month is the current month still passes here.
            if (ccexpdate.IsExpired())
                throw new CardExpiredException("Expired Credit Card");

            CreditCardPayment creditCardPayment = new CreditCardPayment();
            creditCardPayment.ExpirationDate = ccexpdate;
            creditCardPayment.Number = number;
            creditCardPayment.CCID = ccid;
            return creditCardPayment;
        }
    }
}
