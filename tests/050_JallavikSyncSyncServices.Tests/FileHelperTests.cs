/*
 * Checks the sync service's peer-side file helpers against a temporary folder that is registered
 * as the asset folder of the server's only site. The constructor creates the folder and sets it in
 * the static SiteCommunicationService.SiteDbCommonData; Dispose clears that setting and deletes
 * the folder. xUnit creates a new instance for each test, so each test gets a fresh folder.
 * Actions are called through ExecuteActionOnPeerService with an action name and a serialized
 * object array, and the reply is deserialized with BinaryObjectSerializer.
 */
using System;
using System.Collections.Generic;
using System.IO;
using Jallavik.FileSync.Common;
using Jallavik.FileSync.Common.DataConfiguration;
using Jallavik.Sync.SyncServices;
using Xunit;

namespace Jallavik.Sync.SyncServices.Tests
{
    /// <summary>The peer's file helpers: a file's attributes and content as the initiating server asks for them.</summary>
    public class FileHelperTests : IDisposable
    {
        /// <summary>
        /// A new Guid in "N" format gives each test instance a folder name of its own.
        /// </summary>
        private readonly string _folder = Path.Combine(Path.GetTempPath(), "p050-" + Guid.NewGuid().ToString("N"));

        /// <summary>The folder stands as the asset folder of the one site of this server.</summary>
        public FileHelperTests()
        {
            Directory.CreateDirectory(_folder);
            // The setting is static, so any service instance a test creates sees this one site.
            SiteCommunicationService.SiteDbCommonData = new Sites { SiteDatabases = new SiteDbConfigurationList { new SiteDbSettings { Name = "site", AssetLocation = _folder } } };
        }

        public void Dispose()
        {
            // Resetting to null keeps this site from carrying over to later tests in the same
            // process.
            SiteCommunicationService.SiteDbCommonData = null;
            Directory.Delete(_folder, true);
        }

        /// <summary>The sites of this server as a test sets them.</summary>
        private sealed class Sites : ISiteDBCommonData
        {
            /// <summary>
            /// Only the site list holds data. SiteDbConfigList returns the same list, and the other
            /// members return empty results or null.
            /// </summary>
            public SiteDbConfigurationList SiteDatabases { get; set; }
            public SiteDbConfigurationList SiteDbConfigList { get { return SiteDatabases; } }
            public Dictionary<string, string> GetAllIDsForDB() { return new Dictionary<string, string>(); }
            public Dictionary<string, string> GetDatabaseIDs() { return new Dictionary<string, string>(); }
            public string GetDatabaseInfo(string ID) { return null; }
            public void Initialize() { }
            public void UpdateServerData() { }
        }

        [Fact]
        public void GetFileAttributesForFileSync_reads_the_times_of_the_file_on_this_server()
        {
            string file = Path.Combine(_folder, "page.html");
            File.WriteAllText(file, "<p>x</p>");
            // A fixed UTC time is written and read back, so the comparison is exact.
            DateTime written = new DateTime(2020, 5, 6, 7, 8, 9, DateTimeKind.Utc);
            File.SetLastWriteTimeUtc(file, written);
            // One file exists and one does not. The results come back in the same order.
            var asked = new List<SyncedFileAttributes>
            {
                new SyncedFileAttributes { FullFileName = file },
                new SyncedFileAttributes { FullFileName = Path.Combine(_folder, "missing.html") }
            };

            // The arguments go as an object array, serialized as object, which is the shape the
            // action unpacks.
            byte[] reply = new SiteCommunicationService().ExecuteActionOnPeerService(
                SiteCommService.ExecuteActionOnPeerService.GetFileAttributesForFileSync,
                BinaryObjectSerializer<object>.Serialize(new object[] { asked }));
            ActionResult<SyncedFileAttributes> result = BinaryObjectSerializer<ActionResult<SyncedFileAttributes>>.Deserialize(reply);

            Assert.True(result.Success == true);
            Assert.Equal(2, result.Results.Count);
            Assert.Equal(written, result.Results[0].LastWriteTimeUtc);
            // The missing file keeps the default time of a new SyncedFileAttributes, so the test
            // compares against that default and not a literal.
            Assert.Equal(new SyncedFileAttributes().LastWriteTimeUtc, result.Results[1].LastWriteTimeUtc);
        }

        [Fact]
        public void DownloadStream_hands_out_the_file_and_nothing_for_a_missing_one()
        {
            string file = Path.Combine(_folder, "asset.txt");
            File.WriteAllText(file, "content");
            var service = new EkFileHelperSyncService();

            // The using blocks release the file handle before Dispose deletes the folder.
            using (FileSyncServiceDownloadInfo info = service.DownloadStream(new FileSyncServiceDownloadRequest { path = file }))
            using (var reader = new StreamReader(info.FileByteStream))
            {
                Assert.Equal("content", reader.ReadToEnd());
            }
            // A missing file gives an info object whose stream is null, not an exception.
            Assert.Null(service.DownloadStream(new FileSyncServiceDownloadRequest { path = file + ".gone" }).FileByteStream);
        }

        [Fact]
        public void DownloadStream_hands_out_nothing_outside_the_sites_folders()
        {
            // The sibling folder's path begins with the whole asset folder path, so a bare prefix
            // check would accept it. The test expects no stream.
            string other = _folder + "-other";
            Directory.CreateDirectory(other);
            try
            {
                string file = Path.Combine(other, "asset.txt");
                File.WriteAllText(file, "content");

                Assert.Null(new EkFileHelperSyncService().DownloadStream(new FileSyncServiceDownloadRequest { path = file }).FileByteStream);
            }
            finally
            {
                Directory.Delete(other, true);
            }
        }

        [Fact]
        public void ExecuteActionOnPeerService_refuses_an_action_it_does_not_know()
        {
            // An action name the service does not know comes back as a FaultException.
            Assert.Throws<System.ServiceModel.FaultException>(() => new SiteCommunicationService().ExecuteActionOnPeerService(
                "NoSuchAction", BinaryObjectSerializer<object>.Serialize(new object[0])));
        }
    }
}
