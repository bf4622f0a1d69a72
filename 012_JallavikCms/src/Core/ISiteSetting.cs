namespace Jallavik.Cms.Core
{
    using System.Collections.Generic;
    using Jallavik.Cms.Common;

    /// <summary>
    /// This interface defines the properties and methods for a site setting manager
    /// </summary>
    public interface ISiteSetting : ICmsObject
    {
        /// <summary>
        /// Adds an object
        /// </summary>
        /// <param name="messageType">The object to add</param>
        void Add(SiteSettingData messageType);

        /// <summary>
        /// Deletes an object
        /// </summary>
        /// <param name="id">The object ID to delete</param>
        void Delete(long id);

        /// <summary>
        /// Deletes an object
        /// </summary>
        /// <param name="id">The Object ID to delete</param>
        /// <param name="siteId">The Site ID</param>
        void Delete(long id, long siteId);

        /// <summary>
        /// Gets a specific object.
        /// </summary>
        /// <param name="id">The object id to use in the query</param>
        /// <returns>The requested object</returns>
        SiteSettingData GetItem(long id);

        /// <summary>
        /// Gets a specific object for a particular site.
        /// </summary>
        /// <param name="id">The object id to use in the query</param>
        /// <param name="siteId">The site id</param>
        /// <returns>The requested object</returns>
        SiteSettingData GetItem(long id, long siteId);

        /// <summary>
        /// Gets a list of objects
        /// </summary>
        /// <param name="criteria">The set of criteria applicable to the output</param>
        /// <returns>A list of objects</returns>
        List<SiteSettingData> GetList(Criteria<SiteSettingProperty> criteria);

        /// <summary>
        /// Updates an object
        /// </summary>
        /// <param name="messageType">The object to update</param>
        void Update(SiteSettingData messageType);
    }
}
