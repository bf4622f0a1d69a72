using System;
using System.Collections.Generic;
using System.ServiceModel;

using Jallavik.Cms.Common;
using Microsoft.Practices.EnterpriseLibrary.Validation;

namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// Business class representing the ability to perform CRUD operations on the Commerce_Currency table.
    /// </summary>
    [ServiceContract(SessionMode = SessionMode.Allowed)]
    [ServiceKnownType(typeof(CurrencyData))]
    [ServiceKnownType(typeof(CurrencyCriteria))]
    [ServiceKnownType(typeof(Criteria<CurrencyProperty>))]
    [ServiceKnownType(typeof(List<long>))]
    public interface ICurrency : ICmsObject
    {
        /// <summary>
        /// Inserts a new currency
        /// </summary>
        /// <example>
        /// Caution : When calling this business method from a WCF service operation, you must use only the predefined <see cref="System.Type">.NET Framework System.Types</see> or <see cref="Jallavik.Cms.Common">Jallavik.Cms.Common</see> library
        /// </example>
        [OperationContract(Action = "Add")]
        CurrencyData Add(CurrencyData currency);

        /// <summary>
        /// Updates a current currency
        /// </summary>
        [OperationContract(Action = "Update")]
        CurrencyData Update(CurrencyData currency);

        /// <summary>
        /// Removes a currency
        /// </summary>
        [OperationContract(Action = "Delete")]
        void Delete(int id);

        /// <summary>
        /// Gets a currency
        /// </summary>
        [OperationContract(Action = "GetItem")]
        CurrencyData GetItem(int id);

        /// <summary>
        /// Gets the default currency
        /// </summary>
        [OperationContract(Action = "GetDefaultCurrency")]
        CurrencyData GetDefaultCurrency();

        /// <summary>
        /// Gets the current currency based on the display currency
        /// </summary>
        [OperationContract(Action = "GetCurrentCurrency")]
        CurrencyData GetCurrentCurrency();

        /// <summary>
        /// Gets a filtered list of currencies
        /// </summary>
        [OperationContract(Action = "GetList")]
        List<CurrencyData> GetList(Criteria<CurrencyProperty> criteria);

        /// <summary>
        /// Gets all enabled currencies
        /// </summary>
        [OperationContract(Action = "GetActiveCurrencyList")]
        List<CurrencyData> GetActiveCurrencyList();

        /// <summary>
        /// Reports whether a currency can be removed; the reasons it cannot are returned in the
        /// validation results. The out parameter travels back to WCF callers as part of the reply
        /// message, so ValidationResults must stay serializable for this operation to work.
        /// </summary>
        [OperationContract(Action = "CanDelete")]
        bool CanDelete(int currencyId, out ValidationResults result);

    } // End public interface

} // End Namespace
