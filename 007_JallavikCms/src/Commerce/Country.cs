#region Using Directives

using System;
using System.Collections.Generic;
using Jallavik.Cms.Common;
using Jallavik.Cms.Commerce.Data;
using Jallavik.Cms.Extensibility.Commerce;
using Microsoft.Practices.EnterpriseLibrary.Validation;
using Jallavik.Cms.Extensibility;
#endregion

namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// Country
    /// </summary>
    public class Country : CommerceBaseObject, ICountry
    {
        #region Properties
        /// <summary>
        /// Strategies for the country.
        /// </summary>
        protected List<CountryStrategy> StrategyList
        {
            get
            {
                return ObjectFactory.GetStrategyList<CountryStrategy>("Country");
            }
        }
        private CountryDal _countryDalInstance = null;
        /// <summary>
        /// Accessor to the country data access layer.
        /// </summary>
        internal CountryDal CountryDal
        {
            get
            {
                if (RequestInformation == null)
                {
                    throw new InvalidOperationException(Errors.Common_RequestInfoNull);
                }

                if (_countryDalInstance == null)
                {
                    _countryDalInstance = new CountryDal(RequestInformation);
                }

                return _countryDalInstance;
            }
        }
        #endregion

        #region Constructors
        #region Default Constructor

        /// <summary>
        /// Constructor
        /// </summary>
        public Country()
        {
        }

        #endregion

        #region Captured RequestInformation Constructor

        /// <summary>
        /// Associates a RequestInformation  with a newly created Country
        /// </summary>
        /// <param name="requestInformation">The captured RequestInformation state to be used during the lifetime of this object</param>
        /// <remarks>Not intended to be called directly from a datapage or/and ASHX (handler).  Use ObjectFactory instead.</remarks>
        public Country(EkRequestInformation requestInformation)
            : base(requestInformation)
        {
        }
        #endregion
        #endregion
        #region Public Methods
        /// <summary>
        /// Adds a country to a site
        /// </summary>
        /// <param name="countryData"></param>
        /// <returns></returns>
        public CountryData Add(CountryData countryData)
        {
            CheckUserPermission(0);
            ValidationResults result = countryData.Validate();
            if (!result.IsValid)
            {
                EkException.ThrowException(new CmsException(EkFunctions.GetAllValidationMessages(result), result));
            }
            CountryDal.Save(countryData);
            return countryData;
        }

        /// <summary>
        /// Updates a country in the site
        /// </summary>
        /// <param name="countryData"></param>
        /// <returns></returns>
        public CountryData Update(CountryData countryData)
        {
            CheckUserPermission(0);
            ValidationResults result = countryData.Validate();
            if (!result.IsValid)
            {
                EkException.ThrowException(new CmsException(EkFunctions.GetAllValidationMessages(result), result));
            }
            this.CountryDal.Save(countryData);
            return countryData;
        }

        /// <summary>
        /// Removes a country from the site
        /// </summary>
        /// <param name="id"></param>
        public void Delete(int id)
        {
            this.CheckUserPermission(0);
            ValidationResults result = null;
            if (!CanDelete(id, out result))
            {
                EkException.ThrowException(new CmsException(Errors.Country_CannotDelete, result));
            }
            this.OnDelete(id);
            this.CountryDal.Delete(id);
        }

        /// <summary>
        /// Returns a Country object based on id
        /// </summary>
        /// <param name="id"></param>
        /// <returns></returns>
        public CountryData GetItem(int id)
        {
            Jallavik.Cms.Common.Criteria<CountryProperty> criteria = new Jallavik.Cms.Common.Criteria<CountryProperty>(CountryProperty.Id, EkEnumeration.OrderByDirection.Ascending);
            criteria.Filters.Add(new Jallavik.Cms.Common.CriteriaFilter<CountryProperty>(CountryProperty.Id, Jallavik.Cms.Common.CriteriaFilterOperator.EqualTo, id));
            List<CountryData> countryDataList = GetList(criteria);

            if (countryDataList.Count > 0)
            {
                return countryDataList[0];
            }
            throw (new System.ApplicationException(string.Format(Errors.Country_NotFound, id)));
        }

        /// <summary>
        /// Returns a list of countries for the given criteria
        /// </summary>
        /// <param name="criteria"></param>
        /// <returns></returns>
        public List<CountryData> GetList(Jallavik.Cms.Common.Criteria<CountryProperty> criteria)
        {
            return CountryDal.GetCountryList(criteria);
        }

        /// <summary>
        /// Determines whether a given country can be deleted.
        /// </summary>
        /// <param name="countryId"></param>
        /// <param name="result"></param>
        /// <returns></returns>
        public bool CanDelete(int countryId, out ValidationResults result)
        {
            result = new ValidationResults();
            return OnCanDelete(countryId, result);
        }
        #endregion 

        #region Strategy Method Handling
        #region CanDelete

        /// <summary>
        /// Calls the CanDelete methods of country strategies.
        /// </summary>
        /// <param name="countryId"></param>
        /// <param name="result"></param>
        /// <returns></returns>
        protected bool OnCanDelete(int countryId, ValidationResults result)
        {
            bool returnVal = true;
            foreach (CountryStrategy strategy in StrategyList)
            {
                CmsEventArgs args = new CmsEventArgs(countryId, RequestInformation);
                returnVal = returnVal && strategy.OnCanDelete(countryId, result, args);
            }
            return returnVal;
        }

        #endregion

        #region Delete

        /// <summary>
        /// Indicates a country was deleted and handles the calling of country strategy delete methods.
        /// </summary>
        /// <param name="countryId"></param>
        protected void OnDelete(int countryId)
        {
            foreach (CountryStrategy strategy in StrategyList)
            {
                CmsEventArgs args = new CmsEventArgs(countryId, RequestInformation);
                strategy.OnDelete(countryId, args);
            }
        }
        #endregion
        #endregion

    }
}
