namespace Jallavik.Cms.Framework.Services.Commerce
{
    using System.Collections.Generic;
    using Jallavik.Cms;
    using Jallavik.Cms.Commerce;
    using Jallavik.Cms.Common;
    using static ObjectFactory;

    /// <summary>
    /// Provides management of exchange rates.
    /// </summary>
    public class ExchangeRateServiceClient : ServiceClient<IExchangeRate>, IExchangeRate
    {
        /// <summary>
        /// Initializes a new instance of the ExchangeRateService service, which in turn initializes the ExchangeRateServiceClient class.
        /// </summary>
        [Microsoft.Practices.Unity.InjectionConstructor]
        public ExchangeRateServiceClient() : base("Commerce/ExchangeRateService.svc") { }

        /// <summary>
        /// Initializes a new instance of the ExchangeRateService service, which in turn initializes the ExchangeRateServiceClient class.
        /// </summary>
        /// <param name="authenticationToken">The user's authentication token.</param>
        public ExchangeRateServiceClient(string authenticationToken) : base("Commerce/ExchangeRateService.svc", authenticationToken) { }

        /// <summary>
        /// Add ExchangeRateData.
        /// </summary>
        /// <param name="exchangeRateData">Exchange rate.</param>
        /// <returns>ExchangeRateData.</returns>
        public ExchangeRateData Add(ExchangeRateData exchangeRateData)
        {
            // The finally block closes the channel even when Add throws, so a failed call never
            // leaves a connection open.
            try
            {
                return ServiceInstance.Add(exchangeRateData);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Update currency exchange rat.
        /// </summary>
        /// <param name="exchangeRateData">Change rate data.</param>
        /// <returns>ExchangeRateData.</returns>
        public ExchangeRateData Update(ExchangeRateData exchangeRateData)
        {
            try
            {
                return ServiceInstance.Update(exchangeRateData);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Delete currency exchange rat.
        /// </summary>
        /// <param name="exchangeRateData">Exchange rate data.</param>
        public void Delete(ExchangeRateData exchangeRateData)
        {
            try
            {
                // Delete takes the whole data object rather than an Id, and it is passed to the
                // service as given.
                ServiceInstance.Delete(exchangeRateData);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Return current exchange rate.
        /// </summary>
        /// <returns>ExchangeRateData.</returns>
        public ExchangeRateData GetCurrentExchangeRate()
        {
            try
            {
                // With no arguments the service decides which currency pair counts as current;
                // this overload adds nothing of its own.
                return ServiceInstance.GetCurrentExchangeRate();
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Return current exchange rate.
        /// </summary>
        /// <param name="baseCurrencyId">Base currency Id.</param>
        /// <param name="exchangeCurrencyId">Exchange currency Id.</param>
        /// <returns>ExchangeRateData.</returns>
        public ExchangeRateData GetCurrentExchangeRate(int baseCurrencyId, int exchangeCurrencyId)
        {
            try
            {
                // Both Ids are passed as they are, so a pair with no stored rate gives whatever
                // the service returns for it.
                return ServiceInstance.GetCurrentExchangeRate(baseCurrencyId, exchangeCurrencyId);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Return a list of current exchange rates.
        /// </summary>
        /// <param name="criteria"> Exchange rate criteria.</param>
        /// <returns>List of ExchangeRateData.</returns>
        public List<ExchangeRateData> GetCurrentExchangeRateList(Criteria<ExchangeRateProperty> criteria)
        {
            try
            {
                // The current-rate list and the full list are separate remote operations that
                // share only the criteria type.
                return ServiceInstance.GetCurrentExchangeRateList(criteria);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Return a list of currency exchange rates.
        /// </summary>
        /// <param name="criteria">Exchange rate criteria.</param>
        /// <returns>List of ExchangeRateData.</returns>
        public List<ExchangeRateData> GetExchangeRateList(Criteria<ExchangeRateProperty> criteria)
        {
            try
            {
                return ServiceInstance.GetExchangeRateList(criteria);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Indicates authenticated EkRequestInformation parameter passed between WCF client and server.
        /// EkRequestInformation includes user's authentication token and user access information.
        /// </summary>
        EkRequestInformation ICmsObject.RequestInformation
        {
            // Forwarding to the base keeps one request information for this client, whichever
            // interface it is used through.
            get { return base.RequestInformation; }
            set { base.RequestInformation = value; }
        }
    }
}
