namespace Jallavik.Cms.Content.Targeting
{
    using Common;
    using System.Collections.Generic;

    /// <summary>
    /// Business logic layer for managing facebook categories
    /// </summary>
    public interface IFacebookCategory : ICmsObject
    {
        /// <summary>
        /// Create new facebook category to list for use as filters for quicklinks
        /// </summary>
        /// <param name="facebookCategoryData">User facing model for facebook category</param>
        /// <returns>Returns the newly created facebook category with the associated id</returns>
        FacebookCategoryData Add(FacebookCategoryData facebookCategoryData);

        /// <summary>
        /// Update an existing facebook category based on the id
        /// </summary>
        /// <param name="facebookCategoryData">User facing model for facebook category</param>
        /// <returns>Returns the updated facebook category with the associated id</returns>
        FacebookCategoryData Update(FacebookCategoryData facebookCategoryData);

        /// <summary>
        /// Delete an existing facebook category based on the id
        /// </summary>
        /// <param name="id">Facebook Category Id</param>
        void Delete(long id);

        /// <summary>
        /// Get an existing facebook category based on the id
        /// </summary>
        /// <param name="id">Facebook Category Id</param>
        /// <returns>Returns the requested category as a user facing model</returns>
        FacebookCategoryData GetItem(long id);

        /// <summary>
        /// Retrieve a list of facebook categories based on the filter provided
        /// </summary>
        /// <param name="criteria">Criteria to filter query</param>
        /// <returns>Returns a list of facebook category user facing models</returns>
        List<FacebookCategoryData> GetList(Criteria<FacebookCategoryProperty> criteria);
    }
}
