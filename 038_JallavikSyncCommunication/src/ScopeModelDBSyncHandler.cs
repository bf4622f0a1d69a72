/*
 * Prepares a DataSyncRequest for database sync by loading the scope model that matches its scope
 * provider. It then always sets the request's initial-sync and forced-sync flags from the profile.
 * When the local site version is not compatible with this DB sync scheme, the model load is
 * skipped but the flags are still set, so callers get the flags on every path.
 */
using Jallavik.DbSync.Core;
using Jallavik.DbSync.Core.Enum;
using Jallavik.FileSync.Common;
using Jallavik.Sync.Entities;
using Jallavik.Sync.Framework;
using Jallavik.WindowsServices.Common;

namespace Jallavik.Sync.Communication
{
    internal static class ScopeModelDBSyncHandler
    {
        /// <summary>
        /// Call this before the request is used for DB sync. It mutates dataSyncRequest and leaves
        /// profile unchanged here.
        /// </summary>
        internal static void LoadRequiredScopeModel(DataSyncRequest dataSyncRequest, ISyncProfile profile)
        {
            DebugWriter.MarkMethodEntry("dbsync");

            // Compatibility is judged from the request's LocalSiteVersion. An incompatible site
            // still gets the flag setup, then returns early.
            if (!EWSCompatibilityHelper.IsCompatible(EWSFunctionality.DBSync, dataSyncRequest.LocalSiteVersion))
            {
                DebugWriter.WriteLine("dbsync", "Skipping scope model load as the site version is incompatible with this db sync scheme.");
                SetInitialSyncAndForcedSyncFlags(dataSyncRequest, profile);
                return;
            }

            // Maps each provider to its scope model one to one. For example,
            // CollectionsScopeProvider loads SyncScopeModel.Collections.
            switch (dataSyncRequest.SyncScopeProvider)
            {
                case SyncScopeProvider.DirectoryScopeProvider:
                    SyncScopeModelLoader.LoadModel(SyncScopeModel.Folders, dataSyncRequest, profile);
                    break;
                case SyncScopeProvider.LanguageScopeProvider:
                    SyncScopeModelLoader.LoadModel(SyncScopeModel.Languages, dataSyncRequest, profile);
                    break;
                case SyncScopeProvider.MenuScopeProvider:
                    SyncScopeModelLoader.LoadModel(SyncScopeModel.Menus, dataSyncRequest, profile);
                    break;
                case SyncScopeProvider.CollectionsScopeProvider:
                    SyncScopeModelLoader.LoadModel(SyncScopeModel.Collections, dataSyncRequest, profile);
                    break;
                case SyncScopeProvider.TaxonomyScopeProvider:
                    SyncScopeModelLoader.LoadModel(SyncScopeModel.Taxonomies, dataSyncRequest, profile);
                    break;
                case SyncScopeProvider.GlobalizationScopeProvider:
                    SyncScopeModelLoader.LoadModel(SyncScopeModel.Globalization, dataSyncRequest, profile);
                    break;
                case SyncScopeProvider.SearchScopeProvider:
                    SyncScopeModelLoader.LoadModel(SyncScopeModel.SearchProperties, dataSyncRequest, profile);
                    break;
                case SyncScopeProvider.ContentScopeProvider:
                    SyncScopeModelLoader.LoadModel(SyncScopeModel.Content, dataSyncRequest, profile);
                    break;
                case SyncScopeProvider.ForumScopeProvider:
                    SyncScopeModelLoader.LoadModel(SyncScopeModel.Forum, dataSyncRequest, profile);
                    break;
                case SyncScopeProvider.FolderThemeScopeProvider:
                    SyncScopeModelLoader.LoadModel(SyncScopeModel.FolderTheme, dataSyncRequest, profile);
                    break;
                default:
                    // Any provider not listed above loads the None model instead of failing.
                    SyncScopeModelLoader.LoadModel(SyncScopeModel.None, dataSyncRequest, profile);
                    break;
            }

            // Runs after the model load, so the load happens before the initial-sync check.
            SetInitialSyncAndForcedSyncFlags(dataSyncRequest, profile);
        }

        /// <summary>
        /// Also callable on its own. It overwrites both flags on the request each time it runs.
        /// </summary>
        internal static void SetInitialSyncAndForcedSyncFlags(DataSyncRequest dataSyncRequest, ISyncProfile profile)
        {
            DebugWriter.MarkMethodEntry("dbsync");

            var isInitialSync = false;
            // The scope name depends on both the provider and the local site version. The same
            // provider can therefore resolve to different scope names on different site versions.
            var scope = SyncScopeHandler.GetScopeNameForProvider(dataSyncRequest.SyncScopeProvider, dataSyncRequest.LocalSiteVersion);

            // Whether this is an initial sync is decided per profile and scope, not for the
            // profile as a whole.
            isInitialSync = InitialSyncDetector.IsInitialSyncForSyncScope(profile, scope);
            dataSyncRequest.IsInitialSync = isInitialSync;


            // ForceInitialSync is copied from the profile's ForcePreInit setting, independent of
            // what the initial-sync check found.
            dataSyncRequest.ForceInitialSync = profile.ForcePreInit;

            DebugWriter.WriteLine("dbsync", $"IsInitialSync={dataSyncRequest.IsInitialSync} for the specified scope with provider '{dataSyncRequest.SyncScopeProvider}'.");
            DebugWriter.WriteLine("dbsync", $"ForceInitialSync={dataSyncRequest.ForceInitialSync} for the specified scope with provider '{dataSyncRequest.SyncScopeProvider}'.");
        }
    }
}
