namespace Jallavik.Cms.Framework.Services.Commerce
{
    using System.Collections.Generic;
    using Jallavik.Cms;
    using Jallavik.Cms.Commerce;
    using Jallavik.Cms.Common;
    using Microsoft.Practices.EnterpriseLibrary.Validation;
    using static ObjectFactory;

    /// <summary>
    /// Provides management of currencies.
    /// </summary>
    public class CurrencyServiceClient : ServiceClient<ICurrency>, ICurrency
    {
        /// <summary>
        /// Initializes a new instance of the CurrencyService service, which in turn initializes the CurrencyServiceClient class.
        /// </summary>
        [Microsoft.Practices.Unity.InjectionConstructor]
        public CurrencyServiceClient() : base("Commerce/CurrencyService.svc") { }

        /// <summary>
        /// Initializes a new instance of the CurrencyService service, which in turn initializes the CurrencyServiceClient class.
        /// </summary>
        /// <param name="authenticationToken">The user's authentication token.</param>
        public CurrencyServiceClient(string authenticationToken) : base("Commerce/CurrencyService.svc", authenticationToken) { }

        /// <summary>
        /// Add currency data.
        /// </summary>
        /// <param name="currencyData">Currency data.</param>
        /// <returns>CurrencyData.</returns>
        public CurrencyData Add(CurrencyData currencyData)
        {
            // Each currency call uses a new channel, which is closed in finally even when the
            // service throws.
            try
            {
                return ServiceInstance.Add(currencyData);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Update currency data.
        /// </summary>
        /// <param name="currencyData">Currency data.</param>
        /// <returns>CurrencyData.</returns>
        public CurrencyData Update(CurrencyData currencyData)
        {
            try
            {
                return ServiceInstance.Update(currencyData);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Delete a currency.
        /// </summary>
        /// <param name="id">Currency Id.</param>
        public void Delete(int id)
        {
            try
            {
                // Delete is sent without calling CanDelete first; a caller wanting that check must
                // call CanDelete before it.
                ServiceInstance.Delete(id);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Return CurrencyData.
        /// </summary>
        /// <param name="id">Currency Id.</param>
        /// <returns>CurrencyData.</returns>
        public CurrencyData GetItem(int id)
        {
            try
            {
                return ServiceInstance.GetItem(id);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Return a list of CurrencyData.
        /// </summary>
        /// <param name="criteria">Currency criteria.</param>
        /// <returns>List of CurrencyData.</returns>
        public List<CurrencyData> GetList(Criteria<CurrencyProperty> criteria)
        {
            try
            {
                return ServiceInstance.GetList(criteria);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Get the system default currency.
        /// </summary>
        /// <returns>CurrencyData.</returns>
        public CurrencyData GetDefaultCurrency()
        {
            try
            {
                // The default currency and the current currency come from different remote
                // operations and may differ.
                return ServiceInstance.GetDefaultCurrency();
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Return current currency.
        /// </summary>
        /// <returns>CurrencyData.</returns>
        public CurrencyData GetCurrentCurrency()
        {
            try
            {
                return ServiceInstance.GetCurrentCurrency();
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Return a list of active currencies.
        /// </summary>
        /// <returns>A list of CurrencyData.</returns>
        public List<CurrencyData> GetActiveCurrencyList()
        {
            try
            {
                return ServiceInstance.GetActiveCurrencyList();
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Check to see if the currency can be deleted.
        /// </summary>
        /// <param name="currencyId">Currency Id.</param>
        /// <param name="result">If false will fill the ValidationResult.</param>
        /// <returns>Validate validity of deleting a currency. If true, deletion is allowed.</returns>
        public bool CanDelete(int currencyId, out ValidationResults result)
        {
            try
            {
                // The out result is assigned by the proxy call, so if that call throws the caller
                // gets no result.
                return ServiceInstance.CanDelete(currencyId, out result);
            }
            finally
            {
                // The channel is closed only after the out result has been assigned, so its value
                // is not lost.
                CloseService();
            }
        }

        /// <summary>
        /// Indicates authenticated EkRequestInformation parameter passed between WCF client and server.
        /// EkRequestInformation includes user's authentication token and user access information.
        /// </summary>
        EkRequestInformation ICmsObject.RequestInformation
        {
            // This forwards to the base request information used for authenticated calls.
            get { return base.RequestInformation; }
            set { base.RequestInformation = value; }
        }
    }
}
