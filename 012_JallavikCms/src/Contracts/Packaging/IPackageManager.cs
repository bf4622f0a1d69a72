namespace Jallavik.Cms.Contracts.Packaging
{
    using System;
    using System.Collections.Generic;

    /// <summary>
    /// This interface defines the properties and methods that a manager class for a package is required to implement
    /// </summary>
    public interface IPackageManager : ICmsObject
    {
        /// <summary>
        /// Adds an object to storage.
        /// </summary>
        /// <param name="package">The object to add</param>
        /// <returns>The created object</returns>
        Package Add(Package package);

        /// <summary>
        /// Updates an object in storage.
        /// </summary>
        /// <param name="package">A package to update</param>
        /// <returns>The updated object</returns>
        Package Update(Package package);

        /// <summary>
        /// Deletes an object.
        /// </summary>
        /// <param name="Id">The object id to delete.</param>
        void Delete(Guid Id);

        /// <summary>
        /// Gets a singular object.
        /// </summary>
        /// <param name="Id">The object to Id use in the query.</param>
        /// <returns>The requested object.</returns>
        Package GetItem(Guid Id);

        /// <summary>
        /// Gets a list of packages
        /// </summary>
        /// <param name="criteria">The set of criteria applicable to the output</param>
        /// <returns>A collection of object representing the results of the query</returns>
        List<Package> GetList(PackageCriteria criteria);
    }
}
