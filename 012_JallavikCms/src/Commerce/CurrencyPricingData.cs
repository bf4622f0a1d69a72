namespace Jallavik.Cms.Commerce
{
    using System;
    using System.Collections.Generic;
    using Jallavik.Cms.Contracts;
    using System.Linq;
    using Jallavik.Cms.Common;
    using Microsoft.Practices.EnterpriseLibrary.Validation;

    /// <summary>
    /// Prices for one currency. The quantity-1 tier is the sale price.
    /// </summary>
    [Serializable]
    public class CurrencyPricingData
    {
        #region Constructor

        /// <summary>
        /// Initializes a new instance of the CurrencyPricingData class.
        /// </summary>
        public CurrencyPricingData() { }

        /// <summary>
        /// Initializes a new instance of the CurrencyPricingData class.
        /// </summary>
        public CurrencyPricingData(long currencyId, decimal listPrice, EkEnumeration.PricingType pricingType)
        {
            _currencyId = currencyId;
            _listPrice = listPrice;
            _pricingType = pricingType;
        }

        /// <summary>
        /// Stores salePrice as the quantity-1 tier price. The _salePrice field and PricingType are
        /// left at their defaults.
        /// </summary>
        public CurrencyPricingData(long currencyId, decimal listPrice, decimal salePrice)
        {            
            _tierPrices.Add(new TierPriceData(1, salePrice));
            _listPrice = listPrice;
            _currencyId = currencyId;
        }
        #endregion

        #region Fields

        private long _currencyId;
        private int _numericIsoCode;
        private string _alphaIsoCode = "";
        private decimal _listPrice = 0.00m;
        private List<TierPriceData> _tierPrices = new List<TierPriceData>();
        private List<EntryPricebookData> _pricebookPrices = new List<EntryPricebookData>();
        private decimal _salePrice = 0.00m;
        private EkEnumeration.PricingType _pricingType;
        #endregion

        #region Public properties

        /// <summary>
        /// Gets or sets the currency Id of the pricing.
        /// </summary>
        public long CurrencyId
        {
            get { return _currencyId; }
            set { _currencyId = value; }
        }

        /// <summary>
        /// Gets or sets the numeric ISO-4217 currency identifier (may be 0).
        /// </summary>
        /// <remarks>This value differs from the CurrencyID, which must always be good in the database, so may be different in an import case where the currency has not yet been imported.</remarks>
        public int NumericIsoCode
        {
            get { return _numericIsoCode; }
            set { _numericIsoCode = value; }
        }

        /// <summary>
        /// Gets or sets the alpha ISO-4217 currency identifier (may be empty).
        /// </summary>
        /// <remarks>This value differs from the CurrencyID, which must always be good in the database, so may be different in an import case where the currency has not yet been imported.</remarks>
        public string AlphaIsoCode
        {
            get { return _alphaIsoCode; }
            set { _alphaIsoCode = value; }
        }

        /// <summary>
        /// Gets or sets the list price of the pricing for the specified currency. This is the price (prior to Pricebook and/or Promotion price modifications) for a quantity of one.
        /// </summary>
        public decimal ListPrice
        {
            get { return _listPrice; }
            set { _listPrice = value; }
        }

        /// <summary>
        /// Gets the tier prices based on the quantity purchased.
        /// </summary>
        /// <value>The tier prices.</value>
        public List<TierPriceData> TierPrices
        {
            // There is no setter, so tiers must be added to the returned list.
            get { return _tierPrices; }
        }

        /// <summary>
        /// Gets or sets the pricebook prices.
        /// </summary>
        /// <value>The pricebook prices.</value>
        public List<EntryPricebookData> PricebookPriceList
        {
            get { return _pricebookPrices; }
            set { _pricebookPrices = value; }
        }

        /// <summary>
        /// Gets the sale price for a single quantity.
        /// </summary>
        /// <remarks>If you need a price for another quantity use <see cref="GetSalePrice(Int32)"/></remarks>
        /// <value>The sale price.</value>
        public decimal SalePrice
        {
            get { return GetSalePrice(1); }
        }

        /// <summary>
        /// Gets or sets the type of the pricing.
        /// </summary>
        /// <value>The type of the pricing.</value>
        public EkEnumeration.PricingType PricingType
        {
            get { return _pricingType; }
            set { _pricingType = value; }
        }
        #endregion

        #region Public methods

        /// <summary>
        /// Gets the tier price.
        /// </summary>
        /// <param name="quantity">The quantity.</param>
        /// <returns></returns>
        private TierPriceData GetTierPrice(int quantity)
        {
            // Picks the tier with the largest Quantity that is not above the requested quantity.
            // For tiers at 1 and 10, a quantity of 7 uses tier 1 and a quantity of 12 uses tier
            // 10. A quantity below the lowest tier returns null.
            if (quantity < 0) throw new Exception("Quantity cannot be negative.");
            if (_tierPrices.Count == 0) return null;

            // This sorts the shared list in place, using TierPriceData's own ordering, and the
            // walk below depends on that order. Calling it while another caller enumerates the
            // list will break the enumeration.
            _tierPrices.Sort();

            TierPriceData price = null;
            foreach (TierPriceData curPrice in _tierPrices)
            {
                if (quantity < curPrice.Quantity) break;
                if (quantity == curPrice.Quantity)
                {
                    price = curPrice;
                    break;
                }
                if (quantity > curPrice.Quantity)
                {
                    price = curPrice;
                }
            }

            return price;
        }

        /// <summary>
        /// Gets the sale price.
        /// </summary>
        /// <param name="quantity">The quantity.</param>
        /// <returns></returns>
        public decimal GetSalePrice(int quantity)
        {
            // A quantity of 0, or a list with no tiers, gives a sale price of 0 rather than an
            // error. A negative quantity throws.
            TierPriceData tierPrice = GetTierPrice(quantity);
            if (tierPrice == null)
            {
                return decimal.Zero;
            }
            
            return tierPrice.SalePrice;
        }

        public ValidationResults Validate()
        {
            ValidationResults results = new ValidationResults();
            if (CurrencyId <= 0)
            {
                results.AddResult(new ValidationResult(Errors.CurrencyPricing_CurrencyIdRequired, this, "CurrencyId", "", null));
            }

            // A valid pricing needs a tier with Quantity 1 so that SalePrice resolves. Each tier's
            // own validation errors are also merged into the results.
            bool hasOneTier = false;
            foreach (TierPriceData tier in TierPrices)
            {
                if (tier.Quantity == 1)
                    hasOneTier = true;

                ValidationResults childResults = tier.Validate();
                if (!childResults.IsValid)
                {
                    results.AddAllResults(childResults);
                }
            }

            if (!hasOneTier)
            {
                results.AddResult(new ValidationResult(Errors.CurrencyPricing_SingleTierRequired, this, "TierPrices", "", null));
            }

            return results;
        }

        /// <summary>
        /// Does not copy tier prices or pricebook prices, so the clone has an empty TierPrices list
        /// and fails Validate until tiers are added.
        /// </summary>
        public CurrencyPricingData Clone()
        {
            CurrencyPricingData clonedObject = new CurrencyPricingData(_currencyId, _listPrice, _pricingType) { AlphaIsoCode = _alphaIsoCode, NumericIsoCode = _numericIsoCode };
            return clonedObject;
        }

        #endregion
    }
} //Namespace: Jallavik.Cms.Commerce
