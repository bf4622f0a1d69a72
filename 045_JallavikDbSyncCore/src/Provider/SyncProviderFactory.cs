/*
 * Chooses the ISyncProvider implementation for a requested scope kind. Every branch passes the
 * same request, configuration, scope table names and scope description from the DataSyncProvider.
 * All branches except preview, domain and backup-restore also pass the database version and the
 * site version taken from syncRequest. Eight scope kinds choose a parallel provider when
 * EWSCompatibilityHelper reports ParallelDeltaProcessing support for the local site version, and a
 * virtual provider otherwise. Content sync always gets the parallel content provider, metadata
 * sync always gets the virtual one, and any value without a case falls through to
 * FullSyncProvider.
 */
using Microsoft.Synchronization.Data;

using Jallavik.DbSync.Core.Enum;
using Jallavik.DbSync.Core.Provider;
using Jallavik.FileSync.Common;

namespace Jallavik.DbSync.Core.Provider
{
    internal static class SyncProviderFactory
    {
        /// <summary>
        /// syncRequest is read only for LocalSiteVersion, cast to CmsVersion? for the version-aware
        /// constructors. The compatibility checks read syncProvider.Request.LocalSiteVersion
        /// instead, so the provider kind and the version handed to it come from two different
        /// request objects.
        /// </summary>
        internal static ISyncProvider CreateSyncProvider(SyncScopeProvider scopeProvider, DataSyncProvider syncProvider, DataSyncRequest syncRequest)
        {
            switch (scopeProvider)
            {
                // Preview, domain and backup-restore providers take only the four shared arguments
                // and receive no database or site version.
                case SyncScopeProvider.PreviewSync:
                    return new PreviewProvider(
                        syncProvider.Request,
                        syncProvider.ServerData.ConfigData,
                        syncProvider.ScopeTables,
                        syncProvider.ScopeDescription);
                // DomainSyncProvider reads its domain id from the first "folderids" filter of
                // syncProvider.Request.
                case SyncScopeProvider.DomainSync:
                    return new DomainSyncProvider(
                        syncProvider.Request,
                        syncProvider.ServerData.ConfigData,
                        syncProvider.ScopeTables,
                        syncProvider.ScopeDescription
                    );
                // Folder sync returns FolderParallelSyncScopeProvider when ParallelDeltaProcessing
                // is supported for the local site version, else FolderVirtualSyncScopeProvider;
                // both get identical arguments, so only the class differs.
                case SyncScopeProvider.FolderSync:
                    if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.ParallelDeltaProcessing, syncProvider.Request.LocalSiteVersion))
                    {
                        return new FolderParallelSyncScopeProvider(
                            syncProvider.Request,
                            syncProvider.ServerData.ConfigData,
                            syncProvider.ScopeTables,
                            syncProvider.ScopeDescription,
                            syncProvider.ServerData.DatabaseVersion,
                            (CmsVersion?)syncRequest.LocalSiteVersion
                        );
                    }
                    else
                    {
                        return new FolderVirtualSyncScopeProvider(
                            syncProvider.Request,
                            syncProvider.ServerData.ConfigData,
                            syncProvider.ScopeTables,
                            syncProvider.ScopeDescription,
                            syncProvider.ServerData.DatabaseVersion,
                            (CmsVersion?)syncRequest.LocalSiteVersion
                        );
                    }
                // Content sync has no compatibility test and returns the parallel content provider
                // for every site version.
                case SyncScopeProvider.ContentSync:
                    return new ContentParallelSyncProvider(
                        syncProvider.Request,
                        syncProvider.ServerData.ConfigData,
                        syncProvider.ScopeTables,
                        syncProvider.ScopeDescription,
                        syncProvider.ServerData.DatabaseVersion,
                        (CmsVersion?)syncRequest.LocalSiteVersion
                    );
                // Menu sync makes the same parallel-or-virtual choice as folder sync, with
                // identical arguments on both branches.
                case SyncScopeProvider.MenuSync:
                    if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.ParallelDeltaProcessing, syncProvider.Request.LocalSiteVersion))
                    {
                        return new MenuParallelSyncScopeProvider(
                            syncProvider.Request,
                            syncProvider.ServerData.ConfigData,
                            syncProvider.ScopeTables,
                            syncProvider.ScopeDescription,
                            syncProvider.ServerData.DatabaseVersion,
                            (CmsVersion?)syncRequest.LocalSiteVersion
                        );
                    }
                    else
                    {
                        return new MenuVirtualSyncScopeProvider(
                            syncProvider.Request,
                            syncProvider.ServerData.ConfigData,
                            syncProvider.ScopeTables,
                            syncProvider.ScopeDescription,
                            syncProvider.ServerData.DatabaseVersion,
                            (CmsVersion?)syncRequest.LocalSiteVersion
                        );
                    }
                // Metadata sync has no compatibility test and always returns the virtual provider.
                case SyncScopeProvider.MetadataSync:
                    return new MetadataVirtualSyncScopeProvider(
                        syncProvider.Request,
                        syncProvider.ServerData.ConfigData,
                        syncProvider.ScopeTables,
                        syncProvider.ScopeDescription,
                        syncProvider.ServerData.DatabaseVersion,
                        (CmsVersion?)syncRequest.LocalSiteVersion
                    );
                // Taxonomy sync makes the same ParallelDeltaProcessing choice between its parallel
                // and virtual providers.
                case SyncScopeProvider.TaxonomySync:
                    if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.ParallelDeltaProcessing, syncProvider.Request.LocalSiteVersion))
                    {
                        return new TaxonomyParallelSyncScopeProvider(
                            syncProvider.Request,
                            syncProvider.ServerData.ConfigData,
                            syncProvider.ScopeTables,
                            syncProvider.ScopeDescription,
                            syncProvider.ServerData.DatabaseVersion,
                            (CmsVersion?)syncRequest.LocalSiteVersion
                        );
                    }
                    else
                    {
                        return new TaxonomyVirtualSyncScopeProvider(
                            syncProvider.Request,
                            syncProvider.ServerData.ConfigData,
                            syncProvider.ScopeTables,
                            syncProvider.ScopeDescription,
                            syncProvider.ServerData.DatabaseVersion,
                            (CmsVersion?)syncRequest.LocalSiteVersion
                        );
                    }
                // User-generated content sync follows the same parallel-or-virtual pattern.
                case SyncScopeProvider.UserGeneratedContentSync:
                    if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.ParallelDeltaProcessing, syncProvider.Request.LocalSiteVersion))
                    {
                        return new UGCParallelSyncScopeProvider(
                            syncProvider.Request,
                            syncProvider.ServerData.ConfigData,
                            syncProvider.ScopeTables,
                            syncProvider.ScopeDescription,
                            syncProvider.ServerData.DatabaseVersion,
                            (CmsVersion?)syncRequest.LocalSiteVersion
                        );
                    }
                    else
                    {
                        return new UGCVirtualSyncScopeProvider(
                            syncProvider.Request,
                            syncProvider.ServerData.ConfigData,
                            syncProvider.ScopeTables,
                            syncProvider.ScopeDescription,
                            syncProvider.ServerData.DatabaseVersion,
                            (CmsVersion?)syncRequest.LocalSiteVersion
                        );
                    }
                // Package definition sync follows the same parallel-or-virtual pattern.
                case SyncScopeProvider.PackageDefinitionSync:
                    if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.ParallelDeltaProcessing, syncProvider.Request.LocalSiteVersion))
                    {
                        return new PackageDefinitionParallelSyncScopeProvider(
                            syncProvider.Request,
                            syncProvider.ServerData.ConfigData,
                            syncProvider.ScopeTables,
                            syncProvider.ScopeDescription,
                            syncProvider.ServerData.DatabaseVersion,
                            (CmsVersion?)syncRequest.LocalSiteVersion
                        );
                    }
                    else
                    {
                        return new PackageDefinitionVirtualSyncScopeProvider(
                            syncProvider.Request,
                            syncProvider.ServerData.ConfigData,
                            syncProvider.ScopeTables,
                            syncProvider.ScopeDescription,
                            syncProvider.ServerData.DatabaseVersion,
                            (CmsVersion?)syncRequest.LocalSiteVersion
                        );
                    }
                // Users sync follows the same parallel-or-virtual pattern.
                case SyncScopeProvider.UsersSync:
                    if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.ParallelDeltaProcessing, syncProvider.Request.LocalSiteVersion))
                    {
                        return new UsersParallelSyncScopeProvider(
                            syncProvider.Request,
                            syncProvider.ServerData.ConfigData,
                            syncProvider.ScopeTables,
                            syncProvider.ScopeDescription,
                            syncProvider.ServerData.DatabaseVersion,
                            (CmsVersion?)syncRequest.LocalSiteVersion
                        );
                    }
                    else
                    {
                        return new UsersVirtualSyncScopeProvider(
                            syncProvider.Request,
                            syncProvider.ServerData.ConfigData,
                            syncProvider.ScopeTables,
                            syncProvider.ScopeDescription,
                            syncProvider.ServerData.DatabaseVersion,
                            (CmsVersion?)syncRequest.LocalSiteVersion
                        );
                    }
                // Groups sync follows the same parallel-or-virtual pattern.
                case SyncScopeProvider.GroupsSync:
                    if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.ParallelDeltaProcessing, syncProvider.Request.LocalSiteVersion))
                    {
                        return new GroupsParallelSyncScopeProvider(
                            syncProvider.Request,
                            syncProvider.ServerData.ConfigData,
                            syncProvider.ScopeTables,
                            syncProvider.ScopeDescription,
                            syncProvider.ServerData.DatabaseVersion,
                            (CmsVersion?)syncRequest.LocalSiteVersion
                        );
                    }
                    else
                    {
                        return new GroupsVirtualSyncScopeProvider(
                            syncProvider.Request,
                            syncProvider.ServerData.ConfigData,
                            syncProvider.ScopeTables,
                            syncProvider.ScopeDescription,
                            syncProvider.ServerData.DatabaseVersion,
                            (CmsVersion?)syncRequest.LocalSiteVersion
                        );
                    }
                // Collection sync follows the same parallel-or-virtual pattern, the last of the
                // eight scope kinds that check compatibility.
                case SyncScopeProvider.CollectionSync:
                    if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.ParallelDeltaProcessing, syncProvider.Request.LocalSiteVersion))
                    {
                        return new CollectionParallelSyncScopeProvider(
                            syncProvider.Request,
                            syncProvider.ServerData.ConfigData,
                            syncProvider.ScopeTables,
                            syncProvider.ScopeDescription,
                            syncProvider.ServerData.DatabaseVersion,
                            (CmsVersion?)syncRequest.LocalSiteVersion
                        );
                    }
                    else
                    {
                        return new CollectionVirtualSyncScopeProvider(
                            syncProvider.Request,
                            syncProvider.ServerData.ConfigData,
                            syncProvider.ScopeTables,
                            syncProvider.ScopeDescription,
                            syncProvider.ServerData.DatabaseVersion,
                            (CmsVersion?)syncRequest.LocalSiteVersion
                        );
                    }
                // Backup-restore takes the four shared arguments only, like preview and domain
                // sync.
                case SyncScopeProvider.BackupRestoreSync:
                    return new BackupRestoreSyncProvider(
                        syncProvider.Request,
                        syncProvider.ServerData.ConfigData,
                        syncProvider.ScopeTables,
                        syncProvider.ScopeDescription);
                // Any SyncScopeProvider value not listed above lands here and gets a
                // FullSyncProvider with both the database and site versions.
                default:
                    return new FullSyncProvider(syncProvider.Request, 
                        syncProvider.ServerData.ConfigData, 
                        syncProvider.ScopeTables, 
                        syncProvider.ScopeDescription, 
                        syncProvider.ServerData.DatabaseVersion, 
                        (CmsVersion?)syncRequest.LocalSiteVersion);
            }
        }
    }
}
