using System;
using System.Collections.Generic;
using System.Linq;

using Jallavik.Cms.Common;
using Jallavik.Cms.Commerce;
using Namespace = Jallavik.Cms.Commerce;

namespace Jallavik.Cms.Framework.Commerce
{
    /// <summary>
    /// Implementation of methods for managing exchange rates.
    /// </summary>
    public class ExchangeRateManager : Jallavik.Cms.Framework.CmsApi<Jallavik.Cms.Framework.Commerce.ExchangeRateManager>
    {
        /// <summary>
        /// The service is created on first use and then kept for the life of this manager, so every
        /// call made through one instance goes to the same service object.
        /// </summary>
        private IExchangeRate _exchangeRateService = null;

        /// <summary>
        /// Default constructor.
        /// </summary>
        public ExchangeRateManager() : base() { }

        /// <summary>
        /// Constructor that indicates the API usage mode.
        /// </summary>
        /// <param name="mode">The <see cref="Jallavik.Cms.Framework.ApiAccessMode"/> that indicates if items returned can be modified.</param>
        public ExchangeRateManager(Jallavik.Cms.Framework.ApiAccessMode mode) : base(mode) { }

        /// <summary>
        /// The <see cref="Jallavik.Cms.Commerce.IExchangeRate"/> implementor service object used by this manager.
        /// </summary>
        protected IExchangeRate ExchangeRateService
        {
            get
            {
                // The check and the assignment are not locked, so two threads that read the
                // property at the same moment on one instance can each build a service; only the
                // later one is kept.
                if (_exchangeRateService == null)
                {
                    // The service is built from this manager's request information, so it acts for
                    // whichever user, site and settings that request information holds.
                    _exchangeRateService = ObjectFactory.GetExchangeRate(this.RequestInformation);
                }
                return _exchangeRateService;
            }
        }

        /// <summary>
        /// Calls the server method to add the specified exchange rate.
        ///  <para>Jallavik.Cms.Commerce.IExchangeRate.Add()</para>
        /// </summary>
        /// <param name="exchangeRateData">An instance of <see cref="Jallavik.Cms.Commerce.ExchangeRateData"/> object that describes the new exchange rate.</param>
        /// <returns>The added exchange rate object.</returns>
        public ExchangeRateData Add(ExchangeRateData exchangeRateData)
        {
            try
            {
                return ExchangeRateService.Add(exchangeRateData);
            }
            catch (Exception ex)
            {
                // The exception is logged here and then rethrown with a bare throw, which keeps
                // the original stack trace; callers still see the failure and must handle it.
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Calls the server method to update the specified exchange rate.
        ///  <para>Jallavik.Cms.Commerce.IExchangeRate.Update()</para>
        /// </summary>
        /// <param name="exchangeRateData">An instance of <see cref="Jallavik.Cms.Commerce.ExchangeRateData"/> object that identifies the exchange rate to update.</param>
        /// <returns>The updated exchange rate object.</returns>
        public ExchangeRateData Update(ExchangeRateData exchangeRateData)
        {
            try
            {
                return ExchangeRateService.Update(exchangeRateData);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Calls the server method to delete the specified exchange rate.
        ///  <para>Jallavik.Cms.Commerce.IExchangeRate.Delete()</para>
        /// </summary>
        /// <param name="exchangeRateData">An instance of the <see cref="Jallavik.Cms.Commerce.ExchangeRateData"/> object that identifies the exchange rate to delete .</param>
        public void Delete(ExchangeRateData exchangeRateData)
        {
            try
            {
                // Nothing is returned, so a caller learns that the delete failed only through an
                // exception from the service.
                ExchangeRateService.Delete(exchangeRateData);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Calls the server method to retrieve the current exchange rate from the current currency to base currency.
        /// <para>Jallavik.Cms.Commerce.IExchangeRate.GetCurrentExchangeRate() </para>
        /// </summary>
        /// <returns>An <see cref="Jallavik.Cms.Commerce.ExchangeRateData"/> object that contains the exchange rate.</returns>
        public ExchangeRateData GetCurrentExchangeRate()
        {
            try
            {
                // With no currency pair given, the service chooses both currencies itself; this
                // wrapper passes nothing that would pick them.
                return ExchangeRateService.GetCurrentExchangeRate();
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Calls the server method to retrieve the exchange rate.
        /// <para>Jallavik.Cms.Commerce.IExchangeRate.GetCurrentExchangeRate(int, int) </para>
        /// </summary>
        /// <param name="exchangeCurrencyId">An integer that identifies the exchange currency.</param>
        /// <returns>An <see cref="Jallavik.Cms.Commerce.ExchangeRateData"/> object that contains the exchange rate.</returns>
        public ExchangeRateData GetCurrentExchangeRate(int exchangeCurrencyId)
        {
            try
            {
                // The source currency is always the site's default currency from the commerce
                // settings, never a currency the caller chooses. A caller that wants a rate
                // between two other currencies cannot get it through this overload.
                return ExchangeRateService.GetCurrentExchangeRate(RequestInformation.CommerceSettings.DefaultCurrencyId, exchangeCurrencyId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Calls the server method to retrieve a list of exchange rates that match the specified criteria.
        /// <para>Jallavik.Cms.Commerce.IExchangeRate.GetExchangeRateList() </para>
        /// </summary>
        /// <param name="criteria">An instance of <see cref="Jallavik.Cms.Commerce.ExchangeRateCriteria"/> object that describes the exchange rates to return.</param>
        /// <returns>An <see cref="System.Collections.Generic.List<T>"/> object that contains the <see cref="Jallavik.Cms.Commerce.ExchangeRateData"/> objects that meet the criteria.</returns>
        public List<ExchangeRateData> GetList(ExchangeRateCriteria criteria)
        {
            try
            {
                // This returns every rate that matches the criteria; the criteria are passed
                // through unchanged and no check is made on them here.
                return ExchangeRateService.GetExchangeRateList(criteria);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Calls the server method to retrieve a list of current exchange rates that match the specified criteria.
        /// <para>Jallavik.Cms.Commerce.IExchangeRate.GetCurrentExchangeRateList() </para>
        /// </summary>
        /// <param name="criteria">An instance of <see cref="Jallavik.Cms.Commerce.ExchangeRateCriteria"/> that describes the exchange rates to return.</param>
        /// <returns>An <see cref="System.Collections.Generic.List<T>"/> object that contains the <see cref="Jallavik.Cms.Commerce.ExchangeRateData"/> object that meet the criteria.</returns>
        public List<ExchangeRateData> GetCurrentList(ExchangeRateCriteria criteria)
        {
            try
            {
                // This differs from GetList only in the service method it calls; any narrowing
                // down to current rates happens inside the service.
                return ExchangeRateService.GetCurrentExchangeRateList(criteria);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
    }
}
