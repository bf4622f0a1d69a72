using System;
using System.Collections.Generic;
using Microsoft.VisualBasic;
using System.ServiceModel;

namespace Jallavik.Cms.Organization
{
    using Common;

    /// <summary>
    /// Inetrface for the Folder Business Logic Layer.
    /// </summary>
    [ServiceContract(SessionMode = SessionMode.Allowed)]
    [ServiceKnownType(typeof(FolderData))]
    [ServiceKnownType(typeof(FolderCriteria))]
    [ServiceKnownType(typeof(FolderProperty))]
    [ServiceKnownType(typeof(Collection))]
    [ServiceKnownType(typeof(EkEnumeration.FolderType))]
    public interface IFolderManager : ICmsObject
    {
        #region CURD operation

        /// <summary>
        /// This method adds a new folder
        /// </summary>
        /// <param name="folderData">Instance of FolderData containing Folder data.  This type MUST have an Id of 0, indicating it is a new instance</param>
        /// <returns>An FolderData that represents the Folders that was added including the Id</returns>
        [OperationContract(Action = "Add")]
        FolderData Add(FolderData folderData);

        /// <summary>
        /// This method updates a folder.
        /// </summary>
        /// <param name="folderData">The FolderData.</param>
        [OperationContract(Action ="Update")]
        FolderData Update(FolderData folderData);

        /// <summary>
        /// This method deletes an folder from the system
        /// </summary>
        /// <param name="folderId">The Id of a FolderData object that needs to be delete.</param>
        [OperationContract(Action = "Delete")]
        void Delete(long folderId);

        /// <summary>
        /// This method retrieves an folder from the database
        /// </summary>
        /// <param name="folderId">The Id of the folder to Get</param>
        /// <param name="returnChildProperties">Return Properties of Child Objects; If Property's value is only an id then evaluate ids and return the respective objects.</param>
        /// <returns>An FolderData object that represents the Folders to find</returns>
        [OperationContract(Action = "GetItem")]
        FolderData GetItem(long folderId, bool returnChildProperties = false);

        /// <summary>
        /// This method retrieves the Folder tree from the database
        /// </summary>
        /// <param name="folderId">The Id of the folder to Get the children of (recursive )</param>
        /// <returns>An FolderData object that represents the folder sent in, with all the children under it</returns>
        [OperationContract(Action = "GetTreeByFolderId" , Name="GetTreeByFolderId")]
        FolderData GetTree(long folderId);
        #endregion

        #region Retrieve (GetList) FolderData Objects
        /// <summary>
        /// Get the folder list.
        /// </summary>
        /// <param name="criteria">Folder Criteria object determining the filter and sort of the objects to return</param>
        /// <returns>Returns a list of data for the criteria specified - paging information is handled by the Criteria object</returns>
        [OperationContract(Action = "GetList")]
        List<FolderData> GetList(Criteria<FolderProperty> criteria);

        /// <summary>
        /// This method returns the Folder where the Id matches the given folderId.
        /// </summary>
        /// <param name="criteria">Items to return</param>
        /// <returns>A list of folders matched the criteria</returns>
        [OperationContract(Action = "GetListInternal" , Name="GetListInternal")]
        List<FolderData> GetListRef(ref Criteria<FolderProperty> criteria);

        #endregion

        #region Folder <-> Metadata
        /// <summary>
        /// Sets Metdata Type assignments to a folder.  Replaces any existing metadata assignments on the folder.
        /// </summary>
        [OperationContract(Action = "AssignMetadata", Name="AssignMetadata")]
        void AssignMetadata(long folderId, long metadataTypeId, bool isRequired);

        /// <summary>
        /// Sets Metdata Type assignments to a folder.  Replaces any existing metadata assignments on the folder.
        /// </summary>
        [OperationContract(Action = "AssignMetadataIdList", Name="AssignMetadataIdList")]
        void AssignMetadata(long folderId, List<long> metadataTypeIds, bool isRequired);

        /// <summary>
        /// Unassigns a Metadata Type from a folder without affecting the assignment of the Metadata Type to any other folders.  Any becomes orphaned.
        /// </summary>
        [OperationContract(Action = "UnassignMetadata")]
        void UnassignMetadata(long folderId, long metadataTypeId);
        #endregion
		
        #region Folder <-> Taxonomy

        /// <summary>
        /// Allows taxonomy visibility on folder.
        /// </summary>
        [OperationContract(Action = "AllowTaxonomy")]
        void AllowTaxonomy(long folderId, List<long> taxonomyIdList);

        /// <summary>
        /// Returns list of assigned taxnomy (categories) on a folder
        /// </summary>
        /// <param name="folderId">Folder Id</param>
        [OperationContract(Action = "GetAssignedTaxonomy")]
        List<TaxonomyBaseData> GetAssignedTaxonomy(long folderId);

        /// <summary>
        /// Returns list of assigned folders based on a taxonomy
        /// </summary>
        /// <param name="taxonomyId">Taxonomy Id</param>
        [OperationContract(Action = "GetAssignedFolders")]
        List<FolderData> GetAssignedFolders(long taxonomyId);

        /// <summary>
        /// Removes taxonomy visibility on folder
        /// </summary>
        [OperationContract(Action = "UnallowTaxonomy")]
        void UnallowTaxonomy(long folderId, long taxonomyId);

        /// <summary>
        /// Shows root node of taxonomy in tree.
        /// </summary>
        [OperationContract(Action = "EnableTaxonomy")]
        void EnableTaxonomy(long folderId, List<long> taxonomyIdList);

        /// <summary>
        /// Hides root node of taxonomy in tree.
        /// </summary>
        [OperationContract(Action = "DisableTaxonomy")]
        void DisableTaxonomy(long folderId, long taxonomyId);

        /// <summary>
        /// Assigns taxonomy to folder
        /// </summary>
        [OperationContract(Action = "LinkTaxonomy")]
        void LinkTaxonomy(long folderId, long taxonomyId);

        /// <summary>
        /// Unassigns taxonomy to folder
        /// </summary>
        [OperationContract(Action = "UnlinkTaxonomy")]
        void UnlinkTaxonomy(long folderId, long taxonomyId);
        #endregion
		
        #region Folder <-> Template

        /// <summary>
        /// Remove the assigned status and template associations from a given folder
        /// </summary>
        /// <param name="folderId">The folder to remove associations For</param>
        /// <param name="TemplateId">The template to unassign from the Folder</param>
        [OperationContract(Action = "UnAssignTemplate")]
        void UnAssignTemplate(long folderId, long TemplateId);
		
        #endregion

        #region Purge

        /// <summary>
        /// Physically removes all content in folder before a given date.
        /// </summary>
        /// <param name="folderId">Id of folder to be purged.</param>
        /// <param name="purgeDate">Date used to determine deletion.</param>
        /// <param name="isRecursive"> True to purge subfolder and all items in the entire tree. False to leave subfolders alone.</param>
        /// <param name="includePublished">True to delete everything. False to leave published content alone. Does not apply to library.</param>
        [OperationContract(Action = "Purge", Name = "Purge")]
        void Purge(long folderId, DateTime purgeDate, bool isRecursive = false, bool includePublished = false);

        #endregion

        #region Folder Management

        /// <summary>
        /// Moves a given folder from a specified source to a new destination
        /// </summary>
        /// <param name="sourceFolderId">The source folder id</param>
        /// <param name="destinationFolderId">The destination folder id</param>
        /// <param name="breakInheritance">Break inheritance of Taxonomy, Metadata, and Custom Data between the source and destination
        /// because on or both are not authorized to do so.</param>
        [OperationContract(Action = "MoveFolder")]
        void MoveFolder(long sourceFolderId, long destinationFolderId, bool breakInheritance = false);

        /// <summary>
        /// Copies a given folder from a specified source to a new destination
        /// </summary>
        /// <param name="sourceFolderId">The source folder id</param>
        /// <param name="destinationFolderId">The destination folder id</param>
        /// <param name="breakInheritance">Break inheritance of Taxonomy, Metadata, and Custom Data between the source and destination
        /// because on or both are not authorized to do so.</param>
        /// <param name="copyItems">Set to true to copy items from one location to another.</param>
        [OperationContract(Action = "CopyFolder")]
        void CopyFolder(long sourceFolderId, long destinationFolderId, bool breakInheritance = false, bool copyItems = false);

        #endregion

        #region Folder Metadata
        /// <summary>
        /// Gets a list of assigned system extended properties on a folder
        /// </summary>
        /// <param name="folderId">Folder Id</param>
        [OperationContract(Action = "GetAssignedMetadata")]
        List<ContentMetaData> GetAssignedMetadata(long folderId);
        #endregion

        #region Folder Community/Workarea
        /// <summary>
        /// Reports whether the folder with this id is a community folder, as opposed to a workarea
        /// folder.
        /// </summary>
        [OperationContract(Action = "IsCommunityFolder")]
        bool IsCommunityFolder(long folderId);
        #endregion

        /// <summary>
        /// This method retrieves a list of folders in a path.
        /// </summary>
        /// <param name="folderId">The Id of the last folder in the path to Get</param>
        /// <returns>A list of sitemap folder objects</returns>
        [OperationContract(Action = "GetSitemapPath", Name = "GetSitemapPath")]
        List<Jallavik.Cms.Common.SitemapPath> GetSitemapPath(long folderId);
    }
}
