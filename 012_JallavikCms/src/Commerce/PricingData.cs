using System;
using System.Collections.Generic;
using System.Linq;
using Jallavik.Cms.Common;
using Microsoft.Practices.EnterpriseLibrary.Validation;

namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// Catalog entry pricing data.
    /// </summary>
    [Serializable]
    public class PricingData
    {
        /// <summary>
        /// Null means a one-time price; IsRecurringPrice is derived from this field alone.
        /// </summary>
        private RecurrenceData _recurrence;
        /// <summary>
        /// This flag is never read; IsRecurringPrice looks only at Recurrence.
        /// </summary>
        private bool _isRecurringPrice;
        private List<CurrencyPricingData> _currencyPricelist = new List<CurrencyPricingData>();

        /// <summary>
        /// Initializes a new instance of the PricingData class.
        /// </summary>
        public PricingData()
        {
        }

        /// <summary>
        /// Initializes a new instance of the PricingData class.
        /// </summary>
        /// <param name="currencyPricelist">Price list of all currency being supported by catalog entry</param>
        public PricingData(List<CurrencyPricingData> currencyPricelist)
        {
            // The given list is stored as is, not copied, so later changes by the caller show up
            // here. A null list makes every lookup and Validate throw.
            _currencyPricelist = currencyPricelist;
        }

        /// <summary>
        /// Initializes a new instance of the Pricing class.
        /// </summary>
        /// <param name="currencyId">The currency of the price</param>
        /// <param name="salePrice">Current catalog entry price</param>
        /// <param name="listPrice">The catalog entry list price</param>
        public PricingData(long currencyId, decimal salePrice, decimal listPrice)
        {
            // The three-argument constructor takes the list price before the sale price, the
            // reverse of this constructor's order.
            _currencyPricelist.Add(new CurrencyPricingData(currencyId, listPrice, salePrice));
        }

        /// <summary>
        /// Gets / Sets the list of all active currencies along with their corresponding prices. 
        /// </summary>
        public List<CurrencyPricingData> CurrencyPricelist { get { return this._currencyPricelist; } set { this._currencyPricelist = value; } }

        /// <summary>
        /// Gets whether or not this price is a recurring payment
        /// </summary>
        public bool IsRecurringPrice { get { return this.Recurrence != null; } }

        /// <summary>
        /// Gets / Sets the recurrence data if this is a recurring payment.
        /// </summary>
        public RecurrenceData Recurrence { get { return this._recurrence; } set { this._recurrence = value; } }

        /// <summary>
        /// Validate the pricing parts
        /// </summary>
        /// <returns>List of error messages</returns>
        public ValidationResults Validate()
        {
            // Collects the errors of this object and of every currency entry into one result set.
            ValidationResults results = new ValidationResults();

            // IsRecurringPrice is true only when Recurrence is set, so this condition can never
            // add a result.
            if (this.IsRecurringPrice && this.Recurrence == null)
                results.AddResult(new ValidationResult("Recurrence property cannot be null for recurring price", this, "Recurrence", "", null));

            foreach (CurrencyPricingData entry in this.CurrencyPricelist)
            {
                // Each currency entry validates itself, and only failing results are merged in.
                ValidationResults currencyPricingResults = entry.Validate();
                if (!currencyPricingResults.IsValid)
                    results.AddAllResults(currencyPricingResults);

                // For recurring prices, more than one tier is reported as an error, and every tier
                // is then stamped with this price's recurrence id.
                if (this.IsRecurringPrice)
                {
                    // Check to see if were using tiers. If its a recurring price tiers aren't allowed!
                    if (entry.TierPrices.Count > 1)
                        results.AddResult(new ValidationResult("Tiers are not allowed for recurring payments.", this, "", "", null));

                    // Validate changes the tiers as well as checking them, so calling it has side
                    // effects.
                    foreach (Commerce.TierPriceData tier in entry.TierPrices)
                    {
                        // If the tier has a different recurrence make it match the pricing entry.
                        // those tiers will be removed later because the combination will conflict
                        // in the database.
                        if (this.Recurrence != null)
                            tier.RecurrenceId = this.Recurrence.Id;
                    }
                }
            }

            // An empty price list gives a valid result unless a recurrence error was added.
            return results;
        }

        /// <summary>
        /// Removes all tiers from all pricing entries. Used to remove tiers from recurring pricing.
        /// </summary>
        public void RemoveAllTiers()
        {
            // Keeps only the tiers with quantity 1 or less, which leaves the base price in place.
            foreach (CurrencyPricingData entry in this.CurrencyPricelist)
            {
                // The loop runs backwards so that removing an item does not shift the entries
                // still to be visited.
                for (int i = entry.TierPrices.Count - 1; i >= 0; i--)
                {
                    if (entry.TierPrices[i].Quantity > 1)
                        entry.TierPrices.Remove(entry.TierPrices[i]);
                }
            }
        }

        #region GetSalePrice

        /// <summary>
        /// Returns the sale price of the product in the specified currency
        /// </summary>
        /// <param name="quantity">The quantity of the product.</param>
        /// <param name="alphaIsoCode">The 3 letter alphabetic code of the currency. e.g. USD, GBP, EUR </param>
        /// <returns>Sale price of the product.</returns>
        public decimal GetSalePrice(int quantity, string alphaIsoCode)
        {
            // An unknown currency gives an empty CurrencyPricingData, not null, so this call never
            // fails for a missing currency.
            return GetCurrencyByIso(alphaIsoCode).GetSalePrice(quantity);
        }

        /// <summary>
        /// Returns the sale price of the product in the specified currency
        /// </summary>
        /// <param name="quantity">The quantity of the product.</param>
        /// <param name="numericIsoCode">The 3 digit numeric code for the currency e.g. 840, 978 </param>
        /// <returns>Sale price of the product.</returns>
        public decimal GetSalePriceByIsoNumber(int quantity, int numericIsoCode)
        {
            // Same fallback as the alphabetic lookup: a missing numeric code prices against an
            // empty entry.
            return GetCurrencyByIsoNumber(numericIsoCode).GetSalePrice(quantity);
        }

        /// <summary>
        /// Returns the sale price of the product in the specified currency
        /// </summary>
        /// <param name="quantity">The quantity of the product.</param>
        /// <param name="currencyId">The Unique ID of the currency type to return the sale price</param>
        /// <returns>Sale price of the product.</returns>
        public decimal GetSalePriceByCurrencyId(int quantity, long currencyId)
        {
            // A missing currency id falls back to an empty entry instead of throwing.
            return GetCurrencyById(currencyId).GetSalePrice(quantity);
        }

        #endregion

        #region GetListPrice

        /// <summary>
        /// Returns the list price of the product in the specified currency
        /// </summary>
        /// <param name="alphaIsoCode">The 3 letter alphabetic code of the currency. e.g. USD, GBP, EUR</param>
        /// <returns>List price of the product.</returns>
        public decimal GetListPrice(string alphaIsoCode)
        {
            // An unmatched code returns the list price of a new, empty entry.
            return GetCurrencyByIso(alphaIsoCode).ListPrice;
        }

        /// <summary>
        /// Returns the list price of the product in the specified currency
        /// </summary>
        /// <param name="numericIsoCode">The 3 digit numeric code for the currency e.g. 840, 978</param>
        /// <returns>List price of the product.</returns>
        public decimal GetListPriceByIsoNumber(int numericIsoCode)
        {
            // A numeric code that is not found gives the list price of an empty entry.
            return GetCurrencyByIsoNumber(numericIsoCode).ListPrice;
        }

        /// <summary>
        /// Returns the list price of the product in the specified currency
        /// </summary>
        /// <param name="currencyId">The Unique ID of the currency type to return the list price</param>
        /// <returns>List price of the product.</returns>
        public decimal GetListPriceByCurrencyId(long currencyId)
        {
            // A currency id that is not found gives the list price of an empty entry.
            return GetCurrencyById(currencyId).ListPrice;
        }

        #endregion


        /// <summary>
        /// Returns the currency pricing data for the specified currency. 
        /// </summary>
        /// <param name="currencyId">The Unique ID of the currency type to return the data for</param>
        /// <returns>Returns the CurrencyPricingData for the specified currency</returns>
        public CurrencyPricingData GetCurrencyById(long currencyId)
        {
            // A linear scan that returns the first match, so with duplicate currency ids only the
            // first entry is used.
            for (int i = 0; i < _currencyPricelist.Count; i++)
                if (this._currencyPricelist[i].CurrencyId == currencyId)
                    return this._currencyPricelist[i];

            // The returned empty entry is not added to the list, so changes to it are lost.
            return new CurrencyPricingData();
        }
    
        /// <summary>
        /// Returns the currency pricing data for the specified currency code. 
        /// </summary>
        /// <param name="numericIsoCode">The 3 digit numeric code for the currency e.g. 840, 978.</param>
        /// <returns>Returns the CurrencyPricingData for the specified ISO currency code</returns>
        public CurrencyPricingData GetCurrencyByIsoNumber(int numericIsoCode)
        {
            // The first entry with a matching numeric code wins.
            for (int i = 0; i < _currencyPricelist.Count; i++)
                if (this._currencyPricelist[i].NumericIsoCode == numericIsoCode)
                    return this._currencyPricelist[i];

            // The fallback entry is detached from the list, like the one in the id lookup.
            return new CurrencyPricingData();
        }

        /// <summary>
        /// Returns the currency pricing data for the specified currency code. 
        /// </summary>
        /// <param name="alphaIsoCode">The 3 letter alphabetic code of the currency. e.g. USD, GBP, EUR</param>
        /// <returns>CurrencyPricingData for the specified ISO currency code</returns>
        public CurrencyPricingData GetCurrencyByIso(string alphaIsoCode)
        {
            // Upper-casing both sides makes the match case-insensitive, so "usd" finds "USD". A
            // null code, or an entry with a null AlphaIsoCode, throws.
            for (int i = 0; i < _currencyPricelist.Count; i++)
                if (this._currencyPricelist[i].AlphaIsoCode.ToUpper() == alphaIsoCode.ToUpper())
                    return this._currencyPricelist[i];

            // The caller cannot tell a missing currency from a real entry except by checking the
            // returned values.
            return new CurrencyPricingData();
        }
    }
}
