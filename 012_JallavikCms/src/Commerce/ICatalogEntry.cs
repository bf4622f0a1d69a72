using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Data.SqlTypes;
using System.ServiceModel;
using Jallavik.Cms;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Commerce
{
    #region ICatalogEntry

    /// <summary>
    /// Exposes methods for managing catalog entries within the Jallavik Commerce API.
    /// </summary>
    public interface ICatalogEntry : ICmsObject
    {
        #region Adding Catalog Entry

        /// <summary>
        /// Add catalog entries (without transaction).
        /// </summary>
        /// <param name="entryList">Entries to save</param>
        void AddList(List<EntryData> entryList);

        /// <summary>
        /// Adds a new catalog entry.
        /// </summary>
        /// <param name="entry">The EntryData to save.</param>
        /// <returns>EntryData object of the entry id and version id added.</returns>
        EntryData Add(EntryData entry);

        /// <summary>
        /// Adds the entry and publishes it in one call.
        /// </summary>
        EntryData AddAndPublish(EntryData entry);

        /// <summary>
        /// Adds the entry and checks it in without publishing.
        /// </summary>
        EntryData AddAndCheckIn(EntryData entry);

        /// <summary>
        /// Adds the entry and saves it.
        /// </summary>
        EntryData AddAndSave(EntryData entry);

        #endregion

        #region Updating Catalog Entry

        /// <summary>
        /// Updates catalog entry.
        /// </summary>
        /// <param name="entry">The EntryData to update</param>
        EntryData Update(EntryData entry);

        /// <summary>
        /// Updates the entry and publishes it.
        /// </summary>
        EntryData UpdateAndPublish(EntryData entry);

        /// <summary>
        /// Updates the entry and checks it in.
        /// </summary>
        EntryData UpdateAndCheckIn(EntryData entry);

        /// <summary>
        /// Checkout a specific entry.
        /// </summary>
        /// <param name="entryId">Catalog Entry ID</param>
        void CheckOut(long entryId);

        /// <summary>
        /// Checkout a specific entry and set it's searchable flag
        /// </summary>
        /// <param name="entryId">Catalog Entry ID</param>
        /// <param name="searchable">Searchable flag</param>
        void CheckOut(long entryId, bool searchable);
        
        /// <summary>
        /// Check into an entry.
        /// </summary>
        /// <param name="entryId">ID of catalog entry to Check In</param>
        void CheckIn(long entryId, IDbTransaction transaction);

        /// <summary>
        /// Undo checkout for an entry.
        /// </summary>
        /// <param name="entryId">Catalog Entry ID</param> 
        void UndoCheckOut(long entryId);

        /// <summary>
        /// Restores an entry version to live version.
        /// </summary>
        /// <param name="entryId">Catalog Entry ID</param> 
        /// <param name="versionId">version Id</param> 
        void Restore(long entryId, long versionId);

        /// <summary>
        /// Delete a catalog entry by catalog id.
        /// </summary>
        void Delete(long entryId, IDbTransaction transaction);

        /// <summary>
        /// Delete a catalog entry by catalog id only.
        /// </summary>
        void Delete(long entryId);
        
        #endregion Updating Catalog Entry

        #region MISC

        /// <summary>
        /// Moves a Catalog Entry to different folder.
        /// </summary>
        void Move(long id, long folderId, IDbTransaction transaction);

        /// <summary>
        /// Extended Move; communityOverride and setOriginalFolder pass through to the move as
        /// flags.
        /// </summary>
        void Move(long id, long folderId, IDbTransaction transaction, bool communityOverride, bool setOriginalFolder);

        /// <summary>
        /// Copies Catalog entry to defined folder. Returns new entry id.
        /// </summary>
        long Copy(long id, long folderId, bool publish, IDbTransaction transaction);

        /// <summary>
        /// Publishes within the given transaction so it commits or rolls back with the caller's
        /// other work.
        /// </summary>
        void Publish(EntryData entry, DbTransaction transaction);
        /// <summary>
        /// Publish by id, carrying both the new and old folder ids plus firstLink.
        /// </summary>
        void Publish(long id, long folderId, long oldFolderId, string firstLink, DbTransaction transaction);
        /// <summary>
        /// isDisable true turns inventory handling off for the entry; false turns it back on.
        /// </summary>
        void SetEntryInventorytoDisable(long entryId, bool isDisable);

        #endregion MISC

        #region Reading Catalog Entry

        /// <summary>
        /// Gets the entry in the default language.
        /// </summary>
        EntryData GetItem(long entryId);
        /// <summary>
        /// Gets the entry in a given language.
        /// </summary>
        EntryData GetItem(long entryId, long entryLanguage);
        /// <summary>
        /// Gets an editable copy; checkOut also checks the entry out.
        /// </summary>
        EntryData GetItemEdit(long entryId, long entryLanguage, bool checkOut);
        /// <summary>
        /// Gets a specific stored version of the entry.
        /// </summary>
        EntryData GetItemVersion(long entryId, long entryLanguage, long versionId);

        /// <summary>
        /// Get a list of entry group items for a specific group.
        /// </summary>
        /// <param name="group_id">Group ID</param>
        /// <returns>Returns a set of entries in a group.  Empty list if none found.</returns>
        List<EntryGroupItemData> GetEntryGroupItemList(long group_id);

        /// <summary>
        /// Gets all versions of a specific entry in a language.
        /// </summary>
        /// <param name="entryId">Entry ID</param>
        /// <param name="languageId">Language ID</param>
        /// <returns>Returns all versions of an entry.</returns>
        List<EntryVersionData> GetVersionList(long entryId, int languageId);

        /// <summary>
        /// Retrieve a list of catalog entry objects from the Jallavik.Cms data store with paging
        /// and sorting capabilities.
        /// </summary>
        List<EntryData> GetList(Criteria<EntryProperty> criteria);

		/// <summary>
		/// Lists entries under a taxonomy down to depth levels, filtered by the criteria.
		/// </summary>
		List<EntryData> GetTaxonomyEntryList(long taxonomyId, int depth, Criteria<EntryProperty> criteria);
		/// <summary>
		/// Same as above but across several taxonomies.
		/// </summary>
		List<EntryData> GetTaxonomyEntryList(List<long> taxonomyIdList, Criteria<EntryProperty> criteria); 
		/// <summary>
		/// Lists entries in a collection.
		/// </summary>
		List<EntryData> GetCollectionEntryList(long collectionId, Criteria<EntryProperty> criteria);
		/// <summary>
		/// Filters entries by attribute values through EntryAttributeCriteria.
		/// </summary>
		List<EntryData> GetAttributeEntryList(EntryAttributeCriteria criteria);

        #endregion Reading Catalog Entry

        #region Product Options

        /// <summary>
        /// Creates a product option group and returns it as stored.
        /// </summary>
        OptionGroupData AddOptionGroup(OptionGroupData optionGroup);
        /// <summary>
        /// Saves changes to an option group.
        /// </summary>
        OptionGroupData UpdateOptionGroup(OptionGroupData optionGroup);
        /// <summary>
        /// Removes an option group.
        /// </summary>
        void DeleteOptionGroup(long optionGroupId);
        /// <summary>
        /// Adds or edits the listed options within the group.
        /// </summary>
        void AddEditOptions(long groupId, OptionGroupItemCollection options);
        /// <summary>
        /// Adds a single option.
        /// </summary>
        OptionGroupItemData AddOption(OptionGroupItemData optionItem);
        /// <summary>
        /// Updates a single option.
        /// </summary>
        OptionGroupItemData UpdateOption(OptionGroupItemData optionItem);
        /// <summary>
        /// Removes a single option.
        /// </summary>
        void DeleteOption(long optionId);

        #endregion Product Options

        /// <summary>
        /// Reads the entry status inside the caller's transaction.
        /// </summary>
        EntryStatusData GetEntryStatus(long entryId, IDbTransaction transaction);
        /// <summary>
        /// Submits the entry for search indexing.
        /// </summary>
        void IndexEntry(long entryId, IDbTransaction transaction);
        /// <summary>
        /// Returns one page of catalogs.
        /// </summary>
        List<CatalogData> GetCatalogList(int pageIndex, int pageSize);
		/// <summary>
		/// Removes the subscription data for the entry in the given language.
		/// </summary>
		void DeleteSubscription(long entryId, long entryLanguage, IDbTransaction transaction);
        /// <summary>
        /// Returns true when inventory management is turned off for the entry.
        /// </summary>
        bool IsInventoryManagementDisabled(long entryId);
        /// <summary>
        /// Checks archived state inside the caller's transaction.
        /// </summary>
        bool IsEntryArchived(long entryId, System.Data.IDbTransaction transaction);
    }

    #endregion // ICatalogEntry

    #region ICatalogEntryManager

    /// <summary>
    /// Service contract exposing catalog entries; criteria types are known types so they serialize
    /// over WCF.
    /// </summary>
    [ServiceContract(SessionMode = SessionMode.Allowed)]
    [ServiceKnownType(typeof(EntryData))]
    [ServiceKnownType(typeof(CatalogEntryCriteria))]
    [ServiceKnownType(typeof(EntryAttributeCriteria))]
    [ServiceKnownType(typeof(List<long>))]
    [ServiceKnownType(typeof(List<string>))]
    public interface ICatalogEntryManager : ICmsObject
    {

        #region Add
        /// <summary>
        /// Adds a catalog entry.
        /// </summary>
        [OperationContract(Action = "Add")]
        EntryData Add(EntryData entryData);
        #endregion

        #region Update
        /// <summary>
        /// Updates a catalog entry.
        /// </summary>
        [OperationContract(Action = "Update")]
        EntryData Update(EntryData entryData);
        #endregion

        #region Delete
        /// <summary>
        /// Deletes a catalog entry.
        /// </summary>
        [OperationContract(Action = "Delete")]
        void Delete(long entryId);
        #endregion

        #region GetItem
        /// <summary>
        /// Gets a catalog entry by id.
        /// </summary>
        [OperationContract(Action = "GetItem")]
        EntryData GetItem(long entryId);
        #endregion

        #region GetList
        /// <summary>
        /// Lists entries by CatalogEntryCriteria.
        /// </summary>
        [OperationContract(Action = "GetList")]
        List<EntryData> GetList(CatalogEntryCriteria criteria);

        /// <summary>
        /// Checks the entry in.
        /// </summary>
        [OperationContract(Action = "CheckIn")]
        void CheckIn(long entryId);

        /// <summary>
        /// Checks the entry out; note the action is spelled Checkout.
        /// </summary>
        [OperationContract(Action = "Checkout")]
        void CheckOut(long entryId);

        /// <summary>
        /// Cancels an edit of the entry.
        /// </summary>
        [OperationContract(Action = "Cancel")]
        void Cancel(long entryId);

        /// <summary>
        /// Submits the entry.
        /// </summary>
        [OperationContract(Action = "Submit")]
        void Submit(long entryId);

        /// <summary>
        /// Restores the given version as the live one.
        /// </summary>
        [OperationContract(Action = "Restore")]
        void Restore(long entryId, long versionId);

        /// <summary>
        /// Turns inventory management off for the entry.
        /// </summary>
        [OperationContract(Action = "DisableInventory")]
        void DisableInventory(long entryId);

        /// <summary>
        /// The action string is spelled EnbleInventory; clients bind to that exact text.
        /// </summary>
        [OperationContract(Action = "EnbleInventory")]
        void EnableInventory(long entryId);

    #endregion

   /// <summary>
   /// Shares the GetList name with another operation, so a distinct WCF Name is required.
   /// </summary>
   [OperationContract(Action = "GetEntryAttributeCriteriaList", Name = "GetEntryAttributeCriteriaList")]
   List<EntryData> GetList(EntryAttributeCriteria criteria);

    }

    #endregion // ICatalogEntryManager
}
