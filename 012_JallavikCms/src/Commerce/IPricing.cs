using System.Collections.Generic;

using Jallavik.Cms.Common;

namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// Defines the price for an item before discounts
    /// </summary>
    public interface IPricing : ICmsObject
    {
        /// <summary>
        /// Sets the price for an item in all currencies
        /// </summary>
        /// <param name="pricingData"></param>
        /// <returns></returns>
        PricingData SaveEntryPricing(PricingData pricingData, long entryId);

        /// <summary>
        /// Adds a bulk discount
        /// </summary>
        /// <param name="priceData"></param>
        /// <returns></returns>
        TierPriceData AddEntryTierPrice(TierPriceData priceData, long currencyId, decimal listPrice, long entryId);

        /// <summary>
        /// Removes a bulk discount
        /// </summary>
        /// <param name="tierPriceId"></param>
        void DeleteTierPrice(long tierPriceId);

        /// <summary>
        /// Removes the pricing for an entry
        /// </summary>
        /// <param name="entryId"></param>
        void DeleteEntryPricelist(long entryId);

        /// <summary>
        /// Gets currency pricing for a list of entries
        /// </summary>
        /// <param name="criteria"></param>
        /// <returns></returns>
        List<CurrencyPricingData> GetCurrencyPricing(Criteria<TierPriceProperty> criteria);

        /// <summary>
        /// Returns a filtered list of tiered pricing
        /// </summary>
        /// <param name="criteria"></param>
        /// <returns></returns>
        List<TierPriceData> GetTierPricelist(Criteria<TierPriceProperty> criteria);

        /// <summary>
        /// Gets a specific tierprice record
        /// </summary>
        /// <param name="tierPriceId"></param>
        /// <returns></returns>
        TierPriceData GetTierPrice(long tierPriceId);

        /// <summary>
        /// Gets the price and tiered price rows for an entry
        /// </summary>
        /// <param name="entryId"></param>
        /// <param name="criteria"></param>
        /// <returns></returns>
        PricingData GetEntryPricing(long entryId, Criteria<TierPriceProperty> criteria);

        /// <summary>
        /// To publish the price changes. 
        /// </summary>
        /// <param name="entryId"></param>
        void PublishEntryPrices(long entryId);
    }

} // End Namespace
