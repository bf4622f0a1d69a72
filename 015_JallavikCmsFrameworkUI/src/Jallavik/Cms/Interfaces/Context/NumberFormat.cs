/*
 * Passes through a given culture's currency, percent and sign settings from its NumberFormatInfo.
 * Every property reads the stored CultureInfo when it is accessed, so no values are cached here.
 */
using System.Globalization;

namespace Jallavik.Cms.Interfaces.Context
{
    public class NumberFormat
    {
        CultureInfo cultureInfo;

        /// <summary>
        /// The culture is stored as given; a null culture only fails when a property is first read.
        /// </summary>
        public NumberFormat(CultureInfo cultureInfo)
        {
            this.cultureInfo = cultureInfo;
        }

        public int CurrencyDecimalDigits
        {
            get { return cultureInfo.NumberFormat.CurrencyDecimalDigits; }
        }

        public string CurrencyDecimalSeparator
        {
            get { return cultureInfo.NumberFormat.CurrencyDecimalSeparator; }
        }

        public string CurrencyGroupSeparator
        {
            get { return cultureInfo.NumberFormat.CurrencyGroupSeparator; }
        }

        public string NegativeSign
        {
            get { return cultureInfo.NumberFormat.NegativeSign; }
        }

        public string CurrencySymbol
        {
            get { return cultureInfo.NumberFormat.CurrencySymbol; }
        }

        public string PercentDecimalSeparator
        {
            get { return cultureInfo.NumberFormat.PercentDecimalSeparator; }
        }

        public string PercentSymbol
        {
            get { return cultureInfo.NumberFormat.PercentSymbol; }
        }

        public string PositiveSign
        {
            get { return cultureInfo.NumberFormat.PositiveSign; }
        }
    }
}
