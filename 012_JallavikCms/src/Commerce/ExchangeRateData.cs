namespace Jallavik.Cms.Commerce
{
    using Microsoft.Practices.EnterpriseLibrary.Validation;
    using System;

    /// <summary>
    /// Rate for converting from the base currency to the exchange currency.
    /// </summary>
    [Serializable]
    public class ExchangeRateData
    {
        #region Constructor

        public ExchangeRateData() { }

        public ExchangeRateData(int baseCurrencyId, int exchangeCurrencyId, decimal rate, DateTime? effectiveDate)
        {
            _baseCurrencyId = baseCurrencyId;
            _exchangeCurrencyId = exchangeCurrencyId;
            _rate = rate;
            _effectiveDate = effectiveDate;
        }

        #endregion

        #region Fields

        private int _baseCurrencyId;
        private int _exchangeCurrencyId;
        private decimal _rate;
        private DateTime? _effectiveDate;

        #endregion

        #region Public properties

        /// <summary>
        /// Gets or sets the currency Id of the base currency.
        /// </summary>
        public int BaseCurrencyId
        {
            get { return _baseCurrencyId; }
            set { _baseCurrencyId = value; }
        }

        /// <summary>
        /// Gets or sets the currency Id of the currency being exchanged.
        /// </summary>
        public int ExchangeCurrencyId
        {
            get { return _exchangeCurrencyId; }
            set { _exchangeCurrencyId = value; }
        }

        /// <summary>
        /// Gets or sets the exchange rate. Exchange rates are determined using factors such as interest rates, inflation and current account deficits.
        /// The exchange rate of a given currency with another currency is computed by finding the amount of the second currency the base currency would sell for.
        /// For example, ExchangeRate = [Base Currency] / [Exchange Currency]. 1 USD = 0.70 EUR will have an exchange rate = 0.7 for USD -> EUR conversion 
        /// </summary>
        public decimal Rate
        {
            get { return _rate; }
            set { _rate = value; }
        }

        /// <summary>
        /// Gets or sets the date on which the exchange rate takes effect and comes into force.
        /// </summary>
        public DateTime? EffectiveDate
        {
            get { return _effectiveDate; }
            set { _effectiveDate = value; }
        }

        #endregion

        /// <summary>
        /// Rate is not checked, so a zero or negative rate passes validation.
        /// </summary>
        public ValidationResults Validate()
        {
            ValidationResults results = new ValidationResults();
            if (BaseCurrencyId <= 0)
            {
                // This uses the exchange-currency message for a missing base currency, and the
                // member name is spelled "BaseCurencyId".
                results.AddResult(new ValidationResult(Jallavik.Cms.Contracts.Errors.ExchangeRate_ExchangeCurrencyRequired, this, "BaseCurencyId", "", null));
            }

            if (ExchangeCurrencyId <= 0)
            {
                results.AddResult(new ValidationResult(Jallavik.Cms.Contracts.Errors.ExchangeRate_ExchangeCurrencyRequired, this, "ExchangeCurrencyId", "", null));
            }

            if (EffectiveDate == null)
            {
                results.AddResult(new ValidationResult(Jallavik.Cms.Contracts.Errors.ExchangeRate_EffectiveDateRequired, this, "EffectiveDate", "", null));
            }

            return results;
        }

        /// <summary>
        /// Multiplies by Rate without rounding. For example, at a rate of 0.7 a price of 10.00
        /// becomes 7.000.
        /// </summary>
        public decimal ConvertPrice(decimal basePrice)
        {
            return (basePrice * Rate);
        }
    }
} //Namespace: Jallavik.Cms.Commerce
