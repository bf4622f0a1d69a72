/*
 * Holds a card month and year as a DateTime, and derives expiry checks and month-year strings from
 * it. Setting Month or Year rebuilds the date on day 1 and keeps the other part. The payment
 * parsers set Month first and then Year on a default instance, then call IsExpired.
 */
namespace Jallavik.Cms.Commerce
{
    using System;
    using Jallavik.Cms.Common;

    [Serializable]
    public class CCExpirationDate
    {
        /// <summary>
        /// Starts at the current UTC moment, time of day included, until a constructor or setter
        /// replaces it with day 1 of a month.
        /// </summary>
        private DateTime _date = DateTime.UtcNow;

        public CCExpirationDate()
        {
        }

        public CCExpirationDate(EkEnumeration.CCExpirationMonth month, int year)
        {
            this._date = new DateTime(year, (int)month, 1);
        }

        public DateTime Date
        {
            get
            {
                return this._date;
            }
            set
            {
                this._date = value;
            }
        }

        public EkEnumeration.CCExpirationMonth Month
        {
            get
            {
                return (EkEnumeration.CCExpirationMonth)this._date.Month;
            }
            set
            {
                // The enum value's hash code is passed as the month number, so DateTime throws
                // ArgumentOutOfRangeException if that number is outside 1 to 12.
                this._date = new DateTime(this._date.Year, value.GetHashCode(), 1);
            }
        }

        public int Year
        {
            get
            {
                return this._date.Year;
            }
            set
            {
                // A year outside 1 to 9999 makes the DateTime constructor throw.
                this._date = new DateTime(value, this._date.Month, 1);
            }
        }

        public string To4DigitFormat()
        {
            // Two-digit month, then two-digit year: month 3 of year 2031 gives "0331", and
            // To6DigitFormat gives "032031".
            return this._date.ToString("MMyy");
        }

        public string To6DigitFormat()
        {
            return this._date.ToString("MMyyyy");
        }

        /// <summary>
        /// A card stays valid through its whole expiry month. If the current month is 6 and the
        /// expiry is month 6 of the same year, the result is false; with expiry month 5 it is true.
        /// Any earlier year falls through to true.
        /// </summary>
        public bool IsExpired()
        {
            if (DateTime.UtcNow.Year < this._date.Year)
            {
                return false;
            }
            if (DateTime.UtcNow.Year == this._date.Year)
            {
                if (DateTime.UtcNow.Month <= this._date.Month)
                {
                    return false;
                }
            }
            if (DateTime.UtcNow.Year == this._date.Year)
            {
                if (DateTime.UtcNow.Month > this._date.Month)
                {
                    return true;
                }
            }
            return true;
        }
    }
}
