/*
 * Loads one scope model into both the local and the remote site database, keyed by a hash of the
 * request's optional id filters. It resolves the local connection string name and computes the
 * hash with ModelEntityIdHashKeyHandler. It then runs the load stored procedure locally and asks
 * the remote site's communication service to do the same with the same model and hash. A failure
 * at any step throws ScopeModelCouldNotBeLoadedException. The local load happens first, and this
 * method does not undo it when the remote load fails.
 */
using System;

using Jallavik.FileSync.Common;
using Jallavik.FileSync.Framework;
using Jallavik.Sync.Entities;
using Jallavik.DbSync.Core;


namespace Jallavik.Sync.Communication
{
    /// <summary />
    public static class SyncScopeModelLoader
    {
        #region Methods - Public, Static

        /// <summary />
        public static void LoadModel(SyncScopeModel modelToLoad, DataSyncRequest dataSyncRequest, ISyncProfile profile)
        {
            DebugWriter.MarkMethodEntry(TraceTag.DbSync, TraceLevelNumber.Info);

            String connStringName;

            if (!ConnStringHelper.GetConnStringName(SiteDBCommonData.GetInstance(), profile.LocalSiteConnString, profile.SitePath, out connStringName))
            {
                DebugWriter.WriteLine(TraceTag.ESync, "Exiting as cannot retrieve local site's connection string name.", TraceLevelNumber.Info);

                String msg = "Cannot load scope model because the local site's connection string name could NOT be retrieved.";

                throw new ScopeModelCouldNotBeLoadedException(msg);
            }

            // The hash is null for unmapped models or empty filters, and it is sent as null to
            // both sites.
            var entityIdHashKey = ModelEntityIdHashKeyHandler.GenerateHashKey(modelToLoad, dataSyncRequest.OptionalScopeFilters);

            var nonQueryRequest = new NonQueryParameter<LoadParallelEntityScopeModelParameter>();

            nonQueryRequest.ConnectionStringName = connStringName;
            nonQueryRequest.DataSourceEntity.TargetModel = modelToLoad;
            nonQueryRequest.DataSourceEntity.EntityIdHashKey = entityIdHashKey;
            nonQueryRequest.OperationValue = NonQueryOperation.ExecuteNonQueryStoredProc;

            var handler = new LoadParallelEntityScopeModelHandler();

            var result = handler.Execute(nonQueryRequest);

            // Success needs all three conditions: a result, IsSuccessful returning true, and a raw
            // stored procedure result of 0. Any nonzero value counts as a failure.
            if (result == null || !result.IsSuccessful() || result.RawExecutionResult != 0)
            {
                DebugWriter.WriteLine(TraceTag.ESync, $"Exiting as cannot load target model {modelToLoad} in local database.", TraceLevelNumber.Info);

                var msg = $"Exiting as cannot load target model {modelToLoad} in local database.";

                throw new ScopeModelCouldNotBeLoadedException(msg);
            }

            DebugWriter.WriteLine(TraceTag.ESync, $"Loaded target model {modelToLoad} in local database.", TraceLevelNumber.Info);

            LoadParallelEntityScopeModelResult remoteResult = null;

            // The remote site gets the same model and hash key, so both databases load under the
            // same key. It also gets the remote connection string and site path from the profile,
            // and the call goes to the profile's RemoteUrl.
            remoteResult = RemotePeerCallHelper.GetResultFromRemoteSiteCommService<LoadParallelEntityScopeModelResult>("LoadParallelEntityScopeModel",
                new Object[] { modelToLoad, entityIdHashKey, profile.RemoteSiteConnString, profile.RemoteSitePath },
                profile.RemoteUrl);

            // The remote result passes the same three checks as the local one.
            if (remoteResult == null || !remoteResult.IsSuccessful() || remoteResult.RawExecutionResult != 0)
            {
                DebugWriter.WriteLine(TraceTag.ESync, $"Exiting as cannot load target model {modelToLoad} in remote database.", TraceLevelNumber.Info);

                var msg = $"Exiting as cannot load target model {modelToLoad} in remote database.";

                throw new ScopeModelCouldNotBeLoadedException(msg);
            }

            DebugWriter.WriteLine(TraceTag.ESync, $"Loaded target model {modelToLoad} in remote database.", TraceLevelNumber.Info);
        }

        #endregion
    }
}
