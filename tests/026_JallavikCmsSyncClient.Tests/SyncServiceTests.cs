/*
 * Runs the client against real WCF endpoints on 127.0.0.1. One test starts the sync service
 * executable under mono and waits for its startup line; the other hosts SyncQueueService
 * in-process. Record writes a status list for a profile into a site folder, and the service reads
 * it back when the client asks for status. Each test releases what it started in a finally block,
 * killing the process or closing the host, so port 8732 is free for the next test.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.ServiceModel;
using System.Threading;
using Jallavik.FileSync.Common;
using Jallavik.Sync.Communication;
using Jallavik.Sync.Entities;
using Xunit;

// The status files of a site are written one save at a time (a save begun during another is
// dropped), and the sync service has one port: the tests run one after another.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace Jallavik.Cms.Sync.Client.Tests
{
    /// <summary>
    /// The client over WCF to the sync service on 127.0.0.1 (HostName in the tests' App.config):
    /// the service as the README starts it (039), or one of its service classes hosted as that
    /// start hosts it.
    /// </summary>
    public class SyncServiceTests
    {
        private static Process StartSyncService()
        {
            // The service executable sits beside the test assembly, and its folder becomes the
            // working directory.
            string exe = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Jallavik.WindowsServices.Core.exe");
            var start = new ProcessStartInfo("mono", "\"" + exe + "\"") { UseShellExecute = false, RedirectStandardOutput = true, RedirectStandardError = true, WorkingDirectory = Path.GetDirectoryName(exe) };
            // Removes MONO_, DOTNET_ and VSTEST variables inherited from the test runner; ToList
            // takes a snapshot so the collection is not modified while it is enumerated.
            foreach (string name in start.EnvironmentVariables.Keys.Cast<string>().Where(n => n.StartsWith("MONO_") || n.StartsWith("DOTNET_") || n.StartsWith("VSTEST")).ToList())
            {
                start.EnvironmentVariables.Remove(name);
            }
            // Asks mono to map file paths case-insensitively and with Windows separators.
            start.EnvironmentVariables["MONO_IOMAP"] = "all";
            var output = new System.Text.StringBuilder();
            var started = new ManualResetEventSlim();
            var service = new Process { StartInfo = start };
            service.OutputDataReceived += (sender, e) =>
            {
                output.AppendLine(e.Data);
                // Output is kept for the failure message; e.Data is null once the stream ends,
                // hence the check.
                if (e.Data != null && e.Data.Contains("Sync service started")) started.Set();
            };
            service.ErrorDataReceived += (sender, e) => output.AppendLine(e.Data);
            service.Start();
            service.BeginOutputReadLine();
            service.BeginErrorReadLine();
            // After 60 seconds without the startup line, the process is killed and the exception
            // carries everything it printed.
            if (!started.Wait(TimeSpan.FromSeconds(60)))
            {
                service.Kill();
                throw new Exception("The sync service did not start: " + output);
            }
            return service;
        }

        private static void Record(string sitePath, long profileId, params string[] codes)
        {
            var status = new SyncStatusInfoList();
            foreach (string code in codes)
            {
                // The site path is in each message, so an assertion can tell which site an entry
                // came from.
                status.Add(new SyncStatusInfo { StatusCode = code, StatusMessage = code + " at " + sitePath, StatusType = StatusType.Information, DateCreated = DateTime.UtcNow });
            }
            status.Save(sitePath, profileId.ToString());
        }

        [Fact]
        public void The_client_asks_the_started_sync_service_for_a_profiles_status_and_the_peers_after_a_load_balance_check()
        {
            string local = Path.Combine(Path.GetTempPath(), "p026-" + Guid.NewGuid().ToString("N"));
            string peer = Path.Combine(Path.GetTempPath(), "p026-" + Guid.NewGuid().ToString("N"));
            var relationship = new Relationship
            {
                LocalSite = new SiteConfiguration { Address = "127.0.0.1", SitePath = local },
                RemoteSite = new SiteConfiguration { Address = "127.0.0.1", SitePath = peer, ServiceEndpoint = "http://127.0.0.1:8732/Jallavik.Sync.SyncServices/SiteCommunicationService2.svc" },
            };
            Profile profile = relationship.AddProfile(true);
            profile.Id = 52;
            Record(local, 52, "SyncStarted", "SyncCheckingLoadBalanceStart");
            // Local entries come first, then the peer's, giving the three codes in the asserted
            // order.
            Record(peer, 52, "SyncDatabaseStarted");
            Process service = StartSyncService();
            try
            {
                SynchronizationStatus status = profile.GetStatus();

                Assert.Equal(new[] { "SyncStarted", "SyncCheckingLoadBalanceStart", "SyncDatabaseStarted" }, status.Entries.Select(e => e.Code));
                Assert.Equal("SyncDatabaseStarted at " + peer, status.Entries[2].Message);
                Assert.Equal(StatusType.Information, status.Entries[0].StatusType);
            }
            finally
            {
                service.Kill();
                // Waits up to ten seconds for the process to exit before its folders are deleted.
                service.WaitForExit(10000);
                Directory.Delete(local, true);
                Directory.Delete(peer, true);
            }
        }

        [Fact]
        public void The_client_asks_the_sync_service_whether_its_queue_is_on()
        {
            var host = new ServiceHost(typeof(SyncQueueService));
            // Binding and address are the ones through which SyncQueue reaches the queue service,
            // on the same fixed port.
            host.AddServiceEndpoint(typeof(ISyncQueueService), FileSyncUtils.GetBindingForCommunication(), "http://127.0.0.1:8732/Jallavik.Sync.Communication/SyncQueueServiceTLS.svc");
            host.Open();
            try
            {
                Assert.True(SyncQueue.IsQueueEnabledAtEWSLevel());
            }
            finally
            {
                host.Close();
            }
        }
    }
}
