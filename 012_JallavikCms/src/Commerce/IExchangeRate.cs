using System.Collections.Generic;
using System.ServiceModel;

using Jallavik.Cms.Common;

namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// Business Class that provides the methods that can be used to work with exchange rates
    /// </summary>
    [ServiceContract(SessionMode = SessionMode.Allowed)]
    [ServiceKnownType(typeof(ExchangeRateData))]
    [ServiceKnownType(typeof(ExchangeRateCriteria))]
    [ServiceKnownType(typeof(Criteria<ExchangeRateProperty>))]
    [ServiceKnownType(typeof(List<long>))]
    public interface IExchangeRate : ICmsObject
    {
        /// <summary>
        /// Adds exchange rate data  to the Commerce_ExchangeRates table and Currency_Rates table 
        /// </summary>
        /// <param name="exchangeRateData"></param>
        /// <returns>Returns populated exchange rate data</returns>
        [OperationContract(Action = "Add")]
        ExchangeRateData Add(ExchangeRateData exchangeRateData);

        /// <summary>
        /// Removes exchange rate data
        /// </summary>
        /// <param name="exchangeRateData"></param>
        [OperationContract(Action = "Delete")]
        void Delete(ExchangeRateData exchangeRateData);

        /// <summary>
        /// Updates exchange rate data to the Commerce_ExchangeRates table and Currency_Rates table 
        /// </summary>
        /// <param name="exchangeRateData"></param>
        /// <returns>Returns updated exchange rate data</returns>
        [OperationContract(Action = "Update")]
        ExchangeRateData Update(ExchangeRateData exchangeRateData);

        /// <summary>
        /// Gets the current exchange rates for active of currencies
        /// </summary>
        /// <returns></returns>
        [OperationContract(Action = "GetCurrentExchangeRate")]
        ExchangeRateData GetCurrentExchangeRate();

        /// <summary>
        /// Gets the single current exchange rates for active of base currency and exchange currency
        /// </summary>
        /// <param name="baseCurrencyId">base currency id of whose exchange rates are required</param>
        /// <param name="exchangeCurrencyId">exchangecurrency id of whose exchange rates are required</param>
        /// <returns></returns>
        [OperationContract(Action = "GetCurrentExchangeRateByCurrency", Name = "GetCurrentExchangeRateByCurrency")]
        ExchangeRateData GetCurrentExchangeRate(int baseCurrencyId, int exchangeCurrencyId);

        /// <summary>
        /// Gets the current exchange rates for active of currencies
        /// </summary>
        /// <returns></returns>
        [OperationContract(Action = "GetCurrentExchangeRateList")]
        List<ExchangeRateData> GetCurrentExchangeRateList(Criteria<ExchangeRateProperty> criteria);

        /// <summary>
        /// Get the exchange rates for the specified base currency and date, or the current date
        /// </summary>
        /// <param name="criteria"></param>
        /// <returns>Returns a list of exchange rate data</returns>
        [OperationContract(Action = "GetExchangeRateList", Name = "GetExchangeRateList")]
        List<ExchangeRateData> GetExchangeRateList(Criteria<ExchangeRateProperty> criteria);
    } // End Public Interface

} // End Namespace
