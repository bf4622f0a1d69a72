using System.Collections.Generic;
using Jallavik.Cms;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Marketing
{
    /// <summary>
    /// Custom field definitions that subscribers can hold values for; Add returns the new id.
    /// </summary>
    public interface ICustomField : ICmsObject
    {
        /// <summary>
        /// Adds new Custom Field
        /// </summary>
        /// <param name="customfieldData">New Custom Field information</param>
        long Add(CustomFieldData customfieldData);

        /// <summary>
        /// Updates a Custom Field
        /// </summary>
        /// <param name="customfieldData">Custom Field information</param>
        void Update(CustomFieldData customfieldData);

        /// <summary>
        /// Deletes a Custom Field
        /// </summary>
        /// <param name="id">Custom Field Id</param>
        void Delete(long id);

        /// <summary>
        /// Gets a Custom Field
        /// </summary>
        /// <param name="id">Custom Field Id</param>
        /// <returns>Custom Field information</returns>
        CustomFieldData GetItem(long id);
        /// <summary>
        /// Gets List of Custom Field
        /// </summary>
        /// <param name="criteria">Criteria  specifying the search, filter and sorting.</param>
        /// <returns>List of Custom Field</returns>
        List<CustomFieldData> GetList(Criteria<CustomFieldProperty> criteria);
    } 
}
