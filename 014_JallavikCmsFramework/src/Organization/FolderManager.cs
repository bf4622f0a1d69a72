/*
 * Wraps folder administration around an IFolderManager service: CRUD, metadata and taxonomy
 * assignment, template removal, purging, moving, copying and read queries. The service comes from
 * ObjectFactory.GetFolder with the current RequestInformation on first use and is cached in a
 * field for later calls on the same instance. Each method forwards its arguments without
 * validating them here. Any exception is logged with EkException.LogException and rethrown
 * unchanged, so callers must still handle failures.
 */
using Jallavik.Cms.Common;
using static Jallavik.Cms.Common.EkEnumeration;
using Jallavik.Cms.Organization;
using System;
using System.Collections.Generic;
using System.ComponentModel;

namespace Jallavik.Cms.Framework.Organization
{
    public class FolderManager : CmsApi<FolderManager>
    {
        /// <summary>
        /// Null until FolderService is first read; after that one instance serves every call on
        /// this manager.
        /// </summary>
        private IFolderManager _folderService;

        public FolderManager() : base() { }
        public FolderManager(ApiAccessMode mode) : base(mode) { }

        protected IFolderManager FolderService
        {
            get
            {
                // Lazy creation: the factory runs only while the field is null, so a null result
                // from it is retried on the next access.
                return _folderService ?? (_folderService = ObjectFactory.GetFolder(RequestInformation));
            }
        }

        public FolderData Add(FolderData folderData)
        {
            try
            {
                return FolderService.Add(folderData);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                // Rethrowing with a bare throw preserves the stack trace after logging; the
                // remaining methods follow the same pattern.
                throw;
            }
        }

        public FolderData Update(FolderData folderData)
        {
            try
            {
                return FolderService.Update(folderData);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public void Delete(long folderId)
        {
            try
            {
                FolderService.Delete(folderId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Single-ID overload: one metadata type and its isRequired flag are forwarded together.
        /// </summary>
        public void AssignMetadata(long folderId, long metadataTypeId, bool isRequired)
        {
            try
            {
                FolderService.AssignMetadata(folderId, metadataTypeId, isRequired);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
        /// <summary>
        /// List overload: only one isRequired value travels with the whole list, so this call
        /// cannot send a different flag per metadata type ID.
        /// </summary>
        public void AssignMetadata(long folderId, List<long> metadataTypeIds, bool isRequired)
        {
            try
            {
                FolderService.AssignMetadata(folderId, metadataTypeIds, isRequired);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        
        public void UnassignMetadata(long folderId, long metadataTypeId)
        {
            try
            {
                FolderService.UnassignMetadata(folderId, metadataTypeId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Obsolete, so callers get a compiler warning. It still forwards to the service's own
        /// AllowTaxonomy, not to EnableTaxonomy.
        /// </summary>
        [Obsolete("This property was deprecated in 8.5. Use FolderManager.EnableTaxonomy")]
        [EditorBrowsable(EditorBrowsableState.Never)] // No intellisense on this method
        public void AllowTaxonomy(long folderId, List<long> taxonomyIdList)
        {
            try
            {
                FolderService.AllowTaxonomy(folderId, taxonomyIdList);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Takes a list of taxonomy IDs, while DisableTaxonomy below takes a single ID per call.
        /// </summary>
        public void EnableTaxonomy(long folderId,List<long> taxonomyIdList)
        {
            try
            {
                FolderService.EnableTaxonomy(folderId, taxonomyIdList);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }


        public void DisableTaxonomy(long folderId, long taxonomyId)
        {
            try
            {
                FolderService.DisableTaxonomy(folderId, taxonomyId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Obsolete like AllowTaxonomy; it calls the service's UnallowTaxonomy, not
        /// DisableTaxonomy.
        /// </summary>
        [Obsolete("This property was deprecated in 8.5. Use FolderManager.DisableTaxonomy")]
        [EditorBrowsable(EditorBrowsableState.Never)] // No intellisense on this method
        public void UnallowTaxonomy(long folderId, long taxonomyId)
        {
            try
            {
                FolderService.UnallowTaxonomy(folderId, taxonomyId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public void LinkTaxonomy(long folderId, long taxonomyId)
        {
            try
            {
                FolderService.LinkTaxonomy(folderId, taxonomyId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public void UnlinkTaxonomy(long folderId, long taxonomyId)
        {
            try
            {
                FolderService.UnlinkTaxonomy(folderId, taxonomyId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public void UnAssignTemplate(long folderId, long templateId)
        {
            try
            {
                FolderService.UnAssignTemplate(folderId, templateId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// With no optional arguments, isRecursive and includePublished both reach the service as
        /// false. Optional-parameter defaults are compiled into each caller, so changing them here
        /// does not affect already-built callers until they are recompiled.
        /// </summary>
        public void Purge(long folderId, DateTime purgeDate, bool isRecursive = false, bool includePublished = false)
        {
            try
            {
                FolderService.Purge(folderId, purgeDate, isRecursive, includePublished);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// breakInheritance defaults to false and is forwarded as is. Its default, like the others,
        /// is fixed in the caller's compiled code.
        /// </summary>
        public void MoveFolder(long sourceFolderId, long destinationFolderId, bool breakInheritance = false)
        {
            try
            {
                FolderService.MoveFolder(sourceFolderId, destinationFolderId, breakInheritance);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }


        /// <summary>
        /// A call with only the two IDs sends breakInheritance=false and copyItems=false to the
        /// service.
        /// </summary>
        public void CopyFolder(long sourceFolderId, long destinationFolderId, bool breakInheritance = false, bool copyItems = false)
        {
            try
            {
                FolderService.CopyFolder(sourceFolderId, destinationFolderId, breakInheritance, copyItems);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public List<TaxonomyBaseData> GetAssignedTaxonomy(long folderId)
        {
            try
            {
                return FolderService.GetAssignedTaxonomy(folderId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public List<FolderData> GetAssignedFolders(long taxonomyId)
        {
            try
            {
                return FolderService.GetAssignedFolders(taxonomyId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// returnChildProperties defaults to false and is forwarded unchanged.
        /// </summary>
        public FolderData GetItem(long folderId, bool returnChildProperties = false)
        {
            try
            {
                return FolderService.GetItem(folderId, returnChildProperties);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
        
        public FolderData GetTree(long folderId)
        {
            try
            {
                return FolderService.GetTree(folderId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// The criteria object is passed through untouched; all filtering and paging happen in the
        /// service.
        /// </summary>
        public List<FolderData> GetList(FolderCriteria criteria)
        {
            try
            {
                return FolderService.GetList(criteria);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Returns the service's answer directly; an exception is logged and rethrown rather than
        /// turned into false.
        /// </summary>
        public bool IsCommunityFolder(long folderId)
        {
            try
            {
                return FolderService.IsCommunityFolder(folderId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public List<ContentMetaData> GetAssignedMetadata(long folderId)
        {
            try
            {
                return FolderService.GetAssignedMetadata(folderId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public List<SitemapPath> GetSitemapPath(long folderId)
        {
            try
            {
                return FolderService.GetSitemapPath(folderId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
    }
}
