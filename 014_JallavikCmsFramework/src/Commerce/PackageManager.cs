using System;
using System.Collections.Generic;
using Jallavik.Cms.Common;
using Collections = System.Collections.Generic;

namespace Jallavik.Cms.Framework.Commerce
{
    /// <summary>
    /// This implementation of methods for managing packages eanbles you to programmatically add, modify, delete, view and list packages.
    /// </summary>
    public class PackageManager : Jallavik.Cms.Framework.CmsApi<Jallavik.Cms.Framework.Commerce.PackageManager>
    {
        /// <summary>
        /// The field is created when PackageService is first read and is never cleared afterwards.
        /// </summary>
        private Cms.Commerce.IPackage _packageService = null;
        /// <summary>
        /// Default constructor.
        /// </summary>
		public PackageManager() : base() { }

        /// <summary>
        /// Constructor that indicates the API usage mode.
        /// </summary>
        /// <param name="mode">The <see cref="Jallavik.Cms.Framework.ApiAccessMode"/> that indicates if items returned can be modified.</param>
        public PackageManager(ApiAccessMode mode) : base(mode) { }

        /// <summary>
        /// The <see cref="Jallavik.Cms.Commerce.IPackage"/> object used by this manager.
        /// </summary>
        protected Cms.Commerce.IPackage PackageService
        {
            get
            {
                // If commerce is turned off, the methods below never read PackageService, so the
                // service is never created.
                if (_packageService == null)
                {
                    _packageService = ObjectFactory.GetPackage(this.RequestInformation);
                }
                return _packageService;
            }
        }

        /// <summary>
        /// Calls the server method to add the specified package.
        ///  <para>Jallavik.Cms.Commerce.IPackage.Add()</para>
        /// </summary>
        /// <param name="packageData">An instance of <see cref="Jallavik.Cms.Commerce.PackageData"/> object that contains the package to create.</param>
        /// <returns>The package object, including the package's new identifier.</returns>
        public Cms.Commerce.PackageData Add(Cms.Commerce.PackageData packageData)
        {
            try
            {
                // When commerce is disabled, the caller gets back the same object it passed in,
                // and nothing is stored. It receives no new identifier and no error.
                if (this.IsCommerceEnabled)
                    return this.PackageService.Add(packageData);
                else
                    return packageData;
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Calls the server method to update the specified package.
        ///  <para>Jallavik.Cms.Commerce.IPackage.Update()</para>
        /// </summary>
        /// <param name="packageData">An instance of <see cref="Jallavik.Cms.Commerce.PackageData"/> object that identifies the package to modify.</param>
        /// <returns>The updated package object.</returns>
        public Cms.Commerce.PackageData Update(Cms.Commerce.PackageData packageData)
        {
            try
            {
                // When commerce is disabled, the input object is returned unchanged without any
                // update, so the return value cannot show whether anything was saved.
                if (this.IsCommerceEnabled)
                    return this.PackageService.Update(packageData);
                else
                    return packageData;
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Calls the server method to delete the specified package.
        ///  <para>Jallavik.Cms.Commerce.IPackage.Delete()</para>
        /// </summary>
        /// <param name="packageId">An <see cref="long"></see> value that identifies the package to delete.</param>
        public void Delete(long packageId)
        {
            try
            {
                // When commerce is disabled this does nothing and throws no error, so the caller
                // cannot tell whether the delete happened.
                if (this.IsCommerceEnabled)
                    this.PackageService.Delete(packageId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Calls the server method to retrieve a specified package.
        /// <para>Jallavik.Cms.Commerce.IPackage.GetItem() </para>
        /// </summary>
        /// <param name="packageId">An <see cref="long"></see> value that identifies the package to retrieve.</param>
        /// <returns>An <see cref="Jallavik.Cms.Commerce.PackageData"/> object that contains the requested package.</returns>
        public Cms.Commerce.PackageData GetItem(long packageId)
        {
            try
            {
                // When commerce is disabled, the caller gets a newly built empty package instead
                // of null, whatever identifier was asked for.
                if (this.IsCommerceEnabled)
                    return this.PackageService.GetItem(packageId);
                else
                    return new Cms.Commerce.PackageData();
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Calls the server method to retrieve a list of package that meet the specified criteria.
        /// <para>Jallavik.Cms.Commerce.IPackage.GetList() </para>
        /// </summary>
        /// <param name="criteria">An instance of <see cref="Jallavik.Cms.Commerce.PackageCriteria"/> object.</param>
        /// <returns>A <see cref="System.Collections.Generic.List<T>"/> object that contains <see cref="Jallavik.Cms.Commerce.PackageData"/> objects.</returns>
        public Collections.List<Cms.Commerce.PackageData> GetList(Cms.Commerce.PackageCriteria criteria)
        {
            try
            {
                // When commerce is disabled, the caller gets an empty list, which looks the same
                // as a search that found no packages.
                if (this.IsCommerceEnabled)
                    return this.PackageService.GetList(criteria);
                else
                    return new Collections.List<Cms.Commerce.PackageData>();
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
    }
}
