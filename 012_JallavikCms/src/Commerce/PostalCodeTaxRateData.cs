using System;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// Postal Code Tax rate information.
    /// </summary>
    [Serializable]
    public class PostalCodeTaxRateData : TaxRateData
    {
        /// <summary>
        /// Type id 1 marks a postal code rate; the postal code text is kept here, not in
        /// TypeItemId.
        /// </summary>
        private string _zip;
        /// <summary>
        /// The region is stored separately, and the base TypeItemId is always 0 for this type.
        /// </summary>
        private long _regionId;
        
        /// <summary>
        /// Initializes a new instance of the PostalCodeTaxRateData class.
        /// </summary>
        public PostalCodeTaxRateData()
        { }

        /// <summary>
        /// Initializes a new instance of the PostalCodeTaxRateData class.
        /// </summary>
        /// <param name="postalCode">Postal code</param>
        /// <param name="regionId">Region id</param>
        /// <param name="taxClassId">Id of the tax classification</param>
        /// <param name="rate">The rate</param>
        public PostalCodeTaxRateData(string postalCode, long regionId, long taxClassId, decimal rate)
            : this(postalCode, regionId, taxClassId, rate, 0)
        { }

        /// <summary>
        /// Initializes a new instance of the PostalCodeTaxRateData class.
        /// </summary>
        /// <param name="postalCode">Postal code</param>
        /// <param name="regionId">Region Id</param>
        /// <param name="taxClassId">Id of the tax classification</param>
        /// <param name="rate">The rate</param>
        /// <param name="id">id</param>
        public PostalCodeTaxRateData(string postalCode, long regionId, long taxClassId, decimal rate, long id)
            : base(1, 0, taxClassId, rate, id)
        {
            // The base receives 0 as its item id, so the postal code identifies the rate only
            // through this field.
            this._zip = postalCode;
            this._regionId = regionId;
        }

        /// <summary>
        /// Set or Get the postal code.
        /// </summary>
        public string PostalCode { get { return this._zip; } set { this._zip = value; } }

        /// <summary>
        /// Set or Get the Region Id.
        /// </summary>
        public long RegionId { get { return this._regionId; } set { this._regionId = value; } }
    }
}
