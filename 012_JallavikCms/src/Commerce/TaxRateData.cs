using System;
using System.Runtime.Serialization;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// Tax Rate search criteria
    /// </summary>
    [Serializable]
    [DataContract]
    public class TaxRateCriteria : Criteria<TaxRateProperty>
    {
        /// <summary>
        /// Initializes a new instance of the TaxRateCriteria class.
        /// </summary>
        public TaxRateCriteria() : this(TaxRateProperty.RateId, EkEnumeration.OrderByDirection.Ascending) { }

        /// <summary>
        /// Initializes a new instance of the TaxRateCriteria class.
        /// </summary>
        /// <param name="orderByField">The field to order by</param>
        /// <param name="orderByDirection">Direction to order by</param>
        public TaxRateCriteria(TaxRateProperty orderByField, EkEnumeration.OrderByDirection orderByDirection) : base(orderByField, orderByDirection) { }
    }


    /// <summary>
    /// Tax Rate information - used to create Tax Rates
    /// </summary>
    [Serializable]
    public class TaxRateData
    {
        /// <summary>
        /// TypeId picks the kind of rate (1 postal code, 2 region, 3 country) and TypeItemId holds
        /// the id of that item.
        /// </summary>
        private long _id, _typeId, _typeItemId, _taxClassId;
        /// <summary>
        /// The rate is stored as given and has no range check.
        /// </summary>
        private decimal _rate;
        
        /// <summary>
        /// Initializes a new instance of the TaxRateData class.
        /// </summary>
        public TaxRateData()
        { }

        /// <summary>
        /// Initializes a new instance of the TaxRateData class.
        /// </summary>
        /// <param name="typeId">Id of the taxation type. 1 = zip, 2 = state, 3 = country</param>
        /// <param name="typeItemId">Taxation type item id. The type can be a zip code, state, or country.</param>
        /// <param name="taxClassId">Id of the tax classification</param>
        /// <param name="rate">The rate</param>
        public TaxRateData(long typeId, long typeItemId, long taxClassId, decimal rate)
            : this(typeId, typeItemId, taxClassId, rate, 0)
        { }

        /// <summary>
        /// Initializes a new instance of the TaxRateData class.
        /// </summary>
        /// <param name="typeId">Id of the taxation type. 1 = zip, 2 = state, 3 = country</param>
        /// <param name="typeItemId">Taxation type item id. The type can be a zip code, state, or country.</param>
        /// <param name="taxClassId">Id of the tax classification</param>
        /// <param name="rate">The rate</param>
        /// <param name="id">id</param>
        public TaxRateData(long typeId, long typeItemId, long taxClassId, decimal rate, long id)
        {
            // The subclasses fix typeId, so a rate created through them keeps its kind unless
            // TypeId is set later.
            this._typeId = typeId;
            this._typeItemId = typeItemId;
            this._taxClassId = taxClassId;
            this._rate = rate;
            this._id = id;
        }

        /// <summary>
        /// Returns or sets the id of the tax_rate_tbl.
        /// </summary>
        public long Id { get { return this._id; } set { this._id = value; } }

        /// <summary>
        /// Returns or sets the id of the tax_type_tbl.
        /// </summary>
        public long TypeId { get { return this._typeId; } set { this._typeId = value; } }

        /// <summary>
        /// Returns or sets the id of the taxation type. This is the zip, state, or country.
        /// </summary>
        public long TypeItemId { get { return this._typeItemId; } set { this._typeItemId = value; } }

        /// <summary>
        /// Returns or sets the tax classification's id.
        /// </summary>
        public long TaxClassId { get { return this._taxClassId; } set { this._taxClassId = value; } }

        /// <summary>
        /// Returns or sets the rate percentage a state or country collects.  This rate is assessed during purchase checkout.
        /// </summary>
        public decimal Rate { get { return this._rate; } set { this._rate = value; } }
    }
}
