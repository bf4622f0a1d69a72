namespace Jallavik.Cms.Content
{
    using System;
    using System.Collections.Generic;
    using System.ServiceModel;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Framework;

    /// <summary>
    /// Optional parameter defaults such as languageId = -9999 apply only to callers compiled
    /// against this interface. A WCF operation carries no default value, so every remote caller
    /// must supply the argument.
    /// </summary>
    [ServiceContract(SessionMode = SessionMode.Allowed)]
    [ServiceKnownType(typeof(LibraryData))]
    [ServiceKnownType(typeof(LibraryCriteria))]
    [ServiceKnownType(typeof(LibraryBaseData))]
    [ServiceKnownType(typeof(ContentMetaData))]
    [ServiceKnownType(typeof(TaxonomyBaseData))]
    [ServiceKnownType(typeof(EkEnumeration.CMSContentSubtype))]
    [ServiceKnownType(typeof(LibraryType))]
    public interface ILibraryManager : ICmsObject
    {
        /// <summary>
        /// Adds a new Library.
        /// </summary>
        /// <param name="libraryData">The Library data</param>
        /// <returns>The newly created Library</returns>
        [OperationContract(Action = "Add", Name="Add")]
        LibraryData Add(LibraryData libraryData);

        /// <summary>
        /// Updates the specified Library.
        /// </summary>
        /// <param name="libraryData">The Library data</param>
        /// <returns>The updated Library</returns>
        [OperationContract(Action = "Update", Name="Update")]
        LibraryData Update(LibraryData libraryData);

        /// <summary>
        /// Deletes a specified Library.
        /// </summary>
        /// <param name="id">The ID of the Library</param>
        [OperationContract(Action = "Delete")]
        void Delete(long id);

        /// <summary>
        /// Retrieves a Library.
        /// </summary>
        /// <param name="id">The ID of the Library</param>
        [OperationContract(Action = "GetItem")]
        LibraryData GetItem(long id);

        /// <summary>
        /// Retrieves a list of Libraries
        /// </summary>
        /// <param name="criteria">The criteria for search filtering and paging</param>
        [OperationContract(Action = "GetList")]
        List<LibraryData> GetList(LibraryCriteria criteria);

        /// <summary>
        /// Retrieves a list of Libraries
        /// </summary>
        /// <param name="criteria">The criteria for search filtering and paging</param>
        [OperationContract(Action = "GetListInternal", Name="GetListInternal")]
        List<LibraryData> GetListRef(ref LibraryCriteria criteria);

        /// <summary>
        /// Retrieves a specific library item that relates to the supplied content ID.
        /// </summary>
        /// <param name="contentId">The ID of the content</param>
        /// <returns>A library item</returns> 
        [OperationContract(Action = "GetLibraryItemByContentId", Name = "GetLibraryItemByContentId")]
        LibraryData GetLibraryItemByContentId(long contentId, int languageId = -9999);
    }
}
