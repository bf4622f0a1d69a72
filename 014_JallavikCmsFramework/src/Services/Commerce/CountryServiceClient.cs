namespace Jallavik.Cms.Framework.Services.Commerce
{
    using System.Collections.Generic;
    using Jallavik.Cms.Commerce;
    using Jallavik.Cms.Common;
    using Microsoft.Practices.EnterpriseLibrary.Validation;
    using Microsoft.Practices.Unity;

    /// <summary>
    /// This class represents a country service client.
    /// </summary>
    public class CountryServiceClient : ServiceClient<ICountry>, ICountry, ICmsObject
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="CountryServiceClient"/> class.
        /// </summary>
        [InjectionConstructor]
        public CountryServiceClient()
            : base("Commerce/CountryService.svc")
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="CountryServiceClient"/> class.
        /// </summary>
        /// <param name="authenticationToken">Authentication token issued by provider</param>
        public CountryServiceClient(string authenticationToken)
            : base("Commerce/CountryService.svc", authenticationToken)
        {
        }

        /// <summary>
        /// This function adds a new country.
        /// </summary>
        /// <param name="countryData">CountryData object to add.</param>
        /// <returns>Returns the added CountryData object.</returns>
        public CountryData Add(CountryData countryData)
        {
            try
            {
                // The connection is closed in finally whether the add succeeds or throws.
                return this.ServiceInstance.Add(countryData);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// This function updates a country.
        /// </summary>
        /// <param name="countryData">CountryData object to update.</param>
        /// <returns>Returns an updated CountryData object</returns>
        public CountryData Update(CountryData countryData)
        {
            try
            {
                return this.ServiceInstance.Update(countryData);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// This function deletes a country.
        /// </summary>
        /// <param name="id">ID of the country to delete.</param>
        public void Delete(int id)
        {
            try
            {
                // Country IDs are int here, while most other commerce IDs in these clients are
                // long.
                this.ServiceInstance.Delete(id);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Checks the state of the referential integrity of the CountryId before deleting the country.
        /// </summary>
        /// <param name="countryId">id of the country to delete.</param>
        /// <param name="result">result of the validation</param>
        /// <returns>true if referential integrity is okay</returns>
        public bool CanDelete(int countryId, out ValidationResults result)
        {
            try
            {
                // The out parameter is assigned by the remote call; if that call throws, the
                // finally block still closes the connection and no result reaches the caller.
                return this.ServiceInstance.CanDelete(countryId, out result);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// This function retrieves a country.
        /// </summary>
        /// <param name="id">ID of the country to retrieve</param>
        /// <returns>Returns the CountryData object for a given ID</returns>
        public CountryData GetItem(int id)
        {
            try
            {
                return this.ServiceInstance.GetItem(id);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// This function retrieves a list of countries.
        /// </summary>
        /// <param name="criteria">Only retrieve items matching the criteria.</param>
        /// <returns>Returns a List of CountryData objects.</returns>
        public List<CountryData> GetList(Criteria<CountryProperty> criteria)
        {
            try
            {
                // The criteria type is Criteria of CountryProperty and is forwarded unchanged.
                return this.ServiceInstance.GetList(criteria);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Explicit implementation that forwards to the base class property, so ICmsObject callers
        /// and the base class share one value.
        /// </summary>
        EkRequestInformation ICmsObject.RequestInformation
        {
            get
            {
                return base.RequestInformation;
            }

            set
            {
                base.RequestInformation = value;
            }
        }
    }
}
