using System.Collections.Generic;
using Jallavik.Cms.Common;

namespace Jallavik.Cms {

    /// <summary>
    /// Defines the CRUDL requirements of all CMS API classes.
    /// </summary>
    /// <typeparam name="T">A Data Object that the CMS API needs to act upon.</typeparam>
    /// <typeparam name="U">An Enum used to introspect on the Data Object during Criteria operations.</typeparam>
    public interface IBaseCMSAPI<T, U>
    {
        /// <summary>
        /// Adds the specific type.
        /// </summary>
        /// <param name="data">The Data Object supporting this CMS API.</param>
        /// <seealso cref="CmsBaseData"/>
        void Add(T data);

        /// <summary>
        /// Deletes the Data Object with the id specified.
        /// </summary>
        /// <param name="id">Desired Id</param>
        void Delete(long id);

        /// <summary>
        /// Gets a Data Object with the Id specified.
        /// </summary>
        /// <param name="id">Id of the Data Object</param>
        /// <returns>A specific Data Object</returns>
        T GetItem(long id);

        /// <summary>
        /// Returns a List of Data Objects based on the search criteria.
        /// </summary>
        /// <param name="criteria">Holds well defined criteria used for filtering, sorting, and paging.</param>
        /// <seealso cref="Criteria{T}"/>
        /// <returns>A list of Data Objects based on the criteria provided.</returns>
        List<T> GetList(Criteria<U> criteria);


        /// <summary>
        /// Updates a specific Data Object.
        /// </summary>
        /// <param name="data">Data Object to update.</param>
        void Update(T data);
    }
}
