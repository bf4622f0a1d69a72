using System;
using System.Collections.Generic;
using System.Data.Common;
using Jallavik.Cms;
using Jallavik.Cms.Commerce;
using Jallavik.Cms.Common;
using Jallavik.Cms.Instrumentation;

namespace Jallavik.Cms.Commerce
{

    /// <summary>
    /// Contains methods for Commerce Tiered Pricing data save, update, delete and retrieve.
    /// </summary>
    /// <example>
    /// <code language="cs">
    /// using Jallavik.Cms;
    /// using Jallavik.Cms.Common;
    /// using Jallavik.Cms.Commerce;
    /// using Jallavik.Cms.Localization;
    /// 
    /// namespace Jallavik.Cms.Examples.CSharp.Commerce.Components
    /// {
    ///     public class MyComponentSample
    ///     {
    ///         public void PricingSampleCode()
    ///         {
    ///             #region Plumbing
    /// 
    ///             PricingManager pricingManager = new PricingManager();
    /// 
    ///             #endregion
    /// 
    ///             #region Add
    /// 
    ///             var tier = new TierPriceData();
    ///             tier.Tier = 1;
    ///             tier.UnitPrice = 22;
    ///             tier.UnitListPrice = 44;
    ///             tier.MinQuantity = 1;
    ///             tier.MaxQuantity = 1;
    ///             tier = pricingManager.AddEntryTierPrice(tier, 1, 44, 39);
    /// 
    ///             // repeat as many tiers and price as necessary
    ///             tier = new TierPriceData();
    ///             tier.Tier = 1;
    ///             tier.UnitPrice = 21;
    ///             tier.UnitListPrice = 43;
    ///             tier.MinQuantity = 2;
    ///             tier.MaxQuantity = 2;
    ///             tier = pricingManager.AddEntryTierPrice(tier, 1, 44, 39);
    /// 
    ///             #endregion
    ///         }
    ///     }
    /// }
    /// </code>
    /// </example>
    public class Pricing : CommerceBaseObject, IPricing
    {
        #region Private Member 

        /// <summary>
        /// Both services are created on first use and reused by later calls on this object.
        /// </summary>
        private PricingDal _pricingDalInstance;
        private Recurrence _recurrenceService;

        #endregion

        #region Initialization

        /// <summary>
        /// Initializes a new instance of the Pricing class.
        /// </summary>
        public Pricing() { }

        /// <summary>
        /// Initializes a new instance of the Pricing class.
        /// </summary>
        /// <param name="requestInformation">Request Information Context.</param>
        public Pricing(EkRequestInformation requestInformation)
            : base(requestInformation)
        { }

        #endregion

        #region Private Property

        /// <summary>
        /// Gets the instance of PricingDal 
        /// </summary>
        internal PricingDal PricingDal
        {
            get
            {
                if (this.RequestInformation == null)
                {
                    throw new InvalidOperationException(Errors.Common_RequestInfoNull);
                }

                if (this._pricingDalInstance == null)
                {
                    this._pricingDalInstance = new PricingDal(this.RequestInformation);
                }

                return this._pricingDalInstance;
            }
        }

        /// <summary>
        /// Gets the instance of Recurrence.
        /// </summary>
        internal Recurrence RecurrenceService
        {
            get
            {
                if (this.RequestInformation == null)
                {
                    throw new InvalidOperationException(Errors.Common_RequestInfoNull);
                }

                if (this._recurrenceService == null)
                {
                    this._recurrenceService = new Recurrence(this.RequestInformation);
                }

                return this._recurrenceService;
            }
        }

        #endregion

        #region Methods

        #region Add , Delete and Save

        /// <summary>
        /// Creates a new tiered price and applies it to the specified entry.
        /// </summary>
        /// <param name="priceData">TierPriceData object.</param>
        /// <param name="currencyId">Optional parameter to specify Currency Id, to which the the tiered price is chosen.  This overrides the currency id in priceData.</param>
        /// <param name="listPrice">Optional parameter to specify List price. This overrides the list price in priceData.</param>
        /// <param name="entryId">The id of the commerce entry.</param>
        /// <returns>Tiered price object</returns>
        public TierPriceData AddEntryTierPrice(TierPriceData priceData, long currencyId, decimal listPrice, long entryId)
        {
            // Invalid tier data is rejected before any write; the results are carried in the
            // exception.
            var results = priceData.Validate();
            if (!results.IsValid)
            {
                EkException.ThrowException(new CmsException(Errors.Pricing_TierPricingInvalid, results));
            }

            // The currency id and list price given here are passed alongside the tier data to the
            // data layer.
            this.PricingDal.AddEntryTierPrice(priceData, currencyId, listPrice, entryId);
            return priceData;
        }

        /// <summary>
        /// Saves Content Pricing information up to database for the specified entry.
        /// </summary>
        /// <param name="pricingData">PricingData object.</param>
        /// <param name="entryId">The id of the commerce entry.</param>
        /// <param name="transaction">DbTransaction database transaction used to determine when changes are saved to the database. A commit is required to write server changes.</param>
        internal void SaveEntryPricing(PricingData pricingData, long entryId, DbTransaction transaction)
        {
            var results = pricingData.Validate();
            if (!results.IsValid)
            {
                EkException.ThrowException(new CmsException(Errors.Pricing_PricingDataInvalid, results));
            }

            // An old recurrence is removed only when the existing price was recurring and either
            // the recurrence id changed or the new price is no longer recurring.
            long deleteRecurrenceId = 0;
            var existingPricingdata = this.GetEntryEditPricing(entryId, transaction);
            // The test also requires the new data to carry a Recurrence, so dropping recurrence
            // with a null Recurrence leaves the old record in place.
            if (existingPricingdata != null && pricingData.Recurrence != null && ((existingPricingdata.IsRecurringPrice && existingPricingdata.Recurrence.Id != pricingData.Recurrence.Id) || (existingPricingdata.IsRecurringPrice && !pricingData.IsRecurringPrice)))
            {
                deleteRecurrenceId = existingPricingdata.Recurrence.Id;
            }

            // The recurrence is saved first so a newly added one has an id before the prices that
            // point at it are written.
            if (pricingData.IsRecurringPrice && pricingData.Recurrence != null)
            {
                if (pricingData.Recurrence.Id > 0)
                {
                    this.RecurrenceService.Update(pricingData.Recurrence);
                }
                else
                {
                    this.RecurrenceService.Add(pricingData.Recurrence);
                    // The result of this second validation is not checked; it runs after the
                    // recurrence has been added.
                    pricingData.Validate();
                }
            }

            // The old recurrence is deleted only after the new pricing is saved, so prices never
            // point at a deleted record while saving.
            this.PricingDal.SaveEntryPricing(pricingData, entryId, transaction);
            if (deleteRecurrenceId > 0)
            {
                // This delete does not take the transaction, so it is not rolled back with the
                // price changes.
                this.RecurrenceService.Delete(deleteRecurrenceId);
            }
        }

        /// <summary>
        /// Save content pricing information to the database for the specified entry.
        /// </summary>
        /// <param name="pricingData">PricingData object</param>
        /// <param name="entryId">The commerce entry id.</param>
        /// <returns>PricingData</returns>
        public PricingData SaveEntryPricing(PricingData pricingData, long entryId)
        {
            // A null transaction means the data layer saves immediately.
            this.SaveEntryPricing(pricingData, entryId, null);
            return pricingData;
        }

        /// <summary>
        /// Checks in the current edit pricing.
        /// </summary>
        /// <param name="entryId">commerce entry id to checkin</param>
        /// <param name="transaction">Database transaction.  This determines when the checkin is committed to the database.</param>
        internal void CheckinEntryPrices(long entryId, DbTransaction transaction)
        {
            this.PricingDal.CheckinEntryPrices(entryId, transaction);
        }

        /// <summary>
        /// Undoes a checkout, deleting the edit pricing without checking in the prices
        /// </summary>
        /// <param name="entryId">The id of the commerce entry</param>
        /// <param name="transaction">Database transaction.  This determines when the undo is committed to the database.</param>
        internal void UndoEntryPriceCheckOut(long entryId, DbTransaction transaction)
        {
            this.PricingDal.UndoEntryPriceCheckout(entryId, transaction);
        }

        /// <summary>
        /// Checks out the entry prices
        /// </summary>
        /// <param name="entryId">The id of the commerce entry</param>
        /// <param name="transaction">Database transaction.  This determines when the checkout is committed to the database.</param>
        internal void CheckoutEntryPrices(long entryId, DbTransaction transaction = null)
        {
            // Reads the edit pricing without the transaction, so it does not see uncommitted
            // changes made in the same transaction.
            PricingData pricingdata = this.GetEntryEditPricing(entryId);
            foreach (CurrencyPricingData currencyPricingData in pricingdata.CurrencyPricelist)
            {
                // Only retail pricing is copied; other pricing types are left out of the checkout.
                if (currencyPricingData.PricingType == Jallavik.Cms.Common.EkEnumeration.PricingType.Retail)
                {
                    foreach (TierPriceData priceData in currencyPricingData.TierPrices)
                    {
                        // Each tier is written again for the entry, then every price book price of
                        // the currency is attached to that tier's id.
                        this.PricingDal.AddEntryTierPrice(priceData, currencyPricingData.CurrencyId, currencyPricingData.ListPrice, entryId, transaction);
                        foreach (EntryPricebookData pricebookData in currencyPricingData.PricebookPriceList)
                        {
                            // Price book prices are repeated for each tier, so two tiers and three
                            // price books write six rows.
                            this.PricingDal.AddEntryPricebookprice(priceData.Id, pricebookData.PricebookId, pricebookData.PricebookPrice, transaction);
                        }
                    }
 
                }
            }
        }

        /// <summary>
        /// Submits the current prices
        /// </summary>
        /// <param name="entryId">The id of the commerce entry</param>
        /// <param name="transaction">Database transaction used to determine when changes are actually committed to the database.</param>
        internal void SubmitEntryPrices(long entryId, DbTransaction transaction)
        {
            this.PricingDal.SubmitEntryPrices(entryId, transaction);
        }

        /// <summary>
        /// Submits approved prices
        /// </summary>
        /// <param name="entryId">The id of the commerce entry</param>
        /// <remarks>
        /// This method will cause changes to immediately save to the database
        /// </remarks>
        public void SubmitEntryPrices(long entryId)
        {
            this.SubmitEntryPrices(entryId, null);
        }

        /// <summary>
        /// Publishes approved prices
        /// </summary>
        /// <param name="entryId">The id of the commerce entry</param>
        /// <param name="transaction">Database transaction used to determine when changes are actually committed to the database.</param>
        internal void PublishEntryPrices(long entryId, DbTransaction transaction)
        {
            this.PricingDal.PublishEntryPrices(entryId, transaction);
        }

        /// <summary>
        /// Publishes approved prices
        /// </summary>
        /// <param name="entryId">The id of the commerce entry</param>
        /// <remarks>
        /// This method will cause changes to immediately save to the database.
        /// </remarks>
        public void PublishEntryPrices(long entryId)
        {
            this.PublishEntryPrices(entryId, null);
        }


        /// <summary>
        /// Deletes the specified tier price from the database.
        /// </summary>
        /// <param name="tierPriceId">the id of the tier price to delete</param>
        /// <remarks>
        /// This method will cause changes to immediately save to the database.
        /// </remarks>
        public void DeleteTierPrice(long tierPriceId)
        {
            this.PricingDal.Delete(tierPriceId);
        }

        /// <summary>
        /// Deletes the price list for the specified entry
        /// </summary>
        /// <param name="entryId">The id of the commerce entry</param>
        /// <remarks>
        /// This method will cause changes to immediately save to the database.
        /// </remarks>
        public void DeleteEntryPricelist(long entryId)
        {
            DeleteEntryPriceList(entryId, null);
        }

        /// <summary>
        /// Deletes the specified entry price from the database
        /// </summary>
        /// <param name="entryId">Entry Id for which entry price to be deleted</param>
        /// <param name="transaction">Database Transaction</param>
        internal void DeleteEntryPriceList(long entryId, DbTransaction transaction)
        {
            this.PricingDal.DeleteEntryPriceList(entryId, transaction);
        }
        #endregion

        #region Retrieval

        /// <summary>
        /// Gets a list of Pricebook data for the specified entry and currency 
        /// </summary>
        /// <param name="entryid">Commerce entry to retrieve Pricebookdata for.</param>
        /// <param name="currencyid">The currency to be associated with the Pricebookdata.</param>
        /// <returns>Returns List of EntryPricebookData. To use EntryPricebookData.PricebookName</returns>
        public List<EntryPricebookData> GetEntryPricebookData(long entryid, long currencyid)
        {
            return this.PricingDal.GetEntryPricebookData(entryid, currencyid);
        }

        /// <summary>
        /// Gets the edit pricing for the specified entry
        /// </summary>
        /// <param name="entryId">id of the commerce entry</param>
        /// <returns>PricingData object</returns>
        public PricingData GetEntryEditPricing(long entryId)
        {
            return this.GetEntryEditPricing(entryId, null);
        }

        /// <summary>
        /// Gets the edit pricing for the specified entry
        /// </summary>
        /// <param name="entryId">id of the commerce entry</param>
        /// <param name="transaction">Database transaction object</param>
        /// <returns>PricingData object</returns>
        public PricingData GetEntryEditPricing(long entryId, DbTransaction transaction)
        {
            // Edit pricing is wrapped and its recurrence loaded, matching the version and
            // published readers.
            PricingData pricingData = new PricingData(this.PricingDal.GetEntryEditPricing(entryId, transaction));
            this.ProcessPriceForRecurrence(pricingData);
            return pricingData;
        }

        /// <summary>
        /// Gets the checked in pricing for a version snapshot
        /// </summary>
        /// <param name="entryAuditId">entry audit id of the version of the entry</param>
        /// <returns>PricingData object for that version of the entry</returns>
        public PricingData GetEntryVersionPricing(long entryAuditId)
        {
            PricingData pricingData = new PricingData(this.PricingDal.GetEntryVersionPricing(entryAuditId));
            this.ProcessPriceForRecurrence(pricingData);
            return pricingData;
        }
        
        /// <summary>
        /// Gets the pricing for the specified entry
        /// </summary>
        /// <param name="entryId">Commerce entry id to retrieve</param>
        /// <returns>PricingData data object</returns>
        public PricingData GetEntryPricing(long entryId)
        {
            var criteria = new Jallavik.Cms.Common.Criteria<TierPriceProperty>();
            // Asks for up to 1000 tier prices in one page; any beyond that are not returned.
            criteria.PagingInfo.RecordsPerPage = 1000;
            return this.GetEntryPricing(entryId, criteria);
        }

        /// <summary>
        /// Gets the pricing for the specified entry based on the specified criteria
        /// </summary>
        /// <param name="entryId">Commerce entry id to retrieve prices</param>
        /// <param name="criteria">Criteria object to determine what to retrieve</param>
        /// <returns>PricingData object</returns>
        public PricingData GetEntryPricing(long entryId, Jallavik.Cms.Common.Criteria<TierPriceProperty> criteria)
        {
            // The entry filter is forced to the given id, replacing any entry id value the caller
            // put in the criteria.
            var filter = criteria.FindFieldFilter(TierPriceProperty.EntryId);
            if (filter != null)
            {
                filter.Value = entryId;
            }
            else
            {
                filter = new Jallavik.Cms.Common.CriteriaFilter<TierPriceProperty>(TierPriceProperty.EntryId, CriteriaFilterOperator.EqualTo, entryId);
                criteria.Filters.Add(filter);
            }

            PricingData pricingData = new PricingData(this.PricingDal.GetCurrencyPricing(criteria));
            this.ProcessPriceForRecurrence(pricingData);
            return pricingData;
        }

        /// <summary>
        /// Loads one recurrence for the whole pricing from the first tier with a non-zero
        /// recurrence id; other tiers are assumed to share it.
        /// </summary>
        private void ProcessPriceForRecurrence(PricingData pricingData)        
        { 
            long recurrenceId = 0;
            foreach (CurrencyPricingData currencyPrice in pricingData.CurrencyPricelist)
            {
                foreach (TierPriceData priceData in currencyPrice.TierPrices)
                {
                    if (priceData.RecurrenceId != 0)
                    {
                        recurrenceId = priceData.RecurrenceId;
                        // This break leaves only the inner loop, so the outer loop goes on and a
                        // later currency's id can replace the one found.
                        break;
                    }
                }
            }

            // Only a positive id is loaded; with none, Recurrence is left as it was.
            if (recurrenceId > 0)
            {
                Jallavik.Cms.Recurrence recurrence = new Jallavik.Cms.Recurrence(this.RequestInformation);
                pricingData.Recurrence = recurrence.GetItem(recurrenceId);
            }
        }

        /// <summary>
        /// get a currency pricing data object based on the specified criteria
        /// </summary>
        /// <param name="criteria">Criteria object specifying the filters for the retrieval</param>
        /// <returns>List of CurrencyPricingData</returns>
        public List<CurrencyPricingData> GetCurrencyPricing(Jallavik.Cms.Common.Criteria<TierPriceProperty> criteria)
        {
            return this.PricingDal.GetCurrencyPricing(criteria);
        }

        /// <summary>
        /// Gets a tiered price with the supplied id.
        /// </summary>
        /// <param name="tierPriceId">Tier Price id.</param>
        /// <returns>TierPriceData object</returns>
        public TierPriceData GetTierPrice(long tierPriceId)
        {
            var criteria = new Jallavik.Cms.Common.Criteria<TierPriceProperty>();
            criteria.AddFilter(TierPriceProperty.TierPriceId, CriteriaFilterOperator.EqualTo, tierPriceId);
            List<TierPriceData> tierList = this.GetTierPricelist(criteria);
            // Returns null when no tier price has this id.
            if (tierList.Count > 0)
            {
                return tierList[0];
            }
            else
            {
                return null;
            }
        }

        /// <summary>
        /// Gets a list of Tier Price objects based on the criteria 
        /// </summary>
        /// <param name="criteria">Criteria object defining the TierPriceData objects to retrieve</param>
        /// <returns>List of TierPriceData objects</returns>
        public List<TierPriceData> GetTierPricelist(Jallavik.Cms.Common.Criteria<TierPriceProperty> criteria)
        {
            return this.PricingDal.GetTierPriceList(criteria);
        }

        #endregion

        #region Miscellaneous

        /// <summary>
        /// Checks to see if prices exist for the specified currency
        /// </summary>
        /// <param name="currencyId">Currency id that will be checked for prices.</param>
        /// <returns>True if prices exist for the specified currency</returns>
        public bool PricesExistForCurrency(int currencyId)
        {
            var criteria = new Criteria<TierPriceProperty>();
            criteria.AddFilter(TierPriceProperty.CurrencyId, CriteriaFilterOperator.EqualTo, currencyId);

            // True if any pricing row for this currency is found, whatever its entry or pricing
            // type.
            return (this.GetCurrencyPricing(criteria).Count > 0);
        }

        #endregion

        #endregion
    }
}
