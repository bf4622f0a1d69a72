using Jallavik.Cms.Common;
using System;
using System.Collections.Generic;
using Jallavik.Cms.Commerce;
using Microsoft.Practices.EnterpriseLibrary.Validation;

namespace Jallavik.Cms.Framework.Commerce
{
    /// <summary>
    /// Implements methods for retrieving and maintaining currencies.
    /// </summary>
    public class CurrencyManager : CmsApi<CurrencyManager>
    {
        /// <summary>
        /// The field is set when CurrencyService is first read and stays for the life of this
        /// manager.
        /// </summary>
        private ICurrency _currencyService = null;

        /// <summary>
        /// Default constructor.
        /// </summary>
        public CurrencyManager() : base() { }

        /// <summary>
        /// Constructor that indicates the API usage mode.
        /// </summary>
        /// <param name="mode">The <see cref="Jallavik.Cms.Framework.ApiAccessMode"/> that indicates if items returned can be modified.</param>
        public CurrencyManager(ApiAccessMode mode) : base(mode) { }

        /// <summary>
        /// The underlying <see cref="Jallavik.Cms.Commerce.ICurrency"/> instance used by this service object.
        /// </summary>
        protected ICurrency CurrencyService
        {
            get
            {
                // This check has no lock, so a manager shared between threads may create the
                // service more than once.
                if (_currencyService == null)
                {
                    // The service acts under this manager's request information, which also
                    // decides what the current currency is.
                    _currencyService = ObjectFactory.GetCurrency(this.RequestInformation);
                }
                return _currencyService;
            }
        }

        /// <summary>
        /// Calls the server method to add the specified currency.
        ///  <para>Jallavik.Cms.Commerce.ICurrency.Add()</para>
        /// </summary>
        /// <param name="currencyData">An instance of <see cref="Jallavik.Cms.Commerce.CurrencyData"/> object that contains the currency to add.</param>
        /// <returns>An <see cref="Jallavik.Cms.Commerce.CurrencyData"/> object that contains the added currency.</returns>
        public CurrencyData Add(CurrencyData currencyData)
        {
            try
            {
                // Failures from the service are logged and then rethrown with the original stack
                // trace.
                return CurrencyService.Add(currencyData);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Calls the server method to update the specified currency.
        /// <para>Jallavik.Cms.Commerce.ICurrency.Update()</para>
        /// </summary>
        /// <param name="currencyData">An instance of <see cref="Jallavik.Cms.Commerce.CurrencyData"/> object that identifies the currency to update.</param>
        /// <returns>An <see cref="Jallavik.Cms.Commerce.CurrencyData"/> object that contains the updated currency.</returns>
        public CurrencyData Update(CurrencyData currencyData)
        {
            try
            {
                return CurrencyService.Update(currencyData);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Calls the server method to delete the specified currency.
        ///  <para>Jallavik.Cms.Commerce.ICurrency.Delete()</para>
        /// </summary>
        /// <param name="currencyId">An integer that identifies the currency to delete.</param>
        public void Delete(int currencyId)
        {
            try
            {
                // This wrapper does not call CanDelete first; a caller that wants that check must
                // make it before calling Delete.
                CurrencyService.Delete(currencyId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Calls the server method to retrieve the specified currency.
        ///  <para>Jallavik.Cms.Commerce.ICurrency.GetItem()</para>
        /// </summary>
        /// <param name="currencyId">An integer that identifies the currency to retrieve.</param>
        /// <returns>An <see cref="Jallavik.Cms.Commerce.CurrencyData"/> object that contains the requested currency.</returns>
        public CurrencyData GetItem(int currencyId)
        {
            try
            {
                // Currency identifiers are int here, while most other entities in these managers
                // use long identifiers.
                return CurrencyService.GetItem(currencyId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Calls the server method to retrieve list of currencies that match the specified criteria.
        /// <para>Jallavik.Cms.Commerce.ICurrency.GetList()</para>
        /// </summary>
        /// <param name="criteria">An instance of <see cref="Jallavik.Cms.Commerce.CurrencyCriteria"/> object that defines the criteria to use.</param>
        /// <returns>An <see cref="System.Collections.Generic.List<T>"/> object that contains <see cref="Jallavik.Cms.Commerce.CurrencyData"/> objects that meet the criteria.</returns>
        public List<CurrencyData> GetList(CurrencyCriteria criteria)
        {
            try
            {
                // The criteria are passed through without any change or check.
                return CurrencyService.GetList(criteria);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Calls the server method to retrieve the default currency.
        ///  <para>Jallavik.Cms.Commerce.ICurrency.GetDefaultCurrency()</para>
        /// </summary>
        /// <returns>An <see cref="Jallavik.Cms.Commerce.CurrencyData"/> object that contains the default currency.</returns>
        public CurrencyData GetDefaultCurrency()
        {
            {
                try
                {
                    // The default currency is a site-wide setting, while GetCurrentCurrency
                    // depends on the request.
                    return CurrencyService.GetDefaultCurrency();
                }
                catch (Exception ex)
                {
                    EkException.LogException(ex);
                    throw;
                }
            }
        }

        /// <summary>
        /// Calls the server method to retrieve the current currency.
        ///  <para>Jallavik.Cms.Commerce.ICurrency.GetCurrentCurrency()</para>
        /// </summary>
        /// <returns>An <see cref="Jallavik.Cms.Commerce.CurrencyData"/> object that contains the current currency.</returns>
        public CurrencyData GetCurrentCurrency()
        {
            {
                try
                {
                    // The answer can differ from one request to another, because the service was
                    // built from this manager's request information.
                    return CurrencyService.GetCurrentCurrency();
                }
                catch (Exception ex)
                {
                    EkException.LogException(ex);
                    throw;
                }
            }
        }

        /// <summary>
        /// Calls the server method to retrieve a list of active currencies.
        ///   <para>Jallavik.Cms.Commerce.ICurrency.GetActiveCurrencyList()</para>
        /// </summary>
        /// <returns>A <see cref="System.Collections.Generic.List<T>"/> object that contains <see cref="Jallavik.Cms.Commerce.CurrencyData"/> objects that are currently active.</returns>
        public List<CurrencyData> GetActiveCurrencyList()
        {
            {
                try
                {
                    // Only active currencies are returned; use GetList to reach the currencies
                    // that are not active.
                    return CurrencyService.GetActiveCurrencyList();
                }
                catch (Exception ex)
                {
                    EkException.LogException(ex);
                    throw;
                }
            }
        }

        /// <summary>
        /// Indicates if a currency can be deleted.
        /// <para>Jallavik.Cms.Commerce.ICurrency.CanDelete()</para>
        /// </summary>
        /// <param name="currencyId">An integer that identifies the currency.</param>
        /// <returns>True if the currency can be deleted; False if not.</returns>
        public bool CanDelete(int currencyId)
        {
            // The validation results that CanDelete fills in stay inside this method, so callers
            // receive only true or false and never the reasons.
            ValidationResults results = null;
            {
                try
                {
                    // The out parameter is filled by the service when it returns normally; if the
                    // service throws, the exception is logged and rethrown.
                    return CurrencyService.CanDelete(currencyId, out results);
                }
                catch (Exception ex)
                {
                    EkException.LogException(ex);
                    throw;
                }
            }
        }

    }
}
