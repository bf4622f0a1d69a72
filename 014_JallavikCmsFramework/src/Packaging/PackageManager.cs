using Jallavik.Cms.Contracts.Packaging;
using System;

namespace Jallavik.Cms.Framework.Packaging
{
    /// <summary>
    /// API for management of Package Configuration.
    /// </summary>
    public class PackageManager : CmsApi<PackageManager>
    {
        #region Private members
        /// <summary>
        /// Null until GetInstance is first read, then reused for every call on this instance.
        /// </summary>
        private Jallavik.Cms.Contracts.Packaging.IPackageManager serviceInstance;
        /// <summary>
        /// Constructor for  PackageManager
        /// </summary>
        public PackageManager() : base() { }
        /// <summary>
        /// Constructor for PackageManager
        /// </summary>
        /// <param name="mode"></param>
        public PackageManager(ApiAccessMode mode) : base(mode) { }

        /// <summary>
        /// Provides an instance of the Packaging.IPackageManager.
        /// </summary>
        private Cms.Contracts.Packaging.IPackageManager GetInstance
        {
            // Despite its name, GetInstance is a property, not a method.
            get
            {
                if (serviceInstance == null)
                {
                    // Built from RequestInformation so that package operations run in the caller's
                    // context.
                    serviceInstance = ObjectFactory.GetPackageManager(RequestInformation);
                }
                return serviceInstance;
            }
        }
        #endregion

        #region Public methods

        /// <summary>
        /// Add a package
        /// </summary>
        /// <param name="package">The package data model to add.</param>
        /// <returns>added package data model</returns>
        public Package Add(Package package)
        {

            // None of the package calls catch or log exceptions; service errors go straight to the
            // caller.
            return GetInstance.Add(package);
        }

        /// <summary>
        /// Update a package
        /// </summary>
        /// <param name="package">The package data model to update.</param>
        /// <returns>Updated package data model</returns>
        public Package Update(Package package)
        {

            return GetInstance.Update(package);
        }

        /// <summary>
        /// delete a package
        /// </summary>
        /// <param name="Id">Id of package to delete</param>
        /// <returns>none</returns>
        public void Delete(Guid Id)
        {
            // Packages are keyed by Guid, unlike the long ids used by the other managers.
            GetInstance.Delete(Id);
            return;
        }

        /// <summary>
        /// Get package with specified Id
        /// </summary>
        /// <param name="Id">package Id</param>
        /// <returns>Package data model</returns>
        public Package GetItem(Guid Id)
        {
            return GetInstance.GetItem(Id);
        }

        /// <summary>
        /// Get a list of packages based on specified criteria
        /// </summary>
        /// <param name="criteria"> Criteria on which to fetch the packages.</param>
        /// <returns> List of package data model</returns>
        public System.Collections.Generic.List<Package> GetList(PackageCriteria criteria)

        {
            // The service applies the criteria and returns the matching packages.
            return GetInstance.GetList(criteria);

        }

        #endregion
    }
}
