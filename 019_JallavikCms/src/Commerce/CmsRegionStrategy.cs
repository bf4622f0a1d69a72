/*
 * Guards and cleans up region deletion. OnCanDelete blocks deleting a region that any address
 * still points to, and OnDelete removes the region's tax rates. The tax and address services come
 * from ObjectFactory on first use and are cached per instance.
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
    /// Contains business logic applied to region entities
    /// </summary>
    public class CmsRegionStrategy : RegionStrategy {

        #region Fields

        /// <summary>
        /// Lazily filled caches, null until the matching property is first read.
        /// </summary>
        private ITaxRate _taxService;
        private IAddress _addressService;
        #endregion
        #region Constructors

        public CmsRegionStrategy() {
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
        #endregion
        #region Public Methods

        /// <summary>
        /// Adds one error when at least one address has this RegionId. The result is
        /// result.IsValid, so errors added earlier by other checks also block the delete.
        /// </summary>
        public override bool OnCanDelete(long regionId, ValidationResults result, CmsEventArgs args) {
            Criteria<AddressProperty> addressCriteria = new Criteria<AddressProperty> ();
            addressCriteria.AddFilter (AddressProperty.RegionId, CriteriaFilterOperator.EqualTo, regionId);

            if (AddressService.GetList (addressCriteria).Count > 0) {
                result.AddResult (new ValidationResult (Errors.RegionDelete_AddressesExist, null, "", "", null));
            }

            return result.IsValid;
        }

        public override void OnDelete(long regionId, CmsEventArgs args) {
            // The request information is copied onto the tax service before the delete call.
            TaxService.RequestInformation = args.RequestInformation;
            TaxService.DeleteByRegion (regionId);
        }
        #endregion
    }
}
