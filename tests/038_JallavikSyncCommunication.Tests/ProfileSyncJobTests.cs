/*
 * Runs a profile sync job through ProfileSyncJobHandler against a remote endpoint that does not
 * answer, then reads the start, error and completion entries back from the event log. The static
 * constructor points MONO_EVENTLOG_TYPE at a fresh folder before any event log is used, so the log
 * read back holds this process's entries. The profile is serialized with DataContractSerializer
 * into the job's parameter XML, the form the handler reads its parameters from.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Runtime.Serialization;
using System.Text;
using System.Xml;
using Jallavik.FileSync.Common;
using Jallavik.Sync.Entities;
using Xunit;

namespace Jallavik.Sync.Communication.Tests
{
    /// <summary>
    /// A queued profile sync job, run by its handler as the queue watcher runs it, with no SQL
    /// Server and no peer server. The service writes the start, error and end of each ESync run to
    /// its event log (Mono keeps it in files under MONO_EVENTLOG_TYPE's folder).
    /// </summary>
    public class ProfileSyncJobTests : IDisposable
    {
        private static readonly string EventLogFolder = Path.Combine(Path.GetTempPath(), "p038-eventlog-" + Guid.NewGuid().ToString("N"));
        private readonly string _site = Path.Combine(Path.GetTempPath(), "p038-site-" + Guid.NewGuid().ToString("N"));

        static ProfileSyncJobTests()
        {
            // A static constructor runs before the first instance is created, which sets the
            // variable before the test opens any EventLog in this process.
            Environment.SetEnvironmentVariable("MONO_EVENTLOG_TYPE", "local:" + EventLogFolder);
        }

        public void Dispose()
        {
            // The peer folder is not removed here; the test expects its uploadedfiles folder never
            // to be created.
            Directory.Delete(_site, true);
        }

        [Fact]
        public void A_profile_sync_job_stops_at_the_missing_peer_with_the_error_the_code_gives()
        {
            string localFolder = Path.Combine(_site, "uploadedfiles");
            string remoteFolder = Path.Combine(_site + "-peer", "uploadedfiles");
            Directory.CreateDirectory(localFolder);
            File.WriteAllText(Path.Combine(localFolder, "report.pdf"), "pdf");
            var profile = new SyncProfileActions();
            profile.SitePath = _site;
            profile.RemoteSitePath = _site + "-peer";
            profile.SyncUploadedFiles = true;
            profile.RemoteServerName = "127.0.0.1";
            // No service is expected to answer at this URL, so the call to it fails with an
            // EndpointNotFoundException.
            profile.RemoteUrl = "http://127.0.0.1:9/Jallavik.Sync.SyncServices/SiteCommunicationService2.svc";
            var xml = new StringBuilder();
            using (XmlWriter writer = XmlWriter.Create(xml))
            {
                new DataContractSerializer(typeof(SyncProfileActions)).WriteObject(writer, profile);
            }
            var job = new Job { Id = Guid.NewGuid(), ProfileId = 7, State = JobState.Processing, Parameters = new ProfileSyncJobParams { SerializedParameterXml = xml.ToString() } };

            // Process does not throw here; the failure shows only in the event log entries.
            new ProfileSyncJobHandler("NoSuchSite").Process(job);

            EventLogEntry[] entries = new EventLog("JallavikL4").Entries.Cast<EventLogEntry>().ToArray();
            Assert.Equal(new[] { "eSync (Regular Profile) Started", "eSync (Regular Profile) Errored Out", "eSync (Regular Profile) Completed" },
                entries.Select(e => e.Message.Split(new[] { ',', '\r' })[0]).ToArray());
            Assert.Equal(EventLogEntryType.Error, entries[1].EntryType);
            Assert.Contains("Error: System.ServiceModel.EndpointNotFoundException", entries[1].Message);
            // The failure stops the run before anything is written to the peer's uploadedfiles
            // folder.
            Assert.False(Directory.Exists(remoteFolder));
        }
    }
}
