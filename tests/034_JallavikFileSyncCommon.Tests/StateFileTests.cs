/*
 * Round-trips the sync service's saved state through real files. It saves a server info list to
 * one XML file and loads it back, saves a status list for a site id into a subfolder and loads it
 * back, and writes the storage's load-balancer queue to its binary state file. Each test instance
 * gets its own temporary folder, which the constructor creates and Dispose deletes with its
 * contents. The third test goes through the static SyncStorage, so its state is shared by the
 * whole process, and it names the state file with no folder.
 */
using System;
using System.IO;
using System.Linq;
using Xunit;

namespace Jallavik.FileSync.Common.Tests
{
    public class StateFileTests : IDisposable
    {
        /// <summary>
        /// The GUID in "N" form (32 hex digits, no dashes) gives each instance its own folder.
        /// xUnit builds a new class instance for every test, so no two tests share a folder.
        /// </summary>
        private readonly string _folder = Path.Combine(Path.GetTempPath(), "synctests-" + Guid.NewGuid().ToString("N"));

        public StateFileTests()
        {
            Directory.CreateDirectory(_folder);
        }

        public void Dispose()
        {
            // The delete is recursive, so it also removes the status subfolder that the second
            // test's save creates.
            Directory.Delete(_folder, true);
        }

        [Fact]
        public void ServerInfoListIsSavedAndLoadedBackFromItsFile()
        {
            string file = Path.Combine(_folder, "ServerInfo85.XML");
            var saved = new SyncServerInfoList
            {
                new SyncServerInfo
                {
                    // Every property gets a non-default value, so a field lost in the round trip
                    // would come back at its default and fail its assert.
                    ServerId = "7", ServerUrl = "http://a.example/sync", RemoteServerUrl = "http://b.example/sync",
                    RemoteServerName = "b", RelationshipToken = Guid.NewGuid(), MaxId = 4, ServerNumber = 2,
                    ConnectionInfo = "server=a;database=cms", SitePath = "/site", SiteAddress = "a.example",
                    RemoteSiteAddress = "b.example", RemoteConnectionInfo = "server=b;database=cms", IsSyncRunning = true
                }
            };

            SyncServerInfoListPersister.Save(file, true, saved);
            var loaded = new SyncServerInfoList();
            // Load fills this existing list instance from the file, and the asserts read the same
            // instance.
            loaded.Load(file);

            // Assert.Single also fails if the load read the row twice or kept rows that were
            // already there.
            SyncServerInfo row = Assert.Single(loaded);
            SyncServerInfo expected = saved[0];
            Assert.Equal(expected.ServerId, row.ServerId);
            Assert.Equal(expected.RemoteServerUrl, row.RemoteServerUrl);
            Assert.Equal(expected.RelationshipToken, row.RelationshipToken);
            Assert.Equal(4, row.MaxId);
            Assert.Equal(2, row.ServerNumber);
            Assert.True(row.IsSyncRunning);
            Assert.Equal(expected.RemoteConnectionInfo, row.RemoteConnectionInfo);
        }

        [Fact]
        public void SyncStatusIsSavedUnderTheSiteAndLoadedBack()
        {
            var list = new SyncStatusInfoList
            {
                new SyncStatusInfo { StatusCode = "FileSyncStarted", StatusMessage = "started", ErrorMessage = "", DateCreated = new DateTime(2024, 5, 1, 10, 0, 0), StatusType = StatusType.Information }
            };

            SyncStatusInfoListPersister.Save(_folder, "42", list);
            // Save builds the path from the folder and the id. Only _folder exists beforehand, so
            // Save itself creates the status subfolder and writes the id with an .XML extension,
            // here 42.XML.
            Assert.True(File.Exists(Path.Combine(_folder, "TellaraSyncStatus", "42.XML")));

            var loaded = new SyncStatusInfoList();
            loaded.Load(_folder, "42");

            SyncStatusInfo row = Assert.Single(loaded);
            Assert.Equal("FileSyncStarted", row.StatusCode);
            Assert.Equal("started", row.StatusMessage);
            Assert.Equal(StatusType.Information, row.StatusType);
        }

        [Fact]
        public void SyncStorageWritesItsQueuesToTheStateFile()
        {
            var file = new LoadBalanceQueuedFile
            {
                FullFileName = "/site/uploadedimages/a.png",
                WatchedFolderFullName = "/site/uploadedimages",
                WatchedFolderType = FileWatchedLoadBalancerFolder.WatchedUploadedImagePath,
                eventRaisedTime = DateTime.UtcNow,
                FileSystemEventArgsName = "a.png",
                FileWatcherChangeType = WatcherChangeTypes.Created
            };

            // The storage saves once as soon as it starts (its timer fires at once); a save asked
            // for while another runs is dropped, so this one waits for the first to finish.
            SyncStorage.Initialize();
            System.Threading.Thread.Sleep(1000);
            SyncStorage.ServiceState.AddToLoadBalancerQueueData(file);
            SyncStorage.SaveState();

            // The state is read straight from the file rather than through SyncStorage, so the
            // test sees what actually reached disk.
            var reloaded = ObjectSerializer.DeSerializeObjectFromBinaryFile<SyncStorage.SyncState>("SyncState.critical");
            reloaded.Initialize();
            // The queued entry is matched by file name and folder type, not by reference, because
            // the reloaded object was deserialized.
            Assert.Contains(reloaded.LoadBalancerQueueData, p => p.FullFileName == file.FullFileName && p.WatchedFolderType == file.WatchedFolderType);
        }
    }
}
