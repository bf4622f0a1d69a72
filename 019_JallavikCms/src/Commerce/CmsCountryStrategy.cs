/*
 * Guards and cleans up country deletion for the commerce module. OnCanDelete refuses a country
 * that any address or region still refers to, adding one validation error per kind of reference to
 * the caller's ValidationResults. OnDelete then removes the tax rates tied to the country. Each
 * service is fetched from ObjectFactory on first use and kept for the life of the instance.
 */
#region Using Directives

using Microsoft.Practices.EnterpriseLibrary.Validation;
using Jallavik.Cms.Common;
using Jallavik.Cms.Extensibility;
using Jallavik.Cms.Extensibility.Content;
using Jallavik.Cms.Extensibility.Commerce;

#endregion

namespace Jallavik.Cms.Commerce {
    /// <summary>
    /// Contains business logic applied to country entities
    /// </summary>
    public class CmsCountryStrategy : CountryStrategy {

        #region Fields

        /// <summary>
        /// Backing fields for the lazily created services; each stays null until its property is
        /// first read.
        /// </summary>
        private ITaxRate _taxService;
        private IAddress _addressService;
        private IRegion _regionService;
        #endregion
        #region Constructors

        public CmsCountryStrategy() {
        }
        #endregion
        #region Properties

        protected ITaxRate TaxService {
            get {
                if (_taxService == null) {
                    _taxService = ObjectFactory.GetTax ();
                }
                return _taxService;
            }
        }
        protected IAddress AddressService {
            get {
                if (_addressService == null) {
                    _addressService = ObjectFactory.GetAddress ();
                }
                return _addressService;
            }
        }
        protected IRegion RegionService {
            get {
                if (_regionService == null) {
                    _regionService = ObjectFactory.GetRegion ();
                }
                return _regionService;
            }
        }
        #endregion
        #region Public Methods

        /// <summary>
        /// Both checks always run, so a country with both addresses and regions gets two errors.
        /// The return value is result.IsValid, so errors already in result from earlier checks also
        /// make it false.
        /// </summary>
        public override bool OnCanDelete(int countryId, ValidationResults result, CmsEventArgs args) {
            Criteria<AddressProperty> addressCriteria = new Criteria<AddressProperty> ();
            addressCriteria.AddFilter (AddressProperty.CountryId, CriteriaFilterOperator.EqualTo, countryId);

            if (AddressService.GetList (addressCriteria).Count > 0) {
                result.AddResult (new ValidationResult (Errors.CountryDelete_AddressesExist, "", "", "", null));
            }

            Criteria<RegionProperty> regionCriteria = new Criteria<RegionProperty> ();
            regionCriteria.AddFilter (RegionProperty.CountryId, CriteriaFilterOperator.EqualTo, countryId);

            if (RegionService.GetList (regionCriteria).Count > 0) {
                result.AddResult (new ValidationResult (Errors.CountryDelete_RegionExist, "", "", "", null));
            }

            return result.IsValid;
        }

        public override void OnDelete(int countryId, CmsEventArgs args) {
            // The current request information is handed to the tax service before the delete call.
            TaxService.RequestInformation = args.RequestInformation;
            TaxService.DeleteByCountry (countryId);
        }
        #endregion
    }
}
