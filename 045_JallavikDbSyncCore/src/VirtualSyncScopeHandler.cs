/*
 * Adds the @subscopename NVarChar parameter to a stored-procedure command exactly once on every
 * path, so callers must call it once per command before executing it. Sites without SyncScopes
 * support share the single scope that SyncScopeHandler.GetScopeNameForProvider returns for them.
 * On those sites each known provider is passed its own sub scope name here. Sites with that
 * support get an empty name.
 */
using Jallavik.DbSync.Core.Enum;
using Jallavik.FileSync.Common;
using System.Data;
using System.Data.SqlClient;

namespace Jallavik.DbSync.Core
{
    public static class VirtualSyncScopeHandler
    {
        /// <summary>
        /// This method passes the subscopename to the procedure for ewsPrepareDiffAndSpoolChanges and ewsExtendedPrepareDiffAndSpoolChanges stored procedure
        /// </summary>
        /// <remarks>EWS 9.0</remarks>
        public static void PassSubScopeNameForVirtualSyncScopes(SyncSessionData request, SqlCommand cmd)
        {
            if (!EWSCompatibilityHelper.IsCompatible(EWSFunctionality.SyncScopes, request.LocalSiteVersion))
            {
                if (request.SyncScopeProvider == SyncScopeProvider.ContentSync)
                {
                    // Each value matches the scope name GetScopeNameForProvider gives the same
                    // provider on a site with SyncScopes support, except for the casing of UGC.
                    cmd.Parameters.Add("@subscopename", SqlDbType.NVarChar).Value = "content";
                }
                else if (request.SyncScopeProvider == SyncScopeProvider.FolderSync)
                {
                    cmd.Parameters.Add("@subscopename", SqlDbType.NVarChar).Value = "folder";
                }
                else if (request.SyncScopeProvider == SyncScopeProvider.PackageDefinitionSync)
                {
                    cmd.Parameters.Add("@subscopename", SqlDbType.NVarChar).Value = "packagedefn";
                }
                else if (request.SyncScopeProvider == SyncScopeProvider.UserGeneratedContentSync)
                {
                    // This value is upper case, unlike the "ugc" scope name SyncScopeHandler
                    // returns for the same provider.
                    cmd.Parameters.Add("@subscopename", SqlDbType.NVarChar).Value = "UGC";
                }
                else if (request.SyncScopeProvider == SyncScopeProvider.UsersSync)
                {
                    cmd.Parameters.Add("@subscopename", SqlDbType.NVarChar).Value = "users";
                }
                else if (request.SyncScopeProvider == SyncScopeProvider.GroupsSync)
                {
                    cmd.Parameters.Add("@subscopename", SqlDbType.NVarChar).Value = "groups";
                }
                else if (request.SyncScopeProvider == SyncScopeProvider.TaxonomySync)
                {
                    cmd.Parameters.Add("@subscopename", SqlDbType.NVarChar).Value = "taxonomy";
                }
                else if (request.SyncScopeProvider == SyncScopeProvider.MenuSync)
                {
                    cmd.Parameters.Add("@subscopename", SqlDbType.NVarChar).Value = "menu";
                }
                else if (request.SyncScopeProvider == SyncScopeProvider.CollectionSync)
                {
                    cmd.Parameters.Add("@subscopename", SqlDbType.NVarChar).Value = "collections";
                }
                else
                {
                    // Providers not listed above still get the parameter, with an empty value, so
                    // the procedure always receives it.
                    cmd.Parameters.Add("@subscopename", SqlDbType.NVarChar).Value = string.Empty;
                }
            }
            else
            {
                // With SyncScopes support each provider already has its own scope, so an empty sub
                // scope name is passed.
                cmd.Parameters.Add("@subscopename", SqlDbType.NVarChar).Value = string.Empty;
            }
        }
    }
}
