/*
 * Checks what a sync writes back once a scope is done. DBSyncSessionFinalizer writes the remote
 * side's session row to the RecordingDatabase, whose fields show which server's version, scope and
 * counts were used for each direction. ServerIndexUpdater numbers the servers on both sides; the
 * recorded triples show the index, max index and reset flag each side receives.
 */
using System;
using System.Collections.Generic;
using Jallavik.DbSync.Core;
using Jallavik.DbSync.Core.Enum;
using Xunit;

namespace Jallavik.DbSync.Framework.Tests
{
    /// <summary>
    /// What a sync writes back into the two databases once a scope is done: the session row of
    /// each side, and the server indexes after a first sync.
    /// </summary>
    public class SessionBookkeepingTests
    {
        /// <summary>
        /// Two different scopes, so the asserts can tell which side's scope ended up in the remote
        /// row.
        /// </summary>
        private static readonly Guid LocalScope = Guid.NewGuid(), RemoteScope = Guid.NewGuid();

        private static SyncServerData Server(Guid scope, long version)
        {
            return new SyncServerData { ScopeId = scope, MinActiveRowVersion = version };
        }

        [Fact]
        public void RemoteSessionRowCarriesTheUploadCountsAndNoProfile()
        {
            DataSyncRequest request = new DataSyncRequest { Direction = Direction.Upload, UserId = 7, ProfileId = 12 };
            TasksClient client = new TasksClient(request);
            // The remote row takes its applied (3), failed (1) and total (4) counts from these
            // figures.
            client.DataSyncStatisticsLookUp.Add("content", new DataSyncStatistics("content", 100, 200, 3, 1, 4, 9, 0, 9));
            Dictionary<string, object> lookUp = new Dictionary<string, object> { { "HasError", false } };

            new DBSyncSessionFinalizer(client, Server(LocalScope, 100), Server(RemoteScope, 200), lookUp).FinalizeSession("content", request, DateTime.UtcNow);

            Dictionary<string, object> remote = Assert.Single(client.Remote.FinalizedSessions);
            // For an upload the start version is the remote server's MinActiveRowVersion (200).
            Assert.Equal(200L, remote["StartVersion"]);
            Assert.Equal(4, remote["TotalRows"]);
            Assert.Equal(3, remote["AppliedRows"]);
            Assert.Equal(1, remote["FailedRows"]);
            Assert.Equal(true, remote["ReceivingData"]);
            // The remote row gets no profile (0) even though the request carries ProfileId 12.
            Assert.Equal(0, remote["SyncProfileId"]);
            Assert.Equal(RemoteScope, remote["ScopeId"]);
            // The user id is stored as a long, so 7L is compared, not 7.
            Assert.Equal(7L, remote["UserId"]);
            Assert.Equal(false, remote["HasError"]);
            Assert.Equal(Convert.ToInt16(Direction.Upload), remote["Direction"]);
        }

        [Fact]
        public void AFailedBookkeepingStillEndsTheRemoteSession()
        {
            DataSyncRequest request = new DataSyncRequest { Direction = Direction.Download };
            TasksClient client = new TasksClient(request);
            // A key the finalizer adds itself makes its bookkeeping fail half way.
            Dictionary<string, object> lookUp = new Dictionary<string, object> { { "HasError", true }, { "UserId", 1L } };

            new DBSyncSessionFinalizer(client, Server(LocalScope, 1), Server(RemoteScope, 2), lookUp).FinalizeSession("jallavik", request, DateTime.UtcNow);

            Dictionary<string, object> remote = Assert.Single(client.Remote.FinalizedSessions);
            Assert.Equal(true, remote["HasError"]);
            // With a download the start version is the local server's (1), where the upload took
            // the remote's (200).
            Assert.Equal(1L, remote["StartVersion"]);
            // No scope id was written, so the bookkeeping stopped part way, yet the remote session
            // was still finalized.
            Assert.False(remote.ContainsKey("ScopeId"));
        }

        [Fact]
        public void FirstSyncNumbersTheServersFromTheLocalSide()
        {
            DataSyncRequest request = new DataSyncRequest { Direction = Direction.Upload };
            TasksClient client = new TasksClient(request);
            RecordingDatabase local = new RecordingDatabase();

            // Both sides start with empty server data, as in a first sync.
            new ServerIndexUpdater(client, local, client.Remote).UpdateServer(request, new SyncServerData(), new SyncServerData(), "jallavik");

            // The local side becomes index 1 of max 2 with no reset, and the remote becomes index
            // 2 of max 2 with a reset.
            Assert.Equal(new[] { new[] { 1, 2, 0 } }, local.ServerIds);
            Assert.Equal(new[] { new[] { 2, 2, 1 } }, client.Remote.ServerIds);
        }

        [Fact]
        public void NewServerTakesTheNextIndexAfterTheReferenceSide()
        {
            // Two-way: the remote side is the reference and keeps its index.
            DataSyncRequest request = new DataSyncRequest { Direction = Direction.Bidirectional };
            TasksClient client = new TasksClient(request);
            RecordingDatabase local = new RecordingDatabase();

            // The remote is index 3 with max 5, so the new local server takes 5 + 1 = 6.
            new ServerIndexUpdater(client, local, client.Remote).UpdateServer(request, new SyncServerData { ServerIndex = 9, MaxIndex = 9 },
                new SyncServerData { ServerIndex = 3, MaxIndex = 5 }, "jallavik");

            // The reference side keeps index 3 and its max rises to 6; the local side gets 6 of 6
            // with a reset.
            Assert.Equal(new[] { new[] { 3, 6, 0 } }, client.Remote.ServerIds);
            Assert.Equal(new[] { new[] { 6, 6, 1 } }, local.ServerIds);
        }
    }
}
