namespace Jallavik.Cms.Core.CustomProperty
{
    using Jallavik.Cms.Common;
    using Microsoft.VisualBasic;
    using System.Collections.Generic;
    using System.ServiceModel;

    /// <summary>
    /// This interface defines the properties and methods that a custom property manager is reqired to implement
    /// </summary>
    [ServiceContract]
    [ServiceKnownType(typeof(CustomPropertyData))]
    [ServiceKnownType(typeof(CustomPropertyItemData))]
    [ServiceKnownType(typeof(EkEnumeration.CustomPropertyStyleType))]
    [ServiceKnownType(typeof(EkEnumeration.CustomPropertyObjectType))]
    [ServiceKnownType(typeof(LanguageData))]
    [ServiceKnownType(typeof(Collection))]
    public interface ICustomProperty : ICmsObject
    {
        /// <summary>
        /// Gets an object for the specified language.
        /// </summary>
        /// <param name="propertyId">The object ID to use in the query</param>
        /// <param name="languageId">The language ID</param>
        /// <returns>The requested object</returns>
        [OperationContract(Action = "GetItem", Name = "GetItem")]
        CustomPropertyData GetItem(long propertyId, int languageId);

        /// <summary>
        /// Gets an object of the specified object type for the specified language.
        /// </summary>
        /// <param name="propertyName">The name of the custom property to search in the query</param>
        /// <param name="languageId">The language ID</param>        
        /// <param name="cmsObjectType">The object type</param>
        /// <returns>The requested object</returns>
        [OperationContract(Action = "GetItem2", Name = "GetItem2")]
        CustomPropertyData GetItem(string propertyName, int languageId, EkEnumeration.CustomPropertyObjectType cmsObjectType);

        /// <summary>
        /// Gets a list of objects
        /// </summary>
        /// <param name="languageId">The language ID</param>
        /// <param name="paging">A PagingInfo object returned</param>
        /// <returns>The requested objects</returns>
        [OperationContract(Action = "GetList", Name = "GetList")]
        List<CustomPropertyData> GetList(int languageId, PagingInfo paging);

        /// <summary>
        /// Gets a list of objects
        /// </summary>
        /// <param name="cmsObjectType">The object type</param>        
        /// <param name="languageId">The language ID</param>
        /// <param name="paging">A PagingInfo object returned</param>
        /// <returns>The requested objects</returns>
        [OperationContract(Action = "GetList2", Name = "GetList2")]
        List<CustomPropertyData> GetList(EkEnumeration.CustomPropertyObjectType cmsObjectType, int languageId, PagingInfo paging);

        /// <summary>
        /// Adds an object
        /// </summary>
        /// <param name="data">The object to add</param>
        /// <returns>The new object</returns>
        [OperationContract(Action = "Add")]
        CustomPropertyData Add(CustomPropertyData data);

        /// <summary>
        /// Updates an object
        /// </summary>
        /// <param name="data">The object to update</param>
        /// <returns>The updated object</returns>
        [OperationContract(Action = "Update")]
        CustomPropertyData Update(CustomPropertyData data);

        /// <summary>
        /// Deletes an object.
        /// </summary>
        /// <param name="propertyId">The custom property ID</param>
        /// <param name="languageId">The language ID</param>
        [OperationContract(Action = "Delete")]
        void Delete(long propertyId, int languageId);

        /// <summary>
        /// Gets a list of data types
        /// </summary>
        /// <returns>A collection of objects</returns>
        [OperationContract(Action = "GetDataTypeList")]
        List<EkEnumeration.CustomPropertyItemDataType> GetDataTypeList();

        /// <summary>
        /// Gets a list of object types
        /// </summary>
        /// <returns>A collection of objects</returns>
        [OperationContract(Action="GetObjectTypeList2", Name="GetObjectTypeList2")]
        List<EkEnumeration.CustomPropertyObjectType> GetObjectTypeList();

        /// <summary>
        /// Gets the languages the custom property is translated into
        /// </summary>
        /// <param name="propertyId">The custom property ID</param>
        /// <returns>A list of languages</returns>
        [OperationContract(Action="GetListTranslated")]
        List<LanguageData> GetListTranslated(long propertyId);

        /// <summary>
        /// Gets the languages the custom property is not translated into
        /// </summary>
        /// <param name="propertyId">The custom property ID</param>
        /// <returns>A list of languages</returns>
        [OperationContract(Action="GetListNonTranslated2", Name="GetListNonTranslated2")]
        List<LanguageData> GetListNonTranslated(long propertyId);        
    }
}
