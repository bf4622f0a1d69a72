using System;

namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// Shipping Option information - used to create shipping methods
    /// </summary>
    [Serializable]
    public class ShippingOptionData : ShippingBaseData
    {
        /// <summary>
        /// The fee defaults to zero.
        /// </summary>
        private decimal _shippingFee = 0.00M;
        /// <summary>
        /// The default currency id is 840.
        /// </summary>
        private int _currencyId = 840;
        
        /// <summary>
        /// Initializes a new instance of the ShippingOptionData class
        /// </summary>
        public ShippingOptionData() { }

        /// <summary>
        /// Gets or sets the shipping fee
        /// </summary>
        public decimal ShippingFee { get { return this._shippingFee; } set { this._shippingFee = value; } }

        /// <summary>
        /// Gets or sets the currency Id
        /// </summary>
        public int CurrencyId { get { return this._currencyId; } set { this._currencyId = value; } }
    }
}
