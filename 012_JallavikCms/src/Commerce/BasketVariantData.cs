/*
 * Carries the variant-specific data of a basket item; BasketItem reads this object's SalePrice,
 * TaxClassId, Dimensions and Weight in place of its own when the item's ProductType is Variant.
 * Every reference-typed member starts as an empty object or an empty string, so those BasketItem
 * getters return non-null values for a new variant.
 */
using System;
using System.Xml.Serialization;

namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// Holds BasketVariant data.
    /// </summary>
    [Serializable()]
    public class BasketVariantData {

        #region Constructor

        public BasketVariantData() { }

        #endregion

        #region Members

        private long _id;
        private long _taxClassId;
        /// <summary>
        /// Starts at the same default language id as BasketItem.ProductLanguage.
        /// </summary>
        private long _languageId = 1033;
        private string _sku = "";
        private string _title = "";
        private decimal _listPrice = 0.0M;
        private decimal _salePrice = 0.0M;
        private Weight _weight = new Weight();
        private Dimensions _dimensions = new Dimensions();
        private PricingData _pricing = new PricingData();

        #endregion

        #region Properties

        public long Id
        {
            get { return this._id; }
            set { this._id = value; }
        }

        public long Language
        {
            get { return this._languageId; }
            set { this._languageId = value; }
        }

        public string Sku
        {
            get { return this._sku; }
            set { this._sku = value; }
        }

        public string Title
        {
            get { return this._title; }
            set { this._title = value; }
        }

        public decimal ListPrice
        {
            get { return this._listPrice; }
            set { this._listPrice = value; }
        }

        /// <summary>
        /// Used as the whole sale price of a variant basket item; the item's own base price is not
        /// added to it.
        /// </summary>
        public decimal SalePrice
        {
            get { return this._salePrice; }
            set { this._salePrice = value; }
        }

        public PricingData Pricing
        {
            get { return this._pricing; }
            set { this._pricing = value; }
        }
        
        /// <summary>
        /// BasketItem.TaxClassId returns this value for variant items.
        /// </summary>
        public long TaxClassId
        {
            get { return this._taxClassId; }
            set { this._taxClassId = value; }
        }

        public Dimensions Dimensions
        {
            get { return this._dimensions; }
            set { this._dimensions = value; }
        }

        public Weight Weight
        {
            get { return this._weight; }
            set { this._weight = value; }
        }

        #endregion
    }
}
