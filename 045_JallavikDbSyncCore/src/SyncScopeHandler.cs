using Jallavik.DbSync.Core.Enum;
using Jallavik.FileSync.Common;

namespace Jallavik.DbSync.Core
{
    public static class SyncScopeHandler
    {
        /// <summary>
        /// Determines whether the sync model is Parallel for the given provider or not.
        /// </summary>
        public static bool ScopeIsParallelSyncModel(SyncScopeProvider provider, DataSyncRequest request)
        {
            //Fallback to old sync model
            if (!EWSCompatibilityHelper.IsCompatible(EWSFunctionality.SyncScopes, request.LocalSiteVersion))
            {
                return false;
            }

            // DomainSync and unlisted providers keep the sequential model even on compatible
            // sites.
            switch (provider)
            {
                case SyncScopeProvider.ContentSync:
                case SyncScopeProvider.PackageDefinitionSync:
                case SyncScopeProvider.FolderSync:
                case SyncScopeProvider.UserGeneratedContentSync:
                case SyncScopeProvider.UsersSync:
                case SyncScopeProvider.GroupsSync:
                case SyncScopeProvider.TaxonomySync:
                case SyncScopeProvider.MenuSync:
                case SyncScopeProvider.CollectionSync:
                    return true;
                default:
                    return false;
            }
        }

        /// <summary>
        /// This method gets the scope name as per the provider.
        /// </summary>
        public static string GetScopeNameForProvider(SyncScopeProvider provider, CmsVersion siteVersion)
        {
            //Fallback to old sync model
            if (!EWSCompatibilityHelper.IsCompatible(EWSFunctionality.SyncScopes, siteVersion))
            {
                // Sites without SyncScopes support all share the single "jallavik" scope.
                return "jallavik";
            }

            switch (provider)
            {
                case SyncScopeProvider.ContentSync:
                    return "content";
                case SyncScopeProvider.PackageDefinitionSync:
                    return "packagedefn";
                case SyncScopeProvider.FolderSync:
                    return "folder";
                case SyncScopeProvider.UserGeneratedContentSync:
                    return "ugc";
                case SyncScopeProvider.UsersSync:
                    return "users";
                case SyncScopeProvider.GroupsSync:
                    return "groups";
                case SyncScopeProvider.TaxonomySync:
                    return "taxonomy";
                case SyncScopeProvider.MenuSync:
                    return "menu";
                case SyncScopeProvider.CollectionSync:
                    return "collections";
                // Providers without a dedicated scope fall back to the shared "jallavik" scope.
                default:
                    return "jallavik";
            }
        }
    }
}
