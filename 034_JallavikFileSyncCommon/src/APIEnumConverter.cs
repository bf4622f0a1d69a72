/*
 * Translates the sync library's own enums to and from the matching Cms.CoreService enums through
 * eight Convert overloads, which pair up by direction. Each method is a plain switch with no
 * shared state, so the overloads can be called in any order. The compiler picks the overload from
 * the argument's static type, so a nullable FolderToSync goes through the pair that keeps null.
 * Values without an explicit case fall to a default member, and some mappings are many-to-one, so
 * a round trip does not always give back the starting value.
 */
using System;

namespace Jallavik.FileSync.Common
{
    public static class APIEnumConverter
    {
        #region Methods (8) 

        // Public Methods (8) 

        public static Cms.CoreService.SyncedFolder? Convert(FolderToSync? value)
        {
            // A null input stays null instead of going through the default branch, so callers can
            // tell "not set" apart from AssetsOrPrivateAssets.
            if (null == value)
                return null;

            // Three named inputs and the default branch all give AssetsOrPrivateAssets, so this
            // mapping cannot be reversed. For example, UploadedFilesOrImages becomes
            // AssetsOrPrivateAssets here, and the reverse overload then turns that into
            // FolderToSync.UnSpecified.
            switch (value.Value)
            {
                case FolderToSync.AssetLibrary:
                    return Cms.CoreService.SyncedFolder.AssetLibrary;
                case FolderToSync.Assets:
                    return Cms.CoreService.SyncedFolder.Assets;
                case FolderToSync.AssetsOrPrivateAssets:
                    return Cms.CoreService.SyncedFolder.AssetsOrPrivateAssets;
                // NotApplicableAsContentBlock is sent as AssetsOrPrivateAssets, the same value the
                // default branch gives.
                case FolderToSync.NotApplicableAsContentBlock:
                    return Cms.CoreService.SyncedFolder.AssetsOrPrivateAssets;
                case FolderToSync.PrivateAssets:
                    return Cms.CoreService.SyncedFolder.PrivateAssets;
                case FolderToSync.Templates:
                    return Cms.CoreService.SyncedFolder.Templates;
                case FolderToSync.UploadedFiles:
                    return Cms.CoreService.SyncedFolder.UploadedFiles;
                case FolderToSync.UploadedFilesOrImages:
                    return Cms.CoreService.SyncedFolder.AssetsOrPrivateAssets;
                case FolderToSync.UploadedImages:
                    return Cms.CoreService.SyncedFolder.UploadedImages;
                case FolderToSync.Workarea:
                    return Cms.CoreService.SyncedFolder.Workarea;
                // Any value without a case, including FolderToSync.UnSpecified, lands here.
                default:
                    return Cms.CoreService.SyncedFolder.AssetsOrPrivateAssets;
            }
        }

        public static FolderToSync? Convert(Cms.CoreService.SyncedFolder? value)
        {
            // Null passes through unchanged, as in the forward overload.
            if (null == value)
                return null;

            // AssetsOrPrivateAssets has no case in this switch, so it and any other unlisted
            // service value become FolderToSync.UnSpecified.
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
            // Maps the three real directions by name; only the casing of the member names differs
            // between the two enums. Anything else, such as SyncDirection.unspecified, becomes the
            // service's UnSpecified.
            switch (direction)
            {
                case SyncDirection.bidirectional:
                    return Cms.CoreService.SyncDirection.BiDirectional;
                case SyncDirection.download:
                    return Cms.CoreService.SyncDirection.Download;
                case SyncDirection.upload:
                    return Cms.CoreService.SyncDirection.Upload;
                default:
                    return Cms.CoreService.SyncDirection.UnSpecified;
            }
        }

        public static SyncDirection Convert(Cms.CoreService.SyncDirection direction)
        {
            // Inverse of the overload above, so the three named directions round-trip exactly.
            // Unknown service values fall back to SyncDirection.unspecified.
            switch (direction)
            {
                case Cms.CoreService.SyncDirection.BiDirectional:
                    return SyncDirection.bidirectional;
                case Cms.CoreService.SyncDirection.Download:
                    return SyncDirection.download;
                case Cms.CoreService.SyncDirection.Upload:
                    return SyncDirection.upload;
                default:
                    return SyncDirection.unspecified;
            }
        }

        public static Cms.CoreService.SyncConflictResolutionPolicy Convert(ConflictResolution resolution)
        {
            // An unmatched value returns default(SyncConflictResolutionPolicy), which is the
            // enum's zero value: whichever member is declared as zero, not a dedicated
            // "unspecified" member. ConflictResolution.UnSpecified, for example, reaches this
            // branch.
            switch (resolution)
            {
                case ConflictResolution.ApplicationDefined:
                    return Cms.CoreService.SyncConflictResolutionPolicy.ApplicationDefined;
                case ConflictResolution.DestinationWins:
                    return Cms.CoreService.SyncConflictResolutionPolicy.DestinationWins;
                case ConflictResolution.SourceWins:
                    return Cms.CoreService.SyncConflictResolutionPolicy.SourceWins;
                default:
                    return default(Cms.CoreService.SyncConflictResolutionPolicy);
            }
        }

        public static ConflictResolution Convert(Cms.CoreService.SyncConflictResolutionPolicy resolution)
        {
            // Service policies without a case become ConflictResolution.UnSpecified.
            switch (resolution)
            {
                case Cms.CoreService.SyncConflictResolutionPolicy.ApplicationDefined:
                    return ConflictResolution.ApplicationDefined;
                case Cms.CoreService.SyncConflictResolutionPolicy.DestinationWins:
                    return ConflictResolution.DestinationWins;
                case Cms.CoreService.SyncConflictResolutionPolicy.SourceWins:
                    return ConflictResolution.SourceWins;
                default:
                    return ConflictResolution.UnSpecified;
            }
        }

        public static SyncDBScope Convert(Cms.CoreService.JallavikDatabaseSyncScope scope)
        {
            // Sixteen named scopes map one-to-one and differ only in naming, for example
            // PackageDefinition to packagedefn and UserGeneratedContent to ugc. Unlisted service
            // values, including UnSpecified, give SyncDBScope.None.
            switch (scope)
            {
                case Cms.CoreService.JallavikDatabaseSyncScope.AspNet:
                    return SyncDBScope.aspnet;
                case Cms.CoreService.JallavikDatabaseSyncScope.Collections:
                    return SyncDBScope.collections;
                case Cms.CoreService.JallavikDatabaseSyncScope.Content:
                    return SyncDBScope.content;
                case Cms.CoreService.JallavikDatabaseSyncScope.Custom:
                    return SyncDBScope.custom;
                case Cms.CoreService.JallavikDatabaseSyncScope.Jallavik:
                    return SyncDBScope.jallavik;
                case Cms.CoreService.JallavikDatabaseSyncScope.Folder:
                    return SyncDBScope.folder;
                case Cms.CoreService.JallavikDatabaseSyncScope.Groups:
                    return SyncDBScope.groups;
                case Cms.CoreService.JallavikDatabaseSyncScope.History:
                    return SyncDBScope.history;
                case Cms.CoreService.JallavikDatabaseSyncScope.Menu:
                    return SyncDBScope.menu;
                case Cms.CoreService.JallavikDatabaseSyncScope.Notification:
                    return SyncDBScope.notification;
                case Cms.CoreService.JallavikDatabaseSyncScope.PackageDefinition:
                    return SyncDBScope.packagedefn;
                case Cms.CoreService.JallavikDatabaseSyncScope.Search:
                    return SyncDBScope.search;
                case Cms.CoreService.JallavikDatabaseSyncScope.Taxonomy:
                    return SyncDBScope.taxonomy;
                case Cms.CoreService.JallavikDatabaseSyncScope.UserGeneratedContent:
                    return SyncDBScope.ugc;
                case Cms.CoreService.JallavikDatabaseSyncScope.Users:
                    return SyncDBScope.users;
                case Cms.CoreService.JallavikDatabaseSyncScope.Workflow:
                    return SyncDBScope.workflow;
                default:
                    return SyncDBScope.None;
            }
        }

        public static Cms.CoreService.JallavikDatabaseSyncScope Convert(SyncDBScope scope)
        {
            // Mirror of the previous switch. SyncDBScope.None and any other unlisted value give
            // UnSpecified, so None and UnSpecified round-trip into each other.
            switch (scope)
            {
                case SyncDBScope.aspnet:
                    return Cms.CoreService.JallavikDatabaseSyncScope.AspNet;
                case SyncDBScope.collections:
                    return Cms.CoreService.JallavikDatabaseSyncScope.Collections;
                case SyncDBScope.content:
                    return Cms.CoreService.JallavikDatabaseSyncScope.Content;
                case SyncDBScope.custom:
                    return Cms.CoreService.JallavikDatabaseSyncScope.Custom;
                case SyncDBScope.jallavik:
                    return Cms.CoreService.JallavikDatabaseSyncScope.Jallavik;
                case SyncDBScope.folder:
                    return Cms.CoreService.JallavikDatabaseSyncScope.Folder;
                case SyncDBScope.groups:
                    return Cms.CoreService.JallavikDatabaseSyncScope.Groups;
                case SyncDBScope.history:
                    return Cms.CoreService.JallavikDatabaseSyncScope.History;
                case SyncDBScope.menu:
                    return Cms.CoreService.JallavikDatabaseSyncScope.Menu;
                case SyncDBScope.notification:
                    return Cms.CoreService.JallavikDatabaseSyncScope.Notification;
                case SyncDBScope.packagedefn:
                    return Cms.CoreService.JallavikDatabaseSyncScope.PackageDefinition;
                case SyncDBScope.search:
                    return Cms.CoreService.JallavikDatabaseSyncScope.Search;
                case SyncDBScope.taxonomy:
                    return Cms.CoreService.JallavikDatabaseSyncScope.Taxonomy;
                case SyncDBScope.ugc:
                    return Cms.CoreService.JallavikDatabaseSyncScope.UserGeneratedContent;
                case SyncDBScope.users:
                    return Cms.CoreService.JallavikDatabaseSyncScope.Users;
                case SyncDBScope.workflow:
                    return Cms.CoreService.JallavikDatabaseSyncScope.Workflow;
                default:
                    return Cms.CoreService.JallavikDatabaseSyncScope.UnSpecified;
            }
        }

        #endregion Methods 
    }
}
