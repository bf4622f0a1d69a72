#region Using Directives

using Jallavik.Cms;
using Jallavik.Cms.Commerce;
using Jallavik.Cms.Commerce.Data;
using Jallavik.Cms.Common;
using Jallavik.Cms.Extensibility.Commerce;
using System;
using System.Collections.Generic;
using Microsoft.Practices.EnterpriseLibrary.Validation;

#endregion

namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// Manages currency and prices.  
    /// </summary>
    public class Currency : CommerceBaseObject, ICurrency
    {
        #region Constructors
        #region Default Constructor

        /// <summary>
        /// Constructor
        /// </summary>
        public Currency()
        {
        }

        #endregion

        #region Captured RequestInformation Constructor

        /// <summary>
        /// Initializes a new instance of the Currency class with the given request information.
        /// </summary>
        /// <param name="requestInformation"></param>
        public Currency(EkRequestInformation requestInformation) : base(requestInformation) { }

        #endregion
        #endregion

        private Jallavik.Cms.Commerce.Data.CurrencyDal _currencyDalInstance = null;
        /// <summary>
        /// Accessor to the currency data access layer.
        /// </summary>
        internal Data.CurrencyDal CurrencyDal
        {
            get
            {
                if (RequestInformation == null)
                {
                    throw new InvalidOperationException(Errors.Common_RequestInfoNull);
                }

                if (_currencyDalInstance == null)
                {
                    _currencyDalInstance = new Jallavik.Cms.Commerce.Data.CurrencyDal(RequestInformation);
                }

                return _currencyDalInstance;
            }
        }

        #region Public Methods
        /// <summary>
        /// Adds a currency entry to the database.
        /// </summary>
        /// <param name="currency">Currency object to add</param>
        /// <returns>The added CurrencyData object.</returns>
        public CurrencyData Add(CurrencyData currency)
        {
            try
            {
                CheckUserPermission(0);
                ValidateCurrencyData(currency);
                if (GetItem(currency.Id) != null)
                {
                    ValidationResults results = new ValidationResults();
                    ValidationResult result = new ValidationResult(Errors.Currency_ErrorIdExists, currency, "Id", "", null);
                    results.AddResult(result);
                    throw (new CmsException(Errors.Currency_ErrorIdExists, results));
                }
                CurrencyDal.Add(currency, null);
                return currency;
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Returns an updated CurrencyData object.
        /// </summary>
        /// <param name="currency">CurrencyData object to update.</param>
        /// <returns></returns>
        public CurrencyData Update(CurrencyData currency)
        {
            try
            {
                CheckUserPermission(0);
                ValidateCurrencyData(currency);
                CurrencyDal.Update(currency, null);
                return currency;
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Gets a currency object associated with the given id or null.
        /// </summary>
        /// <param name="id">ID of currency to return.</param>
        /// <returns>CurrencyData object</returns>
        public CurrencyData GetItem(int id)
        {
            var criteria = new Criteria<CurrencyProperty>(CurrencyProperty.Id, EkEnumeration.OrderByDirection.Ascending);
            criteria.Filters.Add(new CriteriaFilter<CurrencyProperty>(CurrencyProperty.Id, CriteriaFilterOperator.EqualTo, id));
            var currencyList = GetList(criteria);
            if (currencyList.Count > 0)
            {
                return currencyList[0];
            }

            return null;
        }

        /// <summary>
        /// Gets the current currency based on COMMERCE.KEY_CURRENCY setting.
        /// </summary>
        /// <returns></returns>
        public CurrencyData GetCurrentCurrency()
        {
            return GetItem((int)RequestInformation.CommerceSettings.CurrencyId);
        }

        /// <summary>
        /// Gets the default currency id based on COMMERCE.KEY_DEFAULT_CURRENCY setting.
        /// </summary>
        /// <returns></returns>
        public CurrencyData GetDefaultCurrency()
        {
            return GetItem((int)RequestInformation.CommerceSettings.DefaultCurrencyId);
        }

        /// <summary>
        /// Gets a list of active currencies.
        /// </summary>
        /// <returns></returns>
        public List<CurrencyData> GetActiveCurrencyList()
        {
            var criteria = new Criteria<CurrencyProperty>(CurrencyProperty.DisplayOrder, EkEnumeration.OrderByDirection.Ascending);
            criteria.Filters.Add(new CriteriaFilter<CurrencyProperty>(CurrencyProperty.IsActive, CriteriaFilterOperator.EqualTo, 1));
            criteria.Filters.Add(new CriteriaFilter<CurrencyProperty>(CurrencyProperty.Id, CriteriaFilterOperator.EqualTo, RequestInformation.CommerceSettings.DefaultCurrencyId));
            criteria.Condition = LogicalOperation.Or;

            return CurrencyDal.GetCurrencyList(criteria);
        }

        /// <summary>
        /// Gets a currencies based on the passed in criteria.
        /// </summary>
        /// <param name="criteria">Criteria by which to search currencies.</param>
        /// <returns></returns>
        public List<CurrencyData> GetList(Criteria<CurrencyProperty> criteria)
        {
            try
            {
                criteria.RequiredFilterGroup.AddFilter(CurrencyProperty.LanguageId, CriteriaFilterOperator.NotEqualTo, "");
                return CurrencyDal.GetCurrencyList(criteria);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Deletes the currency associated with the given id.
        /// </summary>
        /// <param name="id">Id of the CurrencyObject to delete.</param>
        public void Delete(int id)
        {
            try
            {
                CheckUserPermission(0);
                ValidationResults results;
                if (!CanDelete(id, out results))
                {
                    EkException.ThrowException(new CmsException(Errors.Currency_Cannot_Delete, results));
                }

                CurrencyDal.Delete(id, null);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public bool CanDelete(int currencyId, out ValidationResults result)
        {
            result = new ValidationResults();

            if (currencyId == RequestInformation.CommerceSettings.DefaultCurrencyId)
            {
                //Cannot delete default currency
                result.AddResult(new ValidationResult(Errors.Currency_CannotDeleteDefault, this, "", "", null));
            }
            Jallavik.Cms.Commerce.Pricing priceManager = new Jallavik.Cms.Commerce.Pricing(RequestInformation);
            if (priceManager.PricesExistForCurrency(currencyId))
            {
                //Cannot delete currency if prices exist in the currency.
                result.AddResult(new ValidationResult(Errors.Currency_ErrorDeleting_PriceExists, this, "", "", null));
            }
            return result.IsValid;
        }
        #endregion
    }
}
