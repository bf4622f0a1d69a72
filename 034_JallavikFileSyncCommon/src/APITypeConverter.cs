/*
 * Copies data between the sync library's own filter and criteria types and the Cms.CoreService
 * contract types used to create, update and read sync profiles. The two Merge methods write a sync
 * framework file filter into an existing profile's ScopeFilter. The Convert pairs build a service
 * identifier from local criteria and turn it back again. Folder-type fields go through
 * APIEnumConverter, so its many-to-one folder mapping applies here too. No state is kept between
 * calls.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

using Microsoft.Synchronization;
using Microsoft.Synchronization.Extended;
using Microsoft.Synchronization.Files;
using Microsoft.Synchronization.Files.Extended;

using Jallavik.Cms.CoreService;
using Jallavik.Sync.Framework;

using CmsFolderSyncProfile = Jallavik.Cms.CoreService.FolderSyncProfile;

namespace Jallavik.FileSync.Common
{
    public static class APITypeConverter
    {
        #region Methods (6)

        // Public Methods (6) 

        public static void Merge(CmsFolderSyncProfile folderSyncProfileData, Microsoft.Synchronization.Files.Extended.FileSyncScopeFilter filter)
        {
            // A null filter leaves the profile untouched. A null profile or null ScopeFilter is
            // not checked and throws NullReferenceException, at the latest when the attribute mask
            // is written.
            if (null == filter) { return; }

            // Each name list is replaced with a new List copy only when the Safe.GList check
            // passes; otherwise the profile keeps its existing list. The attribute exclude mask,
            // by contrast, is always overwritten.
            if (Safe.GList<string>(filter.FileNameExcludes)) { folderSyncProfileData.ScopeFilter.ExcludedFileNames = new List<String>(filter.FileNameExcludes); }
            if (Safe.GList<string>(filter.SubdirectoryExcludes)) { folderSyncProfileData.ScopeFilter.ExcludedSubFolders = new List<string>(filter.SubdirectoryExcludes); }
            folderSyncProfileData.ScopeFilter.FileAttributeExcludeMask = filter.AttributeExcludeMask;
            if (Safe.GList<string>(filter.FileNameIncludes)) { folderSyncProfileData.ScopeFilter.IncludedFileNames = new List<String>(filter.FileNameIncludes); }
        }

        public static void Merge(CmsFolderSyncProfile folderSyncProfileData, Microsoft.Synchronization.Files.FileSyncScopeFilter filter)
        {
            // Same steps as the overload above, for the non-extended filter type, so a change to
            // one should be made to the other as well.
            if (null == filter) { return; }

            if (Safe.GList<string>(filter.FileNameExcludes)) { folderSyncProfileData.ScopeFilter.ExcludedFileNames = new List<String>(filter.FileNameExcludes); }
            if (Safe.GList<string>(filter.SubdirectoryExcludes)) { folderSyncProfileData.ScopeFilter.ExcludedSubFolders = new List<string>(filter.SubdirectoryExcludes); }
            folderSyncProfileData.ScopeFilter.FileAttributeExcludeMask = filter.AttributeExcludeMask;
            if (Safe.GList<string>(filter.FileNameIncludes)) { folderSyncProfileData.ScopeFilter.IncludedFileNames = new List<String>(filter.FileNameIncludes); }
        }

        public static Cms.CoreService.ContentIdentifier Convert(ContentSyncCriteria criteria)
        {
            // All three aspect objects are always created, even when the criteria hold no asset,
            // file or folder values, so the service always receives every aspect. A null criteria
            // throws NullReferenceException here.
            Cms.CoreService.ContentIdentifier identifier = new Jallavik.Cms.CoreService.ContentIdentifier()
            {
                ContentId = criteria.ContentId,
                ContentLanguage = criteria.ContentLanguage,
                IsAsset = criteria.IsAsset,

                AssetAspect = new AssetIdentifier()
                {
                    AssetId = criteria.AssetID,
                    AssetVersion = criteria.AssetVersion
                },

                FileAspect = new FileIdentifier()
                {
                    FileRelativeUrl = criteria.FileRelativeUrl,
                    FileFolderType = APIEnumConverter.Convert(criteria.FileFolderType)
                },

                FolderAspect = new FolderIdentifier()
                {
                    FolderId = criteria.FolderId,
                    FolderPath = criteria.FolderPath
                }
            };

            // ToList gives the identifier its own list. If the Safe.List check fails, the property
            // keeps whatever the new FolderIdentifier was created with.
            if(Safe.List(criteria.ParentFolderIds))
            {
                identifier.FolderAspect.ParentFolderIds = criteria.ParentFolderIds.ToList();
            }
            
            return identifier;
        }

        public static ContentSyncCriteria Convert(Cms.CoreService.ContentIdentifier identifier)
        {
            // A null identifier yields an empty criteria object rather than null. Nullable service
            // fields are copied only when they have a value, so the criteria's own defaults remain
            // otherwise.
            if (null == identifier) { return new ContentSyncCriteria(); }

            ContentSyncCriteria criteria = new ContentSyncCriteria();

            if (identifier.ContentId.HasValue) { criteria.ContentId = identifier.ContentId.Value; }
            if (identifier.ContentLanguage.HasValue) { criteria.ContentLanguage = identifier.ContentLanguage.Value; }
            if (identifier.IsAsset.HasValue) { criteria.IsAsset = identifier.IsAsset.Value; }

            // Unlike in the forward conversion, each aspect is optional here; a missing aspect
            // leaves its criteria fields at their defaults.
            if (null != identifier.AssetAspect)
            {
                criteria.AssetID = identifier.AssetAspect.AssetId;
                criteria.AssetVersion = identifier.AssetAspect.AssetVersion;
            }

            if (null != identifier.FileAspect)
            {
                criteria.FileRelativeUrl = identifier.FileAspect.FileRelativeUrl;
                // The nullable overload is used, so a null folder type stays null, and
                // AssetsOrPrivateAssets comes back as FolderToSync.UnSpecified.
                criteria.FileFolderType = APIEnumConverter.Convert(identifier.FileAspect.FileFolderType);
            }

            if (null != identifier.FolderAspect)
            {
                if (identifier.FolderAspect.FolderId.HasValue) { criteria.FolderId = identifier.FolderAspect.FolderId.Value; }
                criteria.FolderPath = identifier.FolderAspect.FolderPath;
            }

            return criteria;
        }

        /// <summary>
        /// Copies the contents to call to pass into the service to create/update a sync profile
        /// </summary>
        public static Cms.CoreService.FolderIdentifier Convert(FolderSyncCriteria criteria)
        {
            // A null criteria throws NullReferenceException. FolderId and FolderPath are copied as
            // they are.
            Cms.CoreService.FolderIdentifier identifier = new Jallavik.Cms.CoreService.FolderIdentifier()
            {
                FolderId = criteria.FolderId,
                FolderPath = criteria.FolderPath
            };

            // The parent ids are copied with ToList only when the Safe.List check passes.
            if (Safe.List(criteria.ParentFolderIds))
            {
                identifier.ParentFolderIds = criteria.ParentFolderIds.ToList();
            }

            return identifier;
        }

        /// <summary>
        /// Copies the contents that are returned by a service
        /// </summary>
        public static FolderSyncCriteria Convert(Cms.CoreService.FolderIdentifier identifier)
        {
            FolderSyncCriteria criteria = new FolderSyncCriteria();

            // The result object is created before the null check, so a null identifier still
            // returns a fresh, empty criteria.
            if (null == identifier) { return criteria; }

            // FolderId is set only when present; otherwise the criteria keeps its default id.
            if (identifier.FolderId.HasValue) { criteria.FolderId = identifier.FolderId.Value; }
            criteria.FolderPath = identifier.FolderPath;

            if (Safe.List(identifier.ParentFolderIds))
            {
                criteria.ParentFolderIds = identifier.ParentFolderIds.ToList();
            }

            return criteria;
        }

        #endregion Methods 
    }
}
