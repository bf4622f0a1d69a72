/*
 * Checks what the peer server does for an initiating server with neither SQL Server nor a second
 * server present. The tests cover opening a classic file sync session, handing over change batches
 * between threads through the provider's InstanceState events, paging through a folder's
 * sub-folders, finding a missing folder's nearest existing parent, comparing a file's age with a
 * source time, and the licence checks. Each test that needs the temporary folder creates it
 * itself.
 */
using System;
using System.IO;
using System.Linq;
using Jallavik.FileSync.Common;
using Jallavik.FileSync.Framework;
using Jallavik.Sync.SyncServices;
using Microsoft.Synchronization;
using Xunit;

namespace Jallavik.Sync.SyncServices.Tests
{
    /// <summary>What the peer server does for an initiating server without SQL Server or another server.</summary>
    public class PeerServerTests : IDisposable
    {
        /// <summary>
        /// The folder is only named here, and some tests never create it.
        /// </summary>
        private readonly string _folder = Path.Combine(Path.GetTempPath(), "p050-" + Guid.NewGuid().ToString("N"));

        public void Dispose()
        {
            // The Exists check covers the tests that never made the folder.
            if (Directory.Exists(_folder)) Directory.Delete(_folder, true);
        }

        [Fact]
        public void A_classic_file_sync_session_makes_the_folder_and_its_provider()
        {
            string remote = Path.Combine(_folder, "site");
            // A random SyncID keeps this session apart from any other.
            var profile = new BasicSyncProfile { SyncID = Guid.NewGuid().ToString(), SourceServerName = "initiator" };
            using (var service = new DrareZa())
            {
                // The remote folder does not exist beforehand; the call creates it along with the
                // provider.
                service.CreateProviderForClassicSyncSession(profile, FolderToSync.Assets_Other,
                    Microsoft.Synchronization.Files.FileSyncOptions.None, Path.Combine(_folder, "local"), remote);

                Assert.True(Directory.Exists(remote));
                Assert.True(service.CreateProviderForSyncSessionCallCompleted(profile));
                Assert.NotNull(service.GetClassicIdFormats());
                // After setup the service has a non-empty knowledge-file lock Guid.
                Assert.NotEqual(Guid.Empty, service.KnowledgeFileNameLockGuid);
            }
        }

        [Fact]
        public void The_initiating_servers_batches_are_handed_out_one_call_at_a_time_until_the_last()
        {
            // Both batches and the provider share one id-format group.
            var formats = new SyncIdFormatGroup();
            var first = new ChangeBatch(formats, new SyncKnowledge(), new ForgottenKnowledge());
            var last = new ChangeBatch(formats, new SyncKnowledge(), new ForgottenKnowledge());
            // Only the second batch is marked as the last, and ending a session after it completes
            // the sync.
            last.SetLastBatch();
            var provider = new ClassicPeerServerRemoteFileSyncProvider(formats, first, null);
            object retriever;

            // The first call returns the batch given to the constructor without waiting.
            Assert.Same(first, provider.GetChangeBatch(100, null, out retriever));
            provider.EndSession(null);
            // Ending the session after a batch that is not the last leaves the sync incomplete.
            Assert.False(provider.InstanceState.SyncComplete);

            // The next batch waits for the next service call, which is told that the first was applied.
            var next = System.Threading.Tasks.Task.Run(() => provider.GetChangeBatch(100, null, out retriever));
            // The test waits up to ten seconds for the provider to signal ParentThread, then hands
            // in the last batch while the background call waits.
            Assert.True(provider.InstanceState.ParentThread.WaitOne(TimeSpan.FromSeconds(10)));
            // The batch is stored before SyncProgress is set, so the released call finds it in
            // place.
            provider.RefreshSourceChanges(last, null);
            provider.InstanceState.SyncProgress.Set();
            Assert.Same(last, next.Result);

            provider.EndSession(null);
            Assert.True(provider.InstanceState.SyncComplete);
            // WaitOne(0) checks without blocking that ParentThread was signalled when the sync
            // completed.
            Assert.True(provider.InstanceState.ParentThread.WaitOne(0));
        }

        [Fact]
        public void Sub_folders_come_in_pages_of_the_summary_and_a_missing_folder_names_its_nearest_parent()
        {
            var service = new SiteCommunicationService();
            // 501 folders is one more than the page size of 500, so the summary reports two pages:
            // 500 and 1.
            for (int i = 0; i < 501; i++)
            {
                Directory.CreateDirectory(Path.Combine(_folder, "f" + i));
            }

            GetAllSubFoldersResponse summary = service.GetAllSubFoldersSummary(_folder, SearchOption.TopDirectoryOnly);
            Assert.Equal(501, summary.TotalRows);
            Assert.Equal(500, summary.PageSize);
            Assert.Equal(2, summary.PageCount);
            Assert.Equal(500, service.GetPagedSubFolders(summary.RequestId, 0).Length);
            Assert.Single(service.GetPagedSubFolders(summary.RequestId, 1));
            // Asking again for page 0 under the same RequestId returns nothing.
            Assert.Empty(service.GetPagedSubFolders(summary.RequestId, 0));
            // A folder that does not exist is reported as an invalid parameter, not as an empty
            // list.
            Assert.True(service.GetAllSubFoldersSummary(Path.Combine(_folder, "none"), SearchOption.AllDirectories).InvalidParameter);

            // f1 exists but a and b do not, so the response names f1 as the nearest existing
            // parent.
            CheckFolderExistenceResponse missing = service.CheckFolderExistence(Path.Combine(_folder, "f1", "a", "b"));
            Assert.False(missing.FolderExistsRemotely);
            Assert.Equal(Path.Combine(_folder, "f1"), missing.ParentFolderWhichDoesExist);
            Assert.True(service.CheckFolderExistence(_folder).FolderExistsRemotely);
        }

        [Fact]
        public void The_age_of_a_target_file_is_told_against_the_source_time()
        {
            Directory.CreateDirectory(_folder);
            string file = Path.Combine(_folder, "a.txt");
            File.WriteAllText(file, "a");
            DateTime written = new DateTime(2021, 1, 2, 3, 4, 5, DateTimeKind.Utc);
            File.SetLastWriteTimeUtc(file, written);
            // The source time goes as a round-trip "o" string, which keeps the UTC kind.
            Func<DateTime, StatusOfFileAge?> age = source => BinaryObjectSerializer<FileAgeStatus>.Deserialize(
                new SiteCommunicationService().ExecuteActionOnPeerService(SiteCommService.ExecuteActionOnPeerService.TargetFileOlderThanSourceFile,
                    BinaryObjectSerializer<object>.Serialize(new object[] { file, source.ToString("o") }))).Status;

            // A source one minute newer makes the target older, one minute older reverses it, and
            // equal times are the same age.
            Assert.Equal(StatusOfFileAge.TargetOlderThanSource, age(written.AddMinutes(1)));
            Assert.Equal(StatusOfFileAge.SourceOlderThanTarget, age(written.AddMinutes(-1)));
            Assert.Equal(StatusOfFileAge.SameAge, age(written));
        }

        [Fact]
        public void A_load_balanced_sync_without_a_request_id_has_no_information()
        {
            // A null request id gives NoInformation rather than an exception.
            Assert.Equal(LoadBalanceSyncStatus.NoInformation, new SiteCommunicationService().GetLoadBalanceSyncStatus(null));
        }

        [Fact]
        public void The_licence_checks_refuse_as_no_licence_can_be_read_here()
        {
            var service = new SiteCommunicationService();
            // "server;db" is not a connection string that reaches a licence, so all three checks
            // return false.
            Assert.False(service.IsSyncable("server;db", "/"));
            Assert.False(service.AreYouMultisite("server;db", "/"));
            Assert.False(service.IsAllToAll("server;db", "/"));
        }
    }
}
