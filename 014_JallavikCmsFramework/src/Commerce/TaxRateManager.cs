using System;
using System.Collections.Generic;
using Jallavik.Cms.Common;
using Namespace = Jallavik.Cms;

namespace Jallavik.Cms.Framework.Commerce
{
    /// <summary>
    /// This implementation of methods for managing tax rates eanbles you to programmatically add, modify, delete, view and list tax rates.
    /// </summary>
    public class TaxRateManager : Jallavik.Cms.Framework.CmsApi<Jallavik.Cms.Framework.Commerce.TaxRateManager>
    {
        /// <summary>
        /// The field is set when the private TaxRateService property is first read, and is used
        /// only inside this class.
        /// </summary>
        private Jallavik.Cms.Commerce.ITaxRateManager _taxrateservice = null;

        /// <summary>
        /// Default constructor.
        /// </summary>
        public TaxRateManager() : base() { }

        /// <summary>
        /// Constructor that indicates the API usage mode.
        /// </summary>
        /// <param name="mode">The <see cref="Jallavik.Cms.Framework.ApiAccessMode"/> that indicates if items returned can be modified.</param>
        public TaxRateManager(ApiAccessMode mode) : base(mode) { }

        /// <summary>
        /// The underlying <see cref="Jallavik.Cms.Commerce.ITaxRateManager"/> instance used by this manager.
        /// </summary>
        private Jallavik.Cms.Commerce.ITaxRateManager TaxRateService
        {
            get
            {
                // This check has no lock, so a manager shared between threads may create the
                // service more than once.
                if (_taxrateservice == null)
                {
                    // The service works under this manager's request information.
                    _taxrateservice = ObjectFactory.GetTaxRateManager(this.RequestInformation);
                }
                return _taxrateservice;
            }
        }

        /// <summary>
        /// Calls the server method to add a tax rate.
        /// <para>Jallavik.Cms.Commerce.ITaxRateManager.Add() </para>
        /// </summary>
        /// <param name="taxRateData">An instance of <see cref="Jallavik.Cms.Commerce.TaxRateData"/> object that defines the attributes of the new tax rate.</param>
        /// <returns>A <see cref="Jallavik.Cms.Commerce.TaxRateData"/> object that contains the new tax rate.</returns>
        public Namespace.Commerce.TaxRateData Add(Namespace.Commerce.TaxRateData taxRateData)
        {
            try
            {
                // Failures from the service are logged and then rethrown with the original stack
                // trace.
                return this.TaxRateService.Add(taxRateData);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Calls the server method to update a tax rate.
        /// <para>Jallavik.Cms.Commerce.ITaxRateManager.Update() </para>
        /// </summary>
        /// <param name="taxRateData">An instance of <see cref="Jallavik.Cms.Commerce.TaxRateData"/> object that defines the tax rate to update.</param>
        /// <returns>A <see cref="Jallavik.Cms.Commerce.TaxRateData"/> object that contains the updated tax rate.</returns>
        public Namespace.Commerce.TaxRateData Update(Namespace.Commerce.TaxRateData taxRateData)
        {
            try
            {
                // The returned object comes from the service, not from the input, so any changes
                // the service made to the rate show up in it.
                return this.TaxRateService.Update(taxRateData);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Calls the server method to delete the specified tax rate.
        /// <para>Jallavik.Cms.Commerce.ITaxRateManager.Delete() </para>
        /// </summary>
        /// <param name="taxRateId">The identifier of the tax rate to delete.</param>
        public void Delete(long taxRateId)
        {
            try
            {
                // This removes a single rate by its identifier; DeleteByRegion and DeleteByCountry
                // remove rates by where they apply.
                this.TaxRateService.Delete(taxRateId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Calls the server method to delete the tax rate assigned to the specified region.
        /// <para>Jallavik.Cms.Commerce.ITaxRateManager.DeleteByRegion() </para>
        /// </summary>
        /// <param name="regionId">The region's identifier.</param>
        public void DeleteByRegion(long regionId)
        {
            try
            {
                // The scope of this delete, one rate or every rate in the region, is decided by
                // the service.
                this.TaxRateService.DeleteByRegion(regionId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Calls the server method to delete the tax rate assigned to the specified country.
        /// <para>Jallavik.Cms.Commerce.ITaxRateManager.DeleteByCountry() </para>
        /// </summary>
        /// <param name="countryId">The country's identifier.</param>
        public void DeleteByCountry(int countryId)
        {
            try
            {
                // Country identifiers are int here, while region and tax rate identifiers are
                // long.
                this.TaxRateService.DeleteByCountry(countryId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Calls the server method to retrieve the specified tax rate.
        /// <para>Jallavik.Cms.Commerce.ITaxRateManager.GetItem() </para>
        /// </summary>
        /// <param name="taxRateId">The identifier of the tax rate to retrieve.</param>
        /// <returns>A <see cref="Jallavik.Cms.Commerce.TaxRateData"/> object that contains the requested tax rate.</returns>
        public Namespace.Commerce.TaxRateData GetItem(long taxRateId)
        {
            try
            {
                // Whatever the service returns for an identifier it does not know is passed on
                // unchanged.
                return this.TaxRateService.GetItem(taxRateId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Calls the server method to retrieve a list of tax rates that match the specified criteria.
        /// <para>Jallavik.Cms.Commerce.ITaxRateManager.GetList() </para>
        /// </summary>
        /// <param name="criteria">An instance of <see cref="Jallavik.Cms.Commerce.TaxRateCriteria"/> object that defines the list of tax rates to return.</param>
        ///<returns>A <see cref="System.Collections.Generic.List<T>"/> object that contains <see cref="Jallavik.Cms.Commerce.TaxRateData"/> objects that meet the criteria.</returns>
        public List<Namespace.Commerce.TaxRateData> GetList(Namespace.Commerce.TaxRateCriteria criteria)
        {
            try
            {
                // The criteria are passed through to the service without any change or check.
                return this.TaxRateService.GetList(criteria);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Calls the server method to retrieve a list of applicable tax rates based on the specified shipping origin and destination addresses.
        /// <para>Jallavik.Cms.Commerce.ITaxRateManager.GetApplicableTaxRateList() </para>
        /// </summary>
        /// <param name="shipFromAddress">An instance of <see cref="Jallavik.Cms.Commerce.AddressData"/> object that contains the shipping origin.</param>
        /// <param name="shipToAddress">An instance of <see cref="Jallavik.Cms.Commerce.AddressData"/> object that contains the shipping destination.</param>
        /// <returns>A <see cref="System.Collections.Generic.List<T>"/> object that contains <see cref="Jallavik.Cms.Commerce.TaxRateData"/> objects.</returns>
        public List<Namespace.Commerce.TaxRateData> GetApplicableTaxRateList(Namespace.Commerce.AddressData shipFromAddress, Namespace.Commerce.AddressData shipToAddress)
        {
            try
            {
                // Both addresses are passed straight to the service and neither is checked for
                // null here. The order matters: ship-from comes first, then ship-to.
                return this.TaxRateService.GetApplicableTaxRateList(shipFromAddress, shipToAddress);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Calls the server method to retrieve the applicable tax rate based on the specified shipping origin, shipping destination, and tax class.
        /// <para>Jallavik.Cms.Commerce.ITaxRateManager.GetApplicableTaxRate() </para>
        /// </summary>
        /// <param name="shipFromAddress">An instance of <see cref="Jallavik.Cms.Commerce.AddressData"/> object that contains the shipping origin.</param>
        /// <param name="shipToAddress">An instance of <see cref="Jallavik.Cms.Commerce.AddressData"/> object that contains the shipping destination.</param>
        /// <param name="taxClassId">The tax class's identifier.</param>
        /// <returns>A <see cref="Jallavik.Cms.Commerce.TaxRateData"/> object that contains the tax rate.</returns>
        public Namespace.Commerce.TaxRateData GetApplicableTaxRate(Namespace.Commerce.AddressData shipFromAddress, Namespace.Commerce.AddressData shipToAddress, long taxClassId)
        {
            try
            {
                // Compared with GetApplicableTaxRateList, this narrows the result to one rate for
                // the given tax class; which rate is chosen when several match is up to the
                // service.
                return this.TaxRateService.GetApplicableTaxRate(shipFromAddress, shipToAddress, taxClassId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
    }
}
