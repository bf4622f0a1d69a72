using System;

namespace Jallavik.FileSync.Common
{
    /// <summary>
    /// Maps local enums to and from the service's enums; unknown values fall back rather than
    /// throw.
    /// </summary>
    public static class APIEnumConverter
    {
        #region Methods (8) 

        // Public Methods (8) 

        public static Cms.CoreService.SyncedFolder? Convert(FolderToSync? value)
        {
            // Null stays null so an unset folder type is passed through unchanged.
            if (null == value)
                return null;

            switch (value.Value)
            {
                case FolderToSync.AssetLibrary:
                    return Cms.CoreService.SyncedFolder.AssetLibrary;
                case FolderToSync.Assets:
                    return Cms.CoreService.SyncedFolder.Assets;
                case FolderToSync.AssetsOrPrivateAssets:
                    return Cms.CoreService.SyncedFolder.AssetsOrPrivateAssets;
                // A content block has no folder of its own, so it maps to the combined assets
                // folder.
                case FolderToSync.NotApplicableAsContentBlock:
                    return Cms.CoreService.SyncedFolder.AssetsOrPrivateAssets;
                case FolderToSync.PrivateAssets:
                    return Cms.CoreService.SyncedFolder.PrivateAssets;
                case FolderToSync.Templates:
                    return Cms.CoreService.SyncedFolder.Templates;
                case FolderToSync.UploadedFiles:
                    return Cms.CoreService.SyncedFolder.UploadedFiles;
                case FolderToSync.UploadedFilesOrImages:
                    // The service has no combined uploaded folder, so this also maps to
                    // AssetsOrPrivateAssets.
                    return Cms.CoreService.SyncedFolder.AssetsOrPrivateAssets;
                case FolderToSync.UploadedImages:
                    return Cms.CoreService.SyncedFolder.UploadedImages;
                case FolderToSync.Workarea:
                    return Cms.CoreService.SyncedFolder.Workarea;
                default:
                    // Any other value, including UnSpecified, becomes AssetsOrPrivateAssets, so
                    // this mapping does not round-trip.
                    return Cms.CoreService.SyncedFolder.AssetsOrPrivateAssets;
            }
        }

        /// <summary>
        /// Service-to-local mapping; AssetsOrPrivateAssets is not listed, so it comes back as
        /// UnSpecified.
        /// </summary>
        public static FolderToSync? Convert(Cms.CoreService.SyncedFolder? value)
        {
            if (null == value)
                return null;

            switch (value.Value)
            {
                case Cms.CoreService.SyncedFolder.AssetLibrary:
                    return FolderToSync.AssetLibrary;
                case Cms.CoreService.SyncedFolder.Assets:
                    return FolderToSync.Assets;
                case Cms.CoreService.SyncedFolder.PrivateAssets:
                    return FolderToSync.PrivateAssets;
                case Cms.CoreService.SyncedFolder.Templates:
                    return FolderToSync.Templates;
                case Cms.CoreService.SyncedFolder.UploadedFiles:
                    return FolderToSync.UploadedFiles;
                case Cms.CoreService.SyncedFolder.UploadedImages:
                    return FolderToSync.UploadedImages;
                case Cms.CoreService.SyncedFolder.Workarea:
                    return FolderToSync.Workarea;
                default:
                    return FolderToSync.UnSpecified;
            }
        }

        public static Cms.CoreService.SyncDirection Convert(SyncDirection direction)
        {
            switch (direction)
            {
                case SyncDirection.bidirectional:
                    return Cms.CoreService.SyncDirection.bidirectional;
                case SyncDirection.download:
                    return Cms.CoreService.SyncDirection.download;
                case SyncDirection.upload:
                    return Cms.CoreService.SyncDirection.upload;
                // Values outside the three directions become unspecified.
                default:
                    return Cms.CoreService.SyncDirection.unspecified;
            }
        }

        public static SyncDirection Convert(Cms.CoreService.SyncDirection direction)
        {
            switch (direction)
            {
                case Cms.CoreService.SyncDirection.bidirectional:
                    return SyncDirection.bidirectional;
                case Cms.CoreService.SyncDirection.download:
                    return SyncDirection.download;
                case Cms.CoreService.SyncDirection.upload:
                    return SyncDirection.upload;
                default:
                    return SyncDirection.unspecified;
            }
        }

        public static Cms.CoreService.SyncConflictResolutionPolicy Convert(ConflictResolution resolution)
        {
            switch (resolution)
            {
                case ConflictResolution.ApplicationDefined:
                    return Cms.CoreService.SyncConflictResolutionPolicy.ApplicationDefined;
                case ConflictResolution.DestinationWins:
                    return Cms.CoreService.SyncConflictResolutionPolicy.DestinationWins;
                case ConflictResolution.SourceWins:
                    return Cms.CoreService.SyncConflictResolutionPolicy.SourceWins;
                // Unknown values take the service enum's default, whichever member has value zero.
                default:
                    return default(Cms.CoreService.SyncConflictResolutionPolicy);
            }
        }

        public static ConflictResolution Convert(Cms.CoreService.SyncConflictResolutionPolicy resolution)
        {
            switch (resolution)
            {
                case Cms.CoreService.SyncConflictResolutionPolicy.ApplicationDefined:
                    return ConflictResolution.ApplicationDefined;
                case Cms.CoreService.SyncConflictResolutionPolicy.DestinationWins:
                    return ConflictResolution.DestinationWins;
                case Cms.CoreService.SyncConflictResolutionPolicy.SourceWins:
                    return ConflictResolution.SourceWins;
                // Unknown service policies become UnSpecified.
                default:
                    return ConflictResolution.UnSpecified;
            }
        }

        /// <summary>
        /// Each named scope maps one to one; anything else becomes None.
        /// </summary>
        public static SyncDBScope Convert(Cms.CoreService.JallavikDatabaseSyncScope scope)
        {
            switch (scope)
            {
                case Cms.CoreService.JallavikDatabaseSyncScope.aspnet:
                    return SyncDBScope.aspnet;
                case Cms.CoreService.JallavikDatabaseSyncScope.collections:
                    return SyncDBScope.collections;
                case Cms.CoreService.JallavikDatabaseSyncScope.content:
                    return SyncDBScope.content;
                case Cms.CoreService.JallavikDatabaseSyncScope.custom:
                    return SyncDBScope.custom;
                case Cms.CoreService.JallavikDatabaseSyncScope.jallavik:
                    return SyncDBScope.jallavik;
                case Cms.CoreService.JallavikDatabaseSyncScope.folder:
                    return SyncDBScope.folder;
                case Cms.CoreService.JallavikDatabaseSyncScope.groups:
                    return SyncDBScope.groups;
                case Cms.CoreService.JallavikDatabaseSyncScope.history:
                    return SyncDBScope.history;
                case Cms.CoreService.JallavikDatabaseSyncScope.menu:
                    return SyncDBScope.menu;
                case Cms.CoreService.JallavikDatabaseSyncScope.notification:
                    return SyncDBScope.notification;
                case Cms.CoreService.JallavikDatabaseSyncScope.packagedefn:
                    return SyncDBScope.packagedefn;
                case Cms.CoreService.JallavikDatabaseSyncScope.search:
                    return SyncDBScope.search;
                case Cms.CoreService.JallavikDatabaseSyncScope.taxonomy:
                    return SyncDBScope.taxonomy;
                case Cms.CoreService.JallavikDatabaseSyncScope.ugc:
                    return SyncDBScope.ugc;
                case Cms.CoreService.JallavikDatabaseSyncScope.users:
                    return SyncDBScope.users;
                case Cms.CoreService.JallavikDatabaseSyncScope.workflow:
                    return SyncDBScope.workflow;
                default:
                    return SyncDBScope.None;
            }
        }

        /// <summary>
        /// Mirror of the mapping above; unknown local scopes become the service's None.
        /// </summary>
        public static Cms.CoreService.JallavikDatabaseSyncScope Convert(SyncDBScope scope)
        {
            switch (scope)
            {
                case SyncDBScope.aspnet:
                    return Cms.CoreService.JallavikDatabaseSyncScope.aspnet;
                case SyncDBScope.collections:
                    return Cms.CoreService.JallavikDatabaseSyncScope.collections;
                case SyncDBScope.content:
                    return Cms.CoreService.JallavikDatabaseSyncScope.content;
                case SyncDBScope.custom:
                    return Cms.CoreService.JallavikDatabaseSyncScope.custom;
                case SyncDBScope.jallavik:
                    return Cms.CoreService.JallavikDatabaseSyncScope.jallavik;
                case SyncDBScope.folder:
                    return Cms.CoreService.JallavikDatabaseSyncScope.folder;
                case SyncDBScope.groups:
                    return Cms.CoreService.JallavikDatabaseSyncScope.groups;
                case SyncDBScope.history:
                    return Cms.CoreService.JallavikDatabaseSyncScope.history;
                case SyncDBScope.menu:
                    return Cms.CoreService.JallavikDatabaseSyncScope.menu;
                case SyncDBScope.notification:
                    return Cms.CoreService.JallavikDatabaseSyncScope.notification;
                case SyncDBScope.packagedefn:
                    return Cms.CoreService.JallavikDatabaseSyncScope.packagedefn;
                case SyncDBScope.search:
                    return Cms.CoreService.JallavikDatabaseSyncScope.search;
                case SyncDBScope.taxonomy:
                    return Cms.CoreService.JallavikDatabaseSyncScope.taxonomy;
                case SyncDBScope.ugc:
                    return Cms.CoreService.JallavikDatabaseSyncScope.ugc;
                case SyncDBScope.users:
                    return Cms.CoreService.JallavikDatabaseSyncScope.users;
                case SyncDBScope.workflow:
                    return Cms.CoreService.JallavikDatabaseSyncScope.workflow;
                default:
                    return Cms.CoreService.JallavikDatabaseSyncScope.None;
            }
        }

        #endregion Methods 
    }
}
