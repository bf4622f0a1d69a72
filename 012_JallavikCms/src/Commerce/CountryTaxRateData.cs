using System;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// Country Tax rate information.
    /// </summary>
    [Serializable]
    public class CountryTaxRateData : TaxRateData
    {
        /// <summary>
        /// Type id 3 marks a country rate; country details are filled in separately.
        /// </summary>
        private CountryData _country;
        
        /// <summary>
        /// Initializes a new instance of the CountryTaxRateData class.
        /// </summary>
        public CountryTaxRateData()
        { }

        /// <summary>
        /// Initializes a new instance of the CountryTaxRateData class.
        /// </summary>
        /// <param name="countryId">Country id</param>
        /// <param name="taxClassId">Id of the tax classification</param>
        /// <param name="rate">The rate</param>
        public CountryTaxRateData(long countryId, long taxClassId, decimal rate)
            : this(countryId, taxClassId, rate, 0)
        { }

        /// <summary>
        /// Initializes a new instance of the CountryTaxRateData class.
        /// </summary>
        /// <param name="countryId">Country id</param>
        /// <param name="taxClassId">Id of the tax classification</param>
        /// <param name="rate">The rate</param>
        /// <param name="id">id</param>
        public CountryTaxRateData(long countryId, long taxClassId, decimal rate, long id)
            : base(3, countryId, taxClassId, rate, id)
        { }

        /// <summary>
        /// Set or Get the country data.
        /// </summary>
        public CountryData CountryData { get { return this._country; } set { this._country = value; } }
    }
}
