using System;

using System.Collections.Generic;
using Jallavik.Cms;
using Jallavik.Cms.Commerce;
using Jallavik.Cms.Common;
using Jallavik.Cms.Instrumentation;


namespace Jallavik.Cms.Commerce
{
    using Jallavik.Cms.Common;


    /// <summary>
    /// Contains methods for ExchangeRate data save, update, delete and retrieve.
    /// </summary>
    /// <example>
    /// <code language="cs">
    /// using System;
    /// using System.Collections.Generic;
    /// using System.Linq;
    /// using System.Web;
    /// using Jallavik.Cms;
    /// using Jallavik.Cms.Common;
    /// using Jallavik.Cms.Commerce;
    /// using Jallavik.Cms.Framework.Organization;
    /// using Jallavik.Cms.Framework.User;
    /// using Jallavik.Cms.Localization;
    /// 
    /// namespace Jallavik.Cms.Examples.CSharp.Commerce.Tools
    /// {
    ///     public class MyExchangeRateDocSample
    ///     {
    ///         public void CommerceExchangeRateSampleCode()
    ///         {
    ///             #region Plumbing
    /// 
    ///             ExchangeRateManager exchangeRateManager = new ExchangeRateManager();
    ///             #endregion
    ///         }
    ///     }
    /// }
    /// </code>
    /// </example>
    /// <seealso cref="ExchangeRateData"/>
    public class ExchangeRate : CommerceBaseObject, IExchangeRate
    {
        #region Public Methods
        /// <summary>
        /// Created on first use by the ExchangeRateDal property and reused for the life of this
        /// object, so every call shares one data access instance.
        /// </summary>
        private  ExchangeRateDal _exchangeRateDalInstance = null;

        /// <summary>
        /// Initializes a new instance of the ExchangeRate class.
        /// </summary>
        public ExchangeRate()
        {
        }

        /// <summary>
        /// Initializes a new instance of the ExchangeRate class.
        /// </summary>
        /// <param name="requestInformation">Request Information Context.</param>
        public ExchangeRate(EkRequestInformation requestInformation)
            : base(requestInformation)
        {
        }

        #endregion

        #region Private Property

        /// <summary>
        /// Gets the instance of ExchangeRateDal 
        /// </summary>
        internal ExchangeRateDal ExchangeRateDal
        {
            // Fails before creating the data access object, because it needs the request context
            // and a null one would only fail later inside the constructor.
            get
            {
                if (this.RequestInformation == null)
                {
                    throw new InvalidOperationException(Errors.Common_RequestInfoNull);
                }

                // Lazy creation; the instance keeps the request information it was built with, so
                // a later change to RequestInformation does not reach an already created instance.
                if (this._exchangeRateDalInstance == null)
                {
                    this._exchangeRateDalInstance = new ExchangeRateDal(this.RequestInformation);
                }

                return this._exchangeRateDalInstance;
            }
        }
        #endregion

        #region Exchange Rate Implementation

        #region Add,Update,Delete

        /// <summary>
        /// Adds a Exchange Rate setting with the passed parameter.
        /// </summary>
        /// <param name="exchangeRateData">The exchange rate data to create in database.</param>
        /// <returns>data of the newly created exchange rate.</returns>
        public virtual ExchangeRateData Add(ExchangeRateData exchangeRateData)
        {
            // Permission is checked before validation, so a caller without rights gets the
            // permission failure even for invalid data.
            this.CheckUserPermission(0);

            // Invalid data never reaches Save; the validation results travel inside the thrown
            // exception so callers can list each failed rule.
            var results = exchangeRateData.Validate();

            if (!results.IsValid)
            {
                EkException.ThrowException(new CmsException(Errors.ExchangeRate_Invalid, results));
            }

            // Add and Update both go through the same Save call; whether a row is inserted or
            // updated is decided by the data layer, not here.
            this.ExchangeRateDal.Save(exchangeRateData);

            // Returns the same object that was passed in, which may carry values set by Save.
            return exchangeRateData;
        }

        /// <summary>
        /// Updates the specified exchange rate data in the database
        /// </summary>
        /// <param name="exchangeRateData">The exchange rate to update in the database.</param>
        /// <returns>The updated exchange rate.</returns>
        public virtual ExchangeRateData Update(ExchangeRateData exchangeRateData)
        {
            // Same permission check and validation as Add, in the same order.
            this.CheckUserPermission(0);

            var results = exchangeRateData.Validate();
            if (!results.IsValid)
            {
                EkException.ThrowException(new CmsException(Errors.ExchangeRate_Invalid, results));
            }

            this.ExchangeRateDal.Save(exchangeRateData);
            return exchangeRateData;
        }

        /// <summary>
        /// Deletes  exchange rate from database.
        /// </summary>
        /// <param name="exchangeRateData">The exchange rate to delete.</param>
        public virtual void Delete(ExchangeRateData exchangeRateData)
        {
            // No validation before delete; only the permission check guards this call.
            this.CheckUserPermission(0);

            this.ExchangeRateDal.Delete(exchangeRateData);
        }

        #endregion

        #region Getter
        /// <summary>
        /// Gets the exchange rate for the current currency
        /// </summary>
        /// <returns>The current exchange rate for the base currency and the current currency.</returns>
        public virtual ExchangeRateData GetCurrentExchangeRate()
        {
            // When the shopper currency is the default currency no lookup is made; a rate of
            // exactly one dated now is built in memory and never saved.
            if (this.RequestInformation.CommerceSettings.CurrencyId == this.RequestInformation.CommerceSettings.DefaultCurrencyId)
            {
                // Base and exchange ids are equal here, so either order gives the same one-to-one
                // rate.
                return new ExchangeRateData(this.RequestInformation.CommerceSettings.DefaultCurrencyId, this.RequestInformation.CommerceSettings.CurrencyId, decimal.One, DateTime.UtcNow);
            }

            // The default currency is always the base and the shopper currency the target, so a
            // stored rate for the reverse direction is not used.
            return GetCurrentExchangeRate(this.RequestInformation.CommerceSettings.DefaultCurrencyId, this.RequestInformation.CommerceSettings.CurrencyId);
        }

        /// <summary>
        /// Gets the exchange rate for the specified base currency and specified currency
        /// </summary>
        /// <param name="baseCurrencyId">The base currency identifier</param>
        /// <param name="exchangeCurrencyId">The exhange currency identifier</param>
        /// <returns>The current exchange rate for the specified currency and base currency</returns>
        public virtual ExchangeRateData GetCurrentExchangeRate(int baseCurrencyId, int exchangeCurrencyId)
        {
            // Both filters must match; a rate stored for another base currency is not returned
            // even if the target currency matches.
            var criteria = new Jallavik.Cms.Common.Criteria<ExchangeRateProperty>();
            criteria.AddFilter(ExchangeRateProperty.BaseCurrencyId, CriteriaFilterOperator.EqualTo, baseCurrencyId);
            criteria.AddFilter(ExchangeRateProperty.ExchangeCurrencyId, CriteriaFilterOperator.EqualTo, exchangeCurrencyId);

            var exchangeRate = this.GetCurrentExchangeRateList(criteria);

            // When several current rates match, only the first row in the order the data layer
            // returns is used; with none, null is returned rather than a rate of one.
            if (exchangeRate.Count > 0)
            {
                return exchangeRate[0];
            }
            else
            {
                return null;
            }
        }

        /// <summary>
        /// Gets a list of current exchange rates based on the specified criteria 
        /// </summary>
        /// <param name="criteria">The criteria defining the exchange rates to retrieve</param>
        /// <returns>List of current exchange rates</returns>
        public virtual List<ExchangeRateData> GetCurrentExchangeRateList(Jallavik.Cms.Common.Criteria<ExchangeRateProperty> criteria)
        {
            // Returns only current rates, unlike GetExchangeRateList, which goes to a separate
            // data layer query.
            return this.ExchangeRateDal.GetCurrentExchangeRateList(criteria);
        }


        /// <summary>
        /// Gets a list of exchange rates based on the specified criteria 
        /// </summary>
        /// <param name="criteria">The criteria defining the exchange rates to retrieve</param>
        /// <returns>List of current exchange rates</returns>
        public virtual List<ExchangeRateData> GetExchangeRateList(Jallavik.Cms.Common.Criteria<ExchangeRateProperty> criteria)
        {
            return this.ExchangeRateDal.GetExchangeRateList(criteria);
        }
        #endregion

        #endregion
    }
}
