/*
 * Removes duplicates from a package's item lists, then saves it through a PackageDal that is
 * created on first use. Reads, listings and deletes pass straight to that same data object. Add
 * saves twice: first to store the package, then again after adding an identifier built from the
 * package's Id to its definitions.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Jallavik.Cms.Common;
using Jallavik.Cms.Contracts.Packaging;
using Jallavik.Cms.Packaging.DAL;
using Jallavik.Cms.Contracts.Packaging.Entities;

namespace Jallavik.Cms.Packaging
{
    public class PackageProvider : CmsBusinessObject, IPackageManager
    {
        /// <summary>
        /// Hidden, so the class can only be built with request information, which the data object's
        /// constructor takes.
        /// </summary>
        private PackageProvider()
        {
        }

        public PackageProvider(EkRequestInformation requestInformation)
            : base(requestInformation)
        {
        }

        private PackageDal _packageDal;
        /// <summary>
        /// Created on the first access from the request information and reused for every later call
        /// on this instance.
        /// </summary>
        private PackageDal PackageDal
        {
            get
            {
                if (_packageDal == null)
                {
                    _packageDal = new PackageDal(RequestInformation);
                }

                return _packageDal;
            }
        }

        /// <summary>
        /// Each list must be non-null, since Enumerable.Distinct throws ArgumentNullException on
        /// null. Duplicates are judged by the element types' default equality, so for types that do
        /// not override equality only repeated references are dropped.
        /// </summary>
        public Package Add(Package package)
        {
            package.Content = package.Content.Distinct().ToList();
            package.Folders = package.Folders.Distinct().ToList();
            package.Files = package.Files.Distinct().ToList();
            package.LibraryFiles = package.LibraryFiles.Distinct().ToList();
            package.PackageDefinitions = package.PackageDefinitions.Distinct().ToList();
            package.Taxonomy = package.Taxonomy.Distinct().ToList();
            package.Menu = package.Menu.Distinct().ToList();
            package.Collection = package.Collection.Distinct().ToList();

            // The identifier added below reads package.Id after this save, so this call has to
            // come first.
            PackageDal.Save(package);

            var tempPackageDataIdentifier = new PackageDataIdentifier();
            tempPackageDataIdentifier.PackageID = package.Id;
            package.PackageDefinitions.Add(tempPackageDataIdentifier);

            package.PackageDefinitions = package.PackageDefinitions.Distinct().ToList();

            return PackageDal.Save(package);
        }

        /// <summary>
        /// Applies the same deduplication as Add, but saves once and adds no identifier.
        /// </summary>
        public Package Update(Package package)
        {
            package.Content = package.Content.Distinct().ToList();
            package.Folders = package.Folders.Distinct().ToList();
            package.Files = package.Files.Distinct().ToList();
            package.LibraryFiles = package.LibraryFiles.Distinct().ToList();
            package.PackageDefinitions = package.PackageDefinitions.Distinct().ToList();
            package.Taxonomy = package.Taxonomy.Distinct().ToList();
            package.Menu = package.Menu.Distinct().ToList();
            package.Collection = package.Collection.Distinct().ToList();

            return PackageDal.Save(package);
        }

        public Package GetItem(Guid Id)
        {
            return PackageDal.Get(Id);
        }

        public List<Package> GetList(PackageCriteria criteria)
        {
            return PackageDal.GetList(criteria);
        }

        public void Delete(Guid Id)
        {
            PackageDal.Delete(Id);
        }
    }
}
