namespace Jallavik.Cms.Core.CustomProperty
{
    using Common;
    using System.Collections.Generic;
    using System.ServiceModel;
    
    /// <summary>
    /// This interface defines the properties and methods that a custom property binding manager is reqired to implement
    /// </summary>
    [ServiceContract]
    public interface ICustomPropertyObject : ICmsObject
    {
        /// <summary>
        /// Gets an object
        /// </summary>
        /// <param name="objectId">The CMS object ID</param>
        /// <param name="languageId">The language ID</param>
        /// <param name="cmsObjectType">The content type</param>
        /// <param name="propertyId">The custom property id</param>
        /// <returns>The requested object</returns>
        [OperationContract(Action = "GetItem")]
        CustomPropertyObjectData GetItem(long objectId, int languageId, EkEnumeration.CustomPropertyObjectType cmsObjectType, long propertyId);

        /// <summary>
        /// Gets a list of objects
        /// </summary>
        /// <param name="objectId">The CMS object ID</param>
        /// <param name="languageId">The language ID</param>
        /// <param name="cmsObjectType">The content type</param>
        /// <param name="paging">A PagingInfo object returned</param>
        /// <returns>The requested list of objects</returns>
        [OperationContract(Action = "GetList")]
        List<CustomPropertyObjectData> GetList(long objectId, int languageId, EkEnumeration.CustomPropertyObjectType cmsObjectType, PagingInfo paging);
        
        /// <summary>
        /// Adds an object
        /// </summary>
        /// <param name="data">The object to add</param>
        /// <returns>The new object</returns>
        [OperationContract(Action = "Add")]
        CustomPropertyObjectData Add(CustomPropertyObjectData data);

        /// <summary>
        /// Updates an object
        /// </summary>
        /// <param name="data">The object to update</param>
        /// <returns>The updated object</returns>
        [OperationContract(Action = "Update")]
        CustomPropertyObjectData Update(CustomPropertyObjectData data);

        /// <summary>
        /// Deletes an object
        /// </summary>
        /// <param name="objectId">The CMS object ID</param>
        /// <param name="languageId">The language ID</param>
        /// <param name="cmsObjectType">The content type</param>
        /// <param name="propertyId">The custom property id</param>
        [OperationContract(Action = "Delete")]
        void Delete(long objectId, int languageId, EkEnumeration.CustomPropertyObjectType cmsObjectType, long propertyId);

    }
}
