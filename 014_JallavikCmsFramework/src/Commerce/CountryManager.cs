using System;
using Jallavik.Cms.Commerce;
using Microsoft.Practices.EnterpriseLibrary.Validation;
using Jallavik.Cms.Instrumentation;
using System.Collections.Generic;

namespace Jallavik.Cms.Framework.Commerce
{
    /// <summary>
    /// API to get Country related info
    /// </summary>
    public class CountryManager : CmsApi<CountryManager>
    {
        #region Private Members

        ICountry _countryservice;

        #endregion

        #region Constructor

        /// <summary>
        /// Constructor
        /// </summary>
        public CountryManager()
            : base()
        { }

        /// <summary>
        /// Creates an CountryManager with a differnt mode aside for the ContentAPI.Current
        /// </summary>
        /// <param name="mode"></param>
        public CountryManager(ApiAccessMode mode)
            : base(mode)
        {
        }

        #endregion

        #region Public Properties

        /// <summary>
        /// Gets a Interface of CountryService.
        /// </summary>
        protected ICountry CountryService
        {
            get
            {
                if (_countryservice == null)
                {
                    _countryservice = ObjectFactory.GetCountry(this.RequestInformation);
                }
                return _countryservice;
            }
        }
        #endregion

        #region Manager Methods

        /// <summary>
        /// Adds a country.
        /// </summary>
        /// <param name="countryData">Country to be added.</param>
        /// <returns>The added country.</returns>
        public CountryData Add(CountryData countryData)
        {
            try
            {
                return this.CountryService.Add(countryData);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Updates a Country.
        /// </summary>
        /// <param name="countryData">Country to be updated.</param>
        /// <returns>The updated country.</returns>
        public CountryData Update(CountryData countryData)
        {
            try
            {
                return CountryService.Update(countryData); 
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Deletes a Country.
        /// </summary>
        /// <param name="countryId">Id of the country to be deleted.</param>
        public void Delete(int countryId)
        {
            try
            {
                CountryService.Delete(countryId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Checks whether a Country can be deleted.
        /// </summary>
        /// <param name="countryId">Country Id.</param>
        /// <returns>True if the country can be deleted.</returns>
        public bool CanDelete(int countryId)
        {
            // The validation details returned through the out parameter are thrown away; callers
            // get only the yes/no answer.
            ValidationResults message = null;
            try
            {
                // The out argument is filled by the service, but this method never returns it or
                // logs it.
                return CountryService.CanDelete(countryId, out message);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
     
        /// <summary>
        /// Fetches Details of a Country.
        /// </summary>
        /// <param name="countryId">Id of the Country.</param>
        /// <returns>Country Object with Country Details.</returns>
        public CountryData GetItem(int countryId)
        {
            try
            {
                return CountryService.GetItem(countryId); 
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }        

        /// <summary>
        /// Fetches a List of Countries.
        /// </summary>
        /// <param name="criteria">Country Criteria.</param>
        /// <returns>List of Country.</returns>
        public List<CountryData> GetList(CountryCriteria criteria)
        {
            try
            {
                return CountryService.GetList(criteria);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        #endregion
    }
}
