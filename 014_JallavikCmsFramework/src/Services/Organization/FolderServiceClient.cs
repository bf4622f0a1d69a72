namespace Jallavik.Cms.Framework.Services.Organization
{
    using System;
    using System.Collections.Generic;

    using Jallavik.Cms.Common;
    using Jallavik.Cms.Interfaces.Context;
    using Jallavik.Cms.Organization;

    using Microsoft.Practices.Unity;

    /// <summary>
    /// Contains proxy wrappers that provide a method for each web method that is callable on the FolderService web service.
    /// When the web service is made available as a client WCF web service these wrappers are not needed.
    /// </summary>
    public class FolderServiceClient : ServiceClient<IFolderManager>, IFolderManager, ICmsObject
    {
        /// <summary>
        /// Initializes a new instance of the FolderServiceClient class.
        /// </summary>
        [InjectionConstructor]
        public FolderServiceClient() : base("FolderService.svc")
        {
        }

        /// <summary>
        /// Initializes a new instance of the FolderServiceClient class.
        /// </summary>
        /// <param name="authenticationToken">The authentication token to use during Api calls.</param>
        public FolderServiceClient(string authenticationToken) : base("FolderService.svc", authenticationToken)
        {
        }

        /// <summary>
        /// Adds the specified taxonomy to the allowed folder list
        /// </summary>
        /// <param name="folderId">The id of the folder</param>
        /// <param name="taxonomyIdList">The list of taxonomy ids to allow</param>
        public void AllowTaxonomy(long folderId, List<long> taxonomyIdList)
        {
            // Each proxy call opens the service, makes one remote call and closes it in finally.
            // Nothing is kept open between calls on the same instance.
            try
            {
                this.ServiceInstance.AllowTaxonomy(folderId, taxonomyIdList);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Returns folders on the tree path with title and path attributes for the specified folder Id.
        /// </summary>
        /// <param name="folderId">The Id of the folder to get the sitemap for</param>
        /// <returns>The Sitemap</returns>
        public List<SitemapPath> GetSitemapPath(long folderId)
        {
            try
            {
                return this.ServiceInstance.GetSitemapPath(folderId);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Enables the taxonomy on a folder
        /// </summary>
        /// <param name="folderId">The unique id of the folder</param>
        /// <param name="taxonomyIdList">The list of taxonomy ids</param>
        public void EnableTaxonomy(long folderId, List<long> taxonomyIdList)
        {
            try
            {
                this.ServiceInstance.EnableTaxonomy(folderId, taxonomyIdList);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Disables taxonomy on the selected folder
        /// </summary>
        /// <param name="folderId">The unique id of the folder</param>
        /// <param name="taxonomyId">The unique id of the taxonomy.</param>
        public void DisableTaxonomy(long folderId, long taxonomyId)
        {
            try
            {
                this.ServiceInstance.DisableTaxonomy(folderId, taxonomyId);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Returns a list of Taxonomies that have been assigned to a particular folder
        /// </summary>
        /// <param name="folderId">The unique id of the folder</param>
        /// <returns>A list of assigned taxonomies</returns>
        public List<TaxonomyBaseData> GetAssignedTaxonomy(long folderId)
        {
            try
            {
                return this.ServiceInstance.GetAssignedTaxonomy(folderId);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Unallows a taxonomy to the selected folder
        /// </summary>
        /// <param name="folderId">The unique id of the folder</param>
        /// <param name="taxonomyId">The unique id of the taxonomy</param>
        public void UnallowTaxonomy(long folderId, long taxonomyId)
        {
            try
            {
                this.ServiceInstance.UnallowTaxonomy(folderId, taxonomyId);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Sets a taxonomy to have all folders in the heirarchy linked to a taxonomy
        /// </summary>
        /// <param name="folderId">The unique id of the folder</param>
        /// <param name="taxonomyId">The unique id of the taxonomy</param>
        public void LinkTaxonomy(long folderId, long taxonomyId)
        {
            try
            {
                this.ServiceInstance.LinkTaxonomy(folderId, taxonomyId);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Unlinks all folders in a hierarchy linked to a taxonomy.
        /// </summary>
        /// <param name="folderId">The unique id of the folder</param>
        /// <param name="taxonomyId">The unique id of the taxonomy</param>
        public void UnlinkTaxonomy(long folderId, long taxonomyId)
        {
            try
            {
                this.ServiceInstance.UnlinkTaxonomy(folderId, taxonomyId);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Unassign a template from the Folder,
        /// Current Folder CSS and templates will be applied to direct child folders and content.
        /// </summary>
        /// <param name="folderId">The unique folder id</param>
        /// <param name="templateId">The unique template id</param>
        public void UnAssignTemplate(long folderId, long templateId)
        {
            try
            {
                this.ServiceInstance.UnAssignTemplate(folderId, templateId);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Adds the specified folderData.
        /// </summary>
        /// <param name="folderData">The folderData.</param>
        /// <returns>A FolderData Object</returns>
        public FolderData Add(FolderData folderData)
        {
            try
            {
                // The returned FolderData comes from the service. Only its Id is copied onto the
                // caller's folderData, so other values the server assigned exist only on the
                // return value.
                var added = this.ServiceInstance.Add(folderData);
                folderData.Id = added.Id;
                return added;
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Updates the specified folderData.
        /// </summary>
        /// <param name="folderData">The folderData.</param>
        /// <returns>A Folder Data Object</returns>
        public FolderData Update(FolderData folderData)
        {
            try
            {
                return this.ServiceInstance.Update(folderData);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Deletes Folder with the specified Id.
        /// </summary>
        /// <param name="folderId">The id for the Folder to be deleted</param>
        public void Delete(long folderId)
        {
            try
            {
                this.ServiceInstance.Delete(folderId);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Gets a specified folder.
        /// </summary>
        /// <param name="folderId">The unique id for the folder to be returned.</param>
        /// <param name="returnChildProperties">Flag to determine if child properties of a folder are populated.</param>
        /// <returns>The complete FolderData object of the specified folder</returns>
        public FolderData GetItem(long folderId, bool returnChildProperties = false)
        {
            // returnChildProperties is passed to the service as given. Its default of false
            // applies only to callers that omit it.
            try
            {
                return this.ServiceInstance.GetItem(folderId, returnChildProperties);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Gets a folder and all of its descendants.
        /// </summary>
        /// <param name="folderId">Id of the root folder in the tree</param>
        /// <returns>Returns a folder entity containing its children</returns>
        public FolderData GetTree(long folderId)
        {
            try
            {
                return this.ServiceInstance.GetTree(folderId);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Gets a list of folders based on specified criteria.
        /// </summary>
        /// <param name="criteria">The criteria used to get the list of folders</param>
        /// <returns>The list of folders.</returns>
        public List<FolderData> GetList(FolderCriteria criteria)
        {
            try
            {
                // The FolderCriteria is widened to Criteria<FolderProperty> because the service's
                // ref parameter has that type. The ref call may hand back a different instance,
                // which is why the total is copied back from tempCriteria.
                Criteria<FolderProperty> tempCriteria = criteria;
                var list = this.ServiceInstance.GetListRef(ref tempCriteria);
                // The caller pages with this value, so it must be copied back from the returned
                // criteria before the method returns.
                criteria.PagingInfo.TotalRecords = tempCriteria.PagingInfo.TotalRecords;
                return list;
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Gets a list of folders based on specified criteria.
        /// </summary>
        /// <param name="criteria">The criteria used to get the list of folders</param>
        /// <returns>The list of folders.</returns>
        List<FolderData> IFolderManager.GetListRef(ref Criteria<FolderProperty> criteria)
        {
            // The "as" cast gives null when criteria is a Criteria<FolderProperty> but not a
            // FolderCriteria. Such criteria are passed straight to the service call instead.
            var folderCriteria = criteria as FolderCriteria;
            if (folderCriteria != null)
            {
                return this.GetList(folderCriteria);
            }

            try
            {
                return this.ServiceInstance.GetListRef(ref criteria);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Gets a list of folders based on specified criteria.
        /// </summary>
        /// <param name="criteria">The criteria used to get the list of folders</param>
        /// <returns>The list of folders.</returns>
        List<FolderData> IFolderManager.GetList(Criteria<FolderProperty> criteria)
        {
            // This is the same conversion as the ref overload. The non-ref interface method ends
            // up on the ref service call through the ref overload.
            return ((IFolderManager)this).GetListRef(ref criteria);
        }

        /// <summary>
        /// Verify if folder is a Community Folder
        /// </summary>
        /// <param name="folderId">Folder Id</param>
        /// <returns>True if the folder is a community folder</returns>
        public bool IsCommunityFolder(long folderId)
        {
            try
            {
                return this.ServiceInstance.IsCommunityFolder(folderId);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Assign Metadata to folder
        /// </summary>
        /// <param name="folderId">The unique folder id</param>
        /// <param name="metadataTypeId">The unique metadataTypeId</param>
        /// <param name="isRequired">True - if the metadata assignment is required for content services</param>
        public void AssignMetadata(long folderId, long metadataTypeId, bool isRequired)
        {
            try
            {
                this.ServiceInstance.AssignMetadata(folderId, metadataTypeId, isRequired);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Assigns multiple metadata to a folder and propagates those changes to all descendants.
        /// </summary>
        /// <param name="folderId">The ID of the folder to assign the metadata to.</param>
        /// <param name="metadataTypeIds">A list of all metadata Ids to assign to the folder.</param>
        /// <param name="isRequired">Whether the metadata must have a value in order for the content to be saved.</param>
        public void AssignMetadata(long folderId, List<long> metadataTypeIds, bool isRequired)
        {
            // This overload sends the whole list of metadata type ids in one remote call, with the
            // same isRequired flag for every id.
            try
            {
                this.ServiceInstance.AssignMetadata(folderId, metadataTypeIds, isRequired);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Unassign Metadata from folder
        /// </summary>
        /// <param name="folderId">The unique folder id</param>
        /// <param name="metadataTypeId">The unique metadataTypeId</param>
        public void UnassignMetadata(long folderId, long metadataTypeId)
        {
            try
            {
                this.ServiceInstance.UnassignMetadata(folderId, metadataTypeId);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Retrieves the select a folder to see a list of the assigned metadata at this level of the hierarchy
        /// </summary>
        /// <param name="folderId">The unique folder id</param>
        /// <returns>A list of assigned metadata</returns>
        public List<ContentMetaData> GetAssignedMetadata(long folderId)
        {
            try
            {
                return this.ServiceInstance.GetAssignedMetadata(folderId);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Gets a taxonomy assigned content folders 
        /// </summary>
        /// <param name="taxonomyId">The unique id of the taxonomy</param>
        /// <returns>A list of assigned folders</returns>
        public List<FolderData> GetAssignedFolders(long taxonomyId)
        {
            try
            {
                return this.ServiceInstance.GetAssignedFolders(taxonomyId);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// The Purge method is called when a user (typically a webmaster or administrator) wants to permanently remove deleted content and blog posts from the system. 
        /// This will remove data that records the content and blog post IDs, titles, and deleted date from the system. The purge method will delete content and blog posts deleted one day ago, one week ago, two weeks ago, and one month ago. 
        /// If the user chooses to include unpublished content, any content that was checked out but not published will also be deleted and purged from the system.
        /// </summary>
        /// <param name="folderId">Id of the folder.</param>
        /// <param name="purgeDate">Used to determine how long items have been deleted</param>
        /// <param name="isRecursive">Determines whether this folder's descendants will be deleted too, if necessary.</param>
        /// <param name="includePublished">Used to purge only archived items, or both active and archived items.</param>
        public void Purge(long folderId, DateTime purgeDate, bool isRecursive = false, bool includePublished = false)
        {
            // The optional arguments default to false, so a call with only folderId and purgeDate
            // is not recursive and does not include published items.
            try
            {
                this.ServiceInstance.Purge(folderId, purgeDate, isRecursive, includePublished);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Moves a folder from one location to another
        /// </summary>
        /// <param name="sourceFolderId">The Id of the folder to be moved</param>
        /// <param name="destinationFolderId">The Id of the destination folder</param>
        /// <param name="breakInheritance">A flag describing if the destination folder should disassociate from the source folder even if both folders are linked to a common taxonomy. If false, the source folder will disassociate with the taxonomies instead.</param>
        public void MoveFolder(long sourceFolderId, long destinationFolderId, bool breakInheritance = false)
        {
            try
            {
                // breakInheritance defaults to false and is passed through unchanged. The service
                // decides which side loses the taxonomy association.
                this.ServiceInstance.MoveFolder(sourceFolderId, destinationFolderId, breakInheritance);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Copies a folder from one location to another
        /// </summary>
        /// <param name="sourceFolderId">The unique id of the folder to be copied</param>
        /// <param name="destinationFolderId">The unique id of the destination folder</param>
        /// <param name="breakInheritance">A flag describing if the destination folder should disassociate from the source folder even if both folders are linked to a common taxonomy. If false, the source folder will disassociate from the taxonomies instead.</param>
        /// <param name="copyItems">Copies Content items which exist in target folder.</param>
        public void CopyFolder(long sourceFolderId, long destinationFolderId, bool breakInheritance = false, bool copyItems = false)
        {
            try
            {
                // Both flags default to false, so a plain copy keeps the default inheritance
                // handling and does not copy items.
                this.ServiceInstance.CopyFolder(sourceFolderId, destinationFolderId, breakInheritance, copyItems);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Gets or sets request information details including performance and auditing.
        /// </summary>
        EkRequestInformation ICmsObject.RequestInformation
        {
            // The value is read from and written to the ServiceClient base, so it is shared with
            // the base class's own use of RequestInformation.
            get
            {
                return base.RequestInformation;
            }

            set
            {
                base.RequestInformation = value;
            }
        }
    }
}
