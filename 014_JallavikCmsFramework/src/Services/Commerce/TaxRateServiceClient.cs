namespace Jallavik.Cms.Framework.Services.Commerce
{
    using System.Collections.Generic;
    using Jallavik.Cms;
    using Jallavik.Cms.Commerce;
    using Jallavik.Cms.Common;
    using static ObjectFactory;

    /// <summary>
    /// Provides management of tax rates.
    /// </summary>
    public class TaxRateServiceClient : ServiceClient<ITaxRateManager>, ITaxRateManager
    {
        /// <summary>
        /// Initializes a new instance of the TaxRateService service, which in turn initializes the TaxRateServiceClient class.
        /// </summary>
        [Microsoft.Practices.Unity.InjectionConstructor]
        public TaxRateServiceClient() : base("Commerce/TaxRateService.svc") { }

        /// <summary>
        /// Initializes a new instance of the TaxRateService service, which in turn initializes the TaxRateServiceClient class.
        /// </summary>
        /// <param name="authenticationToken">The user's authentication token.</param>
        public TaxRateServiceClient(string authenticationToken) : base("Commerce/TaxRateService.svc", authenticationToken) { }

        /// <summary>
        /// Add tax rate data.
        /// </summary>
        /// <param name="taxRateData">Tax rate data.</param>
        /// <returns>TaxRateData.</returns>
        public TaxRateData Add(TaxRateData taxRateData)
        {
            // The finally block on this method closes the channel just as in the other methods,
            // whether Add succeeds or throws.
            try
            {
                return ServiceInstance.Add(taxRateData);
            }
            finally
            { CloseService(); }
        }

        /// <summary>
        /// Update tax rate data.
        /// </summary>
        /// <param name="taxRateData">Tax rate data.</param>
        /// <returns>TaxRateData.</returns>
        public TaxRateData Update(TaxRateData taxRateData)
        {
            try
            {
                return ServiceInstance.Update(taxRateData);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Delete a specific tax rate.
        /// </summary>
        /// <param name="taxRateId">Tax rate Id.</param>
        public void Delete(long taxRateId)
        {
            try
            {
                ServiceInstance.Delete(taxRateId);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Delete a list of tax rates based on region.
        /// </summary>
        /// <param name="regionId">Region Id.</param>
        public void DeleteByRegion(long regionId)
        {
            try
            {
                // Deleting by region removes every rate for that region in one remote call.
                ServiceInstance.DeleteByRegion(regionId);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Delete a list of tax rates based on country.
        /// </summary>
        /// <param name="countryId">Country Id.</param>
        public void DeleteByCountry(int countryId)
        {
            try
            {
                // The country Id is an int while the region Id is a long; each type matches its
                // own service operation.
                ServiceInstance.DeleteByCountry(countryId);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Return a specific tax rate.
        /// </summary>
        /// <param name="taxRateId">Tax rate Id.</param>
        /// <returns>TaxRateData.</returns>
        public TaxRateData GetItem(long taxRateId)
        {
            try
            {
                return ServiceInstance.GetItem(taxRateId);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Return a list of tax rates.
        /// </summary>
        /// <param name="criteria">Tax rate criteria.</param>
        /// <returns>List of TaxRateData.</returns>
        public List<TaxRateData> GetList(TaxRateCriteria criteria)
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
        /// Return applicable tax rate.
        /// </summary>
        /// <param name="shipFromAddress">ShipFrom addresss.</param>
        /// <param name="shipToAddress">ShipTo addresss.</param>
        /// <param name="taxClassId">Tax class Id.</param>
        /// <returns>TaxRateData.</returns>
        public TaxRateData GetApplicableTaxRate(AddressData shipFromAddress, AddressData shipToAddress, long taxClassId)
        {
            try
            {
                // Both addresses and the tax class go to the service, which chooses one rate; this
                // client does no lookup of its own.
                return ServiceInstance.GetApplicableTaxRate(shipFromAddress, shipToAddress, taxClassId);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Return applicable tax rate list.
        /// </summary>
        /// <param name="shipFromAddress">ShipFrom addresss.</param>
        /// <param name="shipToAddress">ShipTo addresss.</param>
        /// <returns>List of TaxRateData.</returns>
        public List<TaxRateData> GetApplicableTaxRateList(AddressData shipFromAddress, AddressData shipToAddress)
        {
            try
            {
                // Without a tax class the service returns every rate that applies to the address
                // pair instead of a single one.
                return ServiceInstance.GetApplicableTaxRateList(shipFromAddress, shipToAddress);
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
            // This forwards to the base request information, so the token reaches every tax rate
            // call.
            get { return base.RequestInformation; }
            set { base.RequestInformation = value; }
        }
    }
}
