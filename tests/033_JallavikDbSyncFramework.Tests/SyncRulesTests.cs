/*
 * Checks the rules a database sync applies before it touches a database. Utility.ValidateServer
 * compares two servers' data and reports every mismatch together in one exception.
 * IsValidDbVersion sets the lowest database version accepted. GetDirectionOrder and
 * GetConnectionMode turn a request into the orchestrator's order and the connection mode.
 * DataLossProtector refuses scope scripts that would remove data unless the request allows it.
 */
using System;
using System.Collections.Generic;
using Jallavik.DbSync.Core;
using Jallavik.DbSync.Core.Enum;
using Jallavik.FileSync.Common;
using Microsoft.Synchronization;
using Xunit;

namespace Jallavik.DbSync.Framework.Tests
{
    /// <summary>
    /// The rules a database sync checks before it touches a database: the two servers fit
    /// together, the direction gives the orchestrator's order, and provisioning removes data only
    /// where the request allows it (the tests' configuration turns the truncation protection on).
    /// </summary>
    public class SyncRulesTests
    {
        /// <summary>
        /// Builds a server that fits with any other built here; only the index given and the new
        /// GUIDs differ between two calls.
        /// </summary>
        private static SyncServerData Server(int index)
        {
            return new SyncServerData
            {
                CMSVersion = "9.1",
                ProductVersion = "9.1",
                DatabaseVersion = "10.50.1600",
                DatabaseGuid = Guid.NewGuid(),
                ScopeId = Guid.NewGuid(),
                ServerIndex = index,
                MaxIndex = 2,
                BatchSize = 250,
                IsolationEnabled = true,
                HasAccess = true,
            };
        }

        [Fact]
        public void ServersThatFitTogetherPass()
        {
            // Indexes 1 and 2 differ and everything else matches, so nothing is thrown.
            Utility.ValidateServer(Server(1), Server(2), "9.1", SyncScopeProvider.FullSync);
        }

        [Fact]
        public void EveryMismatchIsReportedInOneException()
        {
            // Four mismatches at once: the same index 1 on both sides, the same database GUID,
            // batch sizes 250 and 100, and a local version below the minimum.
            SyncServerData local = Server(1), remote = Server(1);
            remote.DatabaseGuid = local.DatabaseGuid;
            remote.BatchSize = 100;
            local.DatabaseVersion = "9.00.3041";
            DatabaseSyncValidationException error = Assert.Throws<DatabaseSyncValidationException>(() => Utility.ValidateServer(local, remote, "9.1", SyncScopeProvider.FullSync));
            Assert.Contains(DataMessageResource.InvalidDatabase, error.Message);
            Assert.Contains(DataMessageResource.InvalidDatabaseVersion, error.Message);
            Assert.Contains(DataMessageResource.InvalidBatchSize, error.Message);
            Assert.Contains(DataMessageResource.InvalidServerIndex, error.Message);
            // Both servers have access, so no access error is mixed in with the others.
            Assert.DoesNotContain(DataMessageResource.InvalidDbAccess, error.Message);
        }

        [Fact]
        public void ServerWithoutACmsVersionIsReportedNotCrashedOn()
        {
            SyncServerData local = Server(1), remote = Server(2);
            remote.CMSVersion = null;
            DatabaseSyncValidationException error = Assert.Throws<DatabaseSyncValidationException>(() => Utility.ValidateServer(local, remote, "9.1", SyncScopeProvider.FullSync));
            // The message is built with null as the remote version, so a missing version is
            // reported rather than thrown on.
            Assert.Contains(string.Format(DataMessageResource.InvalidSiteVersion, "9.1", null), error.Message);
        }

        [Fact]
        public void DatabaseVersionMustBeAtLeastSqlServer2005Sp2()
        {
            // 9.00.3042 is the lowest version accepted and 9.00.3041 the highest refused; null
            // gives false rather than an exception.
            Assert.True(Utility.IsValidDbVersion("9.00.3042"));
            Assert.True(Utility.IsValidDbVersion("10.50.1600"));
            Assert.False(Utility.IsValidDbVersion("9.00.3041"));
            Assert.False(Utility.IsValidDbVersion("8.00.2039"));
            Assert.False(Utility.IsValidDbVersion(null));
        }

        [Fact]
        public void DirectionGivesTheOrchestratorsOrder()
        {
            DataSyncRequest request = new DataSyncRequest();
            Assert.Equal(SyncDirectionOrder.Upload, Utility.GetDirectionOrder(Direction.Upload, request, "jallavik"));
            Assert.Equal(SyncDirectionOrder.Download, Utility.GetDirectionOrder(Direction.Download, request, "jallavik"));
            Assert.Equal(SyncDirectionOrder.UploadAndDownload, Utility.GetDirectionOrder(Direction.Bidirectional, request, "jallavik"));
            Assert.Equal(SyncDirectionOrder.DownloadAndUpload, Utility.GetDirectionOrder(Direction.DownloadAndUpload, request, "jallavik"));
            // A model provider's first sync goes one way only.
            request.SyncScopeProvider = SyncScopeProvider.ModelOnly;
            // With the last argument true and a model-only provider, a two-way direction is cut to
            // its first leg: Bidirectional gives Upload, DownloadAndUpload gives Download.
            Assert.Equal(SyncDirectionOrder.Upload, Utility.GetDirectionOrder(Direction.Bidirectional, request, "jallavik", true));
            Assert.Equal(SyncDirectionOrder.Download, Utility.GetDirectionOrder(Direction.DownloadAndUpload, request, "jallavik", true));
        }

        [Fact]
        public void AzureRemoteIsReachedDirectlyOnlyFromAzure()
        {
            DataSyncRequest request = new DataSyncRequest
            {
                LocalConnectionString = "Data Source=db1;Initial Catalog=site",
                RemoteConnectionString = "Data Source=tcp:cms.database.windows.net;Initial Catalog=cloud",
            };
            string localPosition, remotePosition;
            // In Auto mode, a local server outside Azure and an Azure remote give TwoTierOffline;
            // the remote position names the server and catalog from the connection string.
            Assert.Equal(ConnectionMode.TwoTierOffline, Utility.GetConnectionMode(request, new ConfigurationData { ConnectionMode = ConnectionMode.Auto }, out localPosition, out remotePosition));
            Assert.Equal(string.Format(DataMessageResource.ServerPositionWithName, "tcp:cms.database.windows.net", "cloud"), remotePosition);

            request.LocalConnectionString = "Data Source=tcp:site.database.windows.net;Initial Catalog=site";
            // With both servers in Azure the mode is TwoTierOnline.
            Assert.Equal(ConnectionMode.TwoTierOnline, Utility.GetConnectionMode(request, new ConfigurationData { ConnectionMode = ConnectionMode.Auto }, out localPosition, out remotePosition));
            // A configured mode is kept.
            Assert.Equal(ConnectionMode.WebService, Utility.GetConnectionMode(request, new ConfigurationData { ConnectionMode = ConnectionMode.WebService }, out localPosition, out remotePosition));
        }

        [Fact]
        public void BaseTablesAreTruncatedOnlyForAnInitialSync()
        {
            DataSyncRequest request = new DataSyncRequest { IsInitialSync = false };
            // Going from the origin scope to the destination scope may truncate base tables, which
            // is refused unless the sync is initial.
            Assert.Throws<UnexpectedDataLossPotentialException>(() => DataLossProtector.CheckAgainstPotentialUnintendedDataLoss(Utility.DestinationScope, Utility.OriginScope, request));
            request.IsInitialSync = true;
            DataLossProtector.CheckAgainstPotentialUnintendedDataLoss(Utility.DestinationScope, Utility.OriginScope, request);
            // Only the scope description: nothing is removed.
            DataLossProtector.CheckAgainstPotentialUnintendedDataLoss(Utility.DescriptionOnly, Utility.DescriptionOnly, new DataSyncRequest());
        }

        [Fact]
        public void SchedulerRowsAreDeletedOnlyForABackupRestore()
        {
            DataSyncRequest request = new DataSyncRequest { SyncScopeProvider = SyncScopeProvider.FullSync, ForceInitialSync = true };
            // The backup-restore scope is refused for a full sync, even when the initial sync is
            // forced.
            Assert.Throws<UnexpectedDataLossPotentialException>(() => DataLossProtector.CheckAgainstPotentialUnintendedDataLoss(Utility.BackupRestoreScope, Utility.DescriptionOnly, request));
            request.SyncScopeProvider = SyncScopeProvider.BackupRestoreSync;
            request.ForceInitialSync = false;
            // A backup-restore sync is allowed it without forcing.
            DataLossProtector.CheckAgainstPotentialUnintendedDataLoss(Utility.BackupRestoreScope, Utility.DescriptionOnly, request);
        }

        [Fact]
        public void ForcedInitialSyncMayClearTrackingTables()
        {
            DataSyncRequest request = new DataSyncRequest { SyncScopeProvider = SyncScopeProvider.FullSync, ForceInitialSync = true };
            // A forced initial full sync is allowed the script that may clear the tracking tables.
            DataLossProtector.CheckAgainstPotentialUnintendedDataLoss(Utility.DestinationScopeForcedInitialSync, Utility.OriginScope, request);
            // A remote delete script is refused for a request that sets nothing.
            Assert.Throws<UnexpectedDataLossPotentialException>(() => DataLossProtector.CheckTruncationScriptAgainstDataSyncRequest(ScriptType.RemoteDelete, new DataSyncRequest()));
        }
    }
}
