using System;
using System.Collections.Generic;
using Jallavik.Cms.Commerce.Data;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// Stores information about a package.
    /// </summary>
    [Serializable]
    public class Package : CommerceBaseObject, IPackage
    {
        private PackageDal _packageDalInstance = null;

        #region Constructors

        public Package() : base() { }
        
        public Package(EkRequestInformation requestInformation) : base(requestInformation) { }

        #endregion

        #region Properties

        internal PackageDal PackageDal
        {
            get
            {
                // Every data call needs the request context, so an instance made with the
                // parameterless constructor fails here until RequestInformation is set.
                if (RequestInformation == null)
                {
                    throw new InvalidOperationException(Errors.Common_RequestInfoNull);
                }

                if (_packageDalInstance == null)
                {
                    _packageDalInstance = new PackageDal(RequestInformation);
                }

                return _packageDalInstance;
            }
        }
        #endregion

        #region Public methods

        ///	<summary>
        ///	Add a package to the database
        ///	</summary>
        ///	<param name="packageData"> the package to add. You should populate the name, package start date,
        /// expiration date, sku number, and active flag.</param>
        ///	<returns>
        ///	Package object containing the added package data.
        ///	</returns>
        public PackageData Add(PackageData packageData)
        {
            // Permission is checked before any validation or save, so an unauthorized caller gets
            // no validation feedback.
            CheckUserPermission(0);

            // A name of only whitespace is rejected as well as an empty one; a null Name throws
            // NullReferenceException here instead.
            if (packageData.Name.Trim() == "")
            {
                throw (new Exception("Package must have a name."));
            }

            // save package
            packageData.Id = this.PackageDal.Save(packageData);

            return packageData;
        }

        ///	<summary>
        ///	Updates a package in the database
        ///	</summary>
        ///	<param name="packageData">Package object to update. You should populate the name, start date,
        /// expiration date, sku number, and active flag.</param>
        ///	<returns>
        ///	Package object containing the updated package data.
        ///	</returns>
        public PackageData Update(PackageData packageData)
        {
            CheckUserPermission(0);

            // save package
            this.PackageDal.Save(packageData);
            return packageData;
        }

        ///	<summary>
        ///	Deletes a single package from the database
        ///	</summary>
        ///	<param name="id">Package ID</param>
        public void Delete(long id)
        {
            CheckUserPermission(0);

            // delete package
            this.PackageDal.Delete(id);
        }

        ///	<summary>
        ///	Gets a single package from the database
        ///	</summary>
        ///	<param name="id">Package ID</param>
        ///	<returns>
        ///	Package object containing the package data.
        ///	</returns>
        public PackageData GetItem(long id)
        {
            // The id filter matches at most one package, so the sort order does not affect the
            // result; null is returned when nothing matches.
            var criteria = new Criteria<PackageProperty>(PackageProperty.Id, EkEnumeration.OrderByDirection.Descending);

            criteria.Filters.Add(new CriteriaFilter<PackageProperty>(PackageProperty.Id, CriteriaFilterOperator.EqualTo, id));

            List<PackageData> packageDataList = GetList(criteria);

            if (packageDataList.Count > 0)
            {
                return packageDataList[0];
            }
            else
            {
                return null;
            }
        }

        ///	<summary>
        ///	Gets a list of packages that match a given criteria.
        ///	</summary>
        ///	<param name="criteria">Criteria to be used when selecting packages.</param>
        ///	<returns>
        ///	A list of packages.
        ///	</returns>
        public List<PackageData> GetList(Criteria<PackageProperty> criteria)
        {
            return this.PackageDal.GetPackageList(criteria);
        }

        #endregion
    }
}
