using System;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// Region Tax rate information.
    /// </summary>
    [Serializable]
    public class RegionTaxRateData : TaxRateData
    {
        /// <summary>
        /// Type id 2 marks a region rate, with the region id stored as TypeItemId.
        /// </summary>
        private RegionData _region;
        
        /// <summary>
        /// Initializes a new instance of the RegionTaxRateData class.
        /// </summary>
        public RegionTaxRateData()
        { }

        /// <summary>
        /// Initializes a new instance of the RegionTaxRateData class.
        /// </summary>
        /// <param name="regionId">Region id</param>
        /// <param name="taxClassId">Id of the tax classification</param>
        /// <param name="rate">The rate</param>
        public RegionTaxRateData(long regionId, long taxClassId, decimal rate)
            : this(regionId, taxClassId, rate, 0)
        { }

        /// <summary>
        /// Initializes a new instance of the RegionTaxRateData class.
        /// </summary>
        /// <param name="regionId">Region id</param>
        /// <param name="taxClassId">Id of the tax classification</param>
        /// <param name="rate">The rate</param>
        /// <param name="id">id</param>
        public RegionTaxRateData(long regionId, long taxClassId, decimal rate, long id)
            : base(2, regionId, taxClassId, rate, id)
        { }

        /// <summary>
        /// Set or Get the Region data.
        /// </summary>
        public RegionData RegionData { get { return this._region; } set { this._region = value; } }
    }
}
